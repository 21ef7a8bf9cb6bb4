/*
 * Data holders for directory search results, school catchment checks, pupils being imported,
 * project summaries and help topics. None of these types has logic: every member is an
 * auto-property. ImportPupil carries nested person, contact, address, event, match, bank and
 * record-field objects, all null until assigned.
 */
using System;
using System.Collections.Generic;
using ctxCore.CtxModels;

namespace ctxCore.Models
{
    public class DirectorySearchResultItem {
        /// <summary>
        /// Each id is a plain long, so an id that was never set reads as 0 and cannot be told apart
        /// from a real id of 0.
        /// </summary>
        public long PersonId { get; set; }

        public string Forename { get; set; }
        public string Surname { get; set; }
        public string Telephone { get; set; }
        public string Mobile { get; set; }
        public string Email { get; set; }

        public long PassengerId { get; set; }
        public long PupilId { get; set; }
        public long DriverId { get; set; }
        public long PassAssistId { get; set; }

        public long OrganisationId { get; set; }
        public long DestinationId { get; set; }
        public long OperatorId { get; set; }
        public long SchoolId { get; set; }
        public string SchoolName { get; set; }
        public string OperatorName { get; set; }
        public string OrganisationName { get; set; }
        public string DestinationName { get; set; }
    }

    /// <summary>
    /// Represents core identifying information about a school which is referenced when data imports are run
    /// </summary>
    public class SchoolCatchment
    {
        public virtual long SchoolId { get; set; }
        public virtual string SchoolName { get; set; } = string.Empty;
        public virtual int CatchmentType { get; set; }
        public virtual double SchoolLatitude { get; set; }
        public virtual double SchoolLongitude { get; set; }
        /// <summary>
        /// The test point is kept apart from the school's own point, and IsEligible is a stored
        /// value that nothing here works out from the shapes or distances.
        /// </summary>
        public virtual double TestLatitude { get; set; }
        public virtual double TestLongitude { get; set; }
        public virtual bool IsEligible { get; set; }
        public virtual long EligibleShapeId { get; set; }
        /// <summary>
        /// When a shape is absent, its id reads 0 and its WKT text reads empty.
        /// </summary>
        public virtual string EligibleShapeWKT { get; set; } = string.Empty;
        public virtual long ExcludedShapeId { get; set; }
        public virtual string ExcludedShapeWKT { get; set; } = string.Empty;
        public virtual double WalkingDistance { get; set; }
        public virtual double OtherDistance { get; set; }
        public virtual long OtherShapeId { get; set; }
        public virtual string OtherShapeWKT { get; set; } = string.Empty;
        public virtual DateTime LastEdit { get; set; }
        public virtual DateTime DateCreated { get; set; }
        /// <summary>
        /// These six fields repeat six of the members of telriNexRecordFields, declared inline here
        /// instead of through that type.
        /// </summary>
        public virtual string CtId { get; set; }
        public virtual string ctStaff { get; set; }
        public virtual string ctReason { get; set; }
        public virtual int Score { get; set; }
    }

    public class ImportPupil {
        public virtual int PictureType { get; set; }
        public virtual string Batch { get; set; } = string.Empty;
        public virtual long PersonId { get; set; }
        public virtual string SchoolRef { get; set; } = string.Empty;
        /// <summary>
        /// The object and list properties of ImportPupil have no initialiser and are null until
        /// set, while its string fields start empty rather than null.
        /// </summary>
        public virtual ctxBasicPerson Person { get; set; }
        public virtual List<ctxBasicContact> Contacts { get; set; }
        public virtual CommonAddress Address { get; set; }
        public virtual string InitialReason { get; set; } = string.Empty;
        /// <summary>
        /// DateTime.MinValue on these three dates means "not set".
        /// </summary>
        public virtual DateTime YearCalc { get; set; } = DateTime.MinValue;
        public virtual DateTime SchoolStart { get; set; } = DateTime.MinValue;
        public virtual DateTime SchoolFinish { get; set; } = DateTime.MinValue;
        // child events ie the operating days
        public virtual List<ctxBasicEvent> Events { get; set; }
        // parent / contact reference to specify the contact / parent (yhou can only have 1) to whom notifications will be sent etc
        public virtual string PupilRef { get; set; } = string.Empty;
        public virtual string InCatchment { get; set; } = string.Empty;
        public virtual string Eligibility { get; set; } = string.Empty;
        public virtual string TransportStatus { get; set; } = string.Empty;
        public virtual long SchoolId { get; set; }
        public virtual long ServiceId { get; set; }
        public virtual int CurrentYear { get; set; }
        public virtual int CurrentStage { get; set; }
        public virtual string PhotoReference { get; set; } = string.Empty;
        public virtual string RequestType { get; set; } = string.Empty;
        public virtual string AccessNotes { get; set; } = string.Empty;
        public virtual double Distance { get; set; }
        // when matching this should contain the exact match found in Core
        public virtual long MatchedId { get; set; }
        // when matching and importing this should contain the id of the newly eimported item
        public virtual long ImportedId { get; set; }
        /// <summary>
        /// Null until the candidate list is filled, and the class does not keep it in step with
        /// MatchedId.
        /// </summary>
        public virtual List<PupilMatchItem> PossibleMatches { get; set; }
        public virtual bool Checked { get; set; }
        public virtual ctxBankDetails BankDetails { get; set; }
        /// <summary>
        /// The shared record fields are held here as one nested telriNexRecordFields object rather
        /// than inline, as SchoolCatchment does.
        /// </summary>
        public virtual telriNexRecordFields StandardRecordFields { get; set; }
    }

    public class ssProjectItem {
        /// <summary>
        /// All string fields start as "" and the three ids start at 0, so a fresh item has no null
        /// strings.
        /// </summary>
        public virtual string ProjectName { get; set; } = "";
        public virtual string ProjectId { get; set; } = "";
        public virtual string MainPhone { get; set; } = "";
        public virtual string AdminEmail { get; set; } = "";
        public virtual string ServerInf { get; set; } = "";
        public virtual string InstallType { get; set; } = "";
        public virtual string AccountsType { get; set; } = "";
        public virtual long StaffId { get; set; }
        public virtual long DriverId { get; set; }
        public virtual long SoftId { get; set; }
        public virtual string UserRef { get; set; } = "";
    }

    /// <summary>
    /// Represents how a user might expect to see the help message, using a tile concept
    /// Tags can either be used to display a documentation link, or for searching for a link
    /// </summary>
    public class HelpTopic {
        public virtual string Title { get; set; }
        /// <summary>
        /// The tags are held as one string, and nothing in this class splits them.
        /// </summary>
        public virtual string Tags { get; set; }
        public virtual string Description { get; set; }
        public virtual string Link { get; set; }
        public virtual string ItemKey { get; set; }
        public virtual string BodyText { get; set; }
        public virtual DateTime ReleasedDate { get; set; }
        public virtual string Author { get; set; }
        public virtual string TopicPath { get; set; }
    }
}
