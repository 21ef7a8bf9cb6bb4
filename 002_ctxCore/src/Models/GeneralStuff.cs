/*
 * Plain data holders for postcode coordinates, local system settings, users with their drivers,
 * projects, route models with their groups, SQL task text and per-project app rules. The types
 * nest: a ctxUserProject holds ctxUser entries, a ctxUser holds ctxUserDriver entries, and an
 * rtModel holds rtModelGroup entries. Every list property starts as null, so callers must create
 * it before adding to it. ListDetail in ctxUserProject is the only member here whose value is
 * computed rather than stored.
 */
using System;
using System.Collections.Generic;
using ctxCore.CtxModels;

namespace ctxCore.Models {
    public class SimpleCodePointItem {
        public string PostCode { get; set; }
        /// <summary>
        /// North/East and Longitude/Latitude are stored independently; nothing in this class
        /// converts one pair into the other or keeps them in step.
        /// </summary>
        public double North { get; set; }
        public double East { get; set; }
        public double Longitude { get; set; }
        public double Latitude { get; set; }
    }
    public class UserMessage {
        /// <summary>
        /// These are public fields, not properties, so code that reflects only over properties will
        /// not see them.
        /// </summary>
        public int ANumberForTesting;
        public string TestingBranch = "";
    }
    public class ctxSystemSettings {
        /// <summary>
        /// The class only carries this flag; it neither encrypts nor decrypts the user name and
        /// password below.
        /// </summary>
        public virtual bool CredentialsEncrypted { get; set; }
        public virtual string LocalctxServer { get; set; }
        public virtual string LocalctxDatabase { get; set; }
        public virtual string LocalConnectionUserName { get; set; }
        public virtual string LocalConnectionPassword { get; set; }
        public virtual string SharedReportTemplates { get; set; }
        public virtual string SharedMapCacheFolder { get; set; }
    }

    public class ctxUser {
        public virtual string CtId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual string UserName { get; set; }
        public virtual long UserId { get; set; }
        public virtual long RecordId { get; set; }
        public virtual long AccessId { get; set; }
        public virtual string AccRef { get; set; }
        public virtual string UserAddress { get; set; }
        /// <summary>
        /// Spelled "Lattitude" here and in ctxUserDriver, while Longitude uses the usual spelling,
        /// so code that matches members by name must use this exact spelling.
        /// </summary>
        public virtual double Lattitude { get; set; }
        public virtual double Longitude { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual int UserType { get; set; }
        public virtual string What3Words { get; set; }
        // the drivers we might see when this user is an inspector
        public virtual List<ctxUserDriver> ProjectDrivers { get; set; }
    }
    public class ctxUserDriver {
        public virtual string CtId { get; set; }
        public virtual string DriverName { get; set; }
        public virtual string Email { get; set; }
        public virtual string Phone { get; set; }
        public virtual string Mobile { get; set; }
        public virtual string Address { get; set; }
        public virtual double Lattitude { get; set; }
        public virtual double Longitude { get; set; }
        public virtual string What3Words { get; set; }
        public virtual long DriverId { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string DriverUserRef { get; set; }
        public virtual DateTime LicenceCheck { get; set; }
        public virtual DateTime LicenceExpiry { get; set; }
        public virtual DateTime PhotoCardExpiry { get; set; }
        public virtual DateTime DisclosureExpiry { get; set; }
        public virtual bool Disclosure { get; set; }
        public virtual DateTime TrainingExpiry { get; set; }
    }

    public class ctxUserProject {
        /// <summary>
        /// No initialiser, so ProjectUsers is null until it is assigned.
        /// </summary>
        public virtual List<ctxUser> ProjectUsers { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string ProjectPhone { get; set; }
        public virtual string OrgProjectPhone { get; set; }
        public virtual string LogoPath { get; set; }
        public virtual string ProjectWebsite { get; set; }
        public virtual string ProjectEmail { get; set; }
        public virtual string OrgProjectEmail { get; set; }
        public virtual string ProjectInfo { get; set; }
        public virtual string OrgProjectInfo { get; set; }
        public virtual bool ActiveProject { get; set; }
        public virtual string ServiceOperationDays { get; set; }
        public virtual string OrgServiceOperationDays { get; set; }
        public virtual string UserRef { get; set; }
        public virtual bool DefaultProject { get; set; }
        // phone and email combined for display in lists
        public virtual string ListDetail {
            // Rebuilt on every read from ProjectPhone and ProjectEmail and never stored. Phone
            // "0123" with email "a@b" gives "Tel: 0123 Email: a@b". Email alone gives "Email:
            // a@b". With neither value, or with only empty strings, it returns "".
            get {
                string detail = "";
                if(!string.IsNullOrEmpty(ProjectPhone)) {
                    detail = "Tel: " + ProjectPhone;
                }
                if(!string.IsNullOrEmpty(ProjectEmail)) {
                    if(string.IsNullOrEmpty(detail)) {
                        detail = "Email: " + ProjectEmail;
                    } else {
                        detail = detail + " Email: " + ProjectEmail;
                    }
                }
                return detail;
            }
        }
        /// <summary>
        /// Both this value and OrgBookAheadDays default to 1, and nothing in this class ties one to
        /// the other.
        /// </summary>
        public virtual int BookAheadDays { get; set; } = 1;
        public virtual int OrgBookAheadDays { get; set; } = 1;
    }

    public class ctxSupportedParam {
        public virtual string ParamName { get; set; } = "";
        public virtual string ParamType { get; set; } = "";
        public virtual string SyntaxExample { get; set; } = "";
        public virtual string Info { get; set; } = "";
    }
    public class RangeShape {
        public virtual string RangeType { get; set; }
        /// <summary>
        /// Centre and PolyPoints are both null until set, and nothing here checks that they match
        /// RangeType.
        /// </summary>
        public virtual ctPoint Centre { get; set; }
        public virtual List<ctPoint> PolyPoints { get; set; }
    }
    public class rtModel {
        public virtual string ModelId { get; set; } = "";
        public virtual string ModelName { get; set; } = "";
        public virtual double TotalDistance { get; set; }
        public virtual double TotalMinutes { get; set; }
        /// <summary>
        /// DateTime.MinValue stands for "not set" on both dates.
        /// </summary>
        public virtual DateTime DateCreated { get; set; } = DateTime.MinValue;
        public virtual DateTime LastEdit { get; set; } = DateTime.MinValue;
        public virtual string ctStaff { get; set; } = "";
        /// <summary>
        /// The constructor is empty, so Groups and Destinations stay null until the caller creates
        /// them.
        /// </summary>
        public virtual List<rtModelGroup> Groups { get; set; }
        public virtual List<ctxPointExtended> Destinations { get; set; }
        public rtModel() {
        }
    }
    public class rtModelGroup {
        public virtual string ModelId { get; set; } = "";
        public virtual string ModelName { get; set; } = "";
        public virtual string GroupId { get; set; } = "";
        public virtual string GroupName { get; set; } = "";
        /// <summary>
        /// A new group is coloured "White" unless another name is assigned.
        /// </summary>
        public virtual string ColorName { get; set; } = "White";
        public virtual DateTime StartTime { get; set; } = DateTime.MinValue;
        public virtual DateTime FinishTime { get; set; } = DateTime.MinValue;
        public virtual double TotalDistance { get; set; }
        /// <summary>
        /// TotalMinutes is an int here but a double in rtModel, so adding group totals into a model
        /// converts between the two types.
        /// </summary>
        public virtual int TotalMinutes { get; set; }
        public virtual string RouteName { get; set; } = "";
        public virtual int TotalSeats { get; set; }
        public virtual int TotalWheelchairs { get; set; }
        public virtual int ctIndex { get; set; }
        public virtual List<ctxPointExtended> Locations { get; set; }
        public virtual List<ctxPoint> RoutePoints { get; set; }
        public rtModelGroup() {
        }
    }

    public class ctxSystemTask {
        public virtual string ctxTaskType { get; set; }
        /// <summary>
        /// The class holds only the SQL text for a step before the task, the task itself and a step
        /// after it; it runs none of it.
        /// </summary>
        public virtual string preTaskSQL { get; set; }
        public virtual string TaskSQL { get; set; }
        public virtual string postTaskSQL { get; set; }
    }
    public class GoRules {
        public virtual string ProjectId { get; set; }
        public virtual int LocationMinutes { get; set; }
        public virtual int VehJourneyDownloadHours { get; set; }
        public virtual int ScheduleDownloadHours { get; set; }
        public virtual int VehJourneyRetentionHours { get; set; }
        public virtual int ScheduleRetentionHours { get; set; }
        public virtual bool RequireVehCheck { get; set; }
        public virtual bool VehCheckEnabled { get; set; }
        public virtual bool SignOutOnClose { get; set; }
        /// <summary>
        /// Version and the other int fields default to 0, and the bool fields default to false.
        /// </summary>
        public virtual int Version { get; set; }
        public virtual bool AllowZeroStartMileage { get; set; }
        public virtual bool AllowStaffDiaryCreate { get; set; }
        public virtual bool AllowJourneyReject { get; set; }
        public virtual string CancelReasons { get; set; }
        public virtual bool AfterMode { get; set; }
        public virtual bool AllowNoMileage { get; set; }
    }
}
