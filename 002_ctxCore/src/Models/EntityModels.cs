/*
 * Plain data classes used across the program. Each one has only auto-properties, with no methods,
 * validation or logic between fields, so any rule linking two fields must be kept by the callers.
 * Some classes hold others: ctxBasicContact holds a ctxBasicPerson and a CommonAddress,
 * ctxFolderItem holds a list of ctxFileItem, and ctxGoFinishVehJourney holds a list of
 * ctxGoMileage. Starting values differ from class to class: some strings start empty and some
 * dates start at DateTime.MinValue, while other fields start null, so the null checks needed
 * depend on the class. ctxGoMessage is the one class here with System.Text.Json attributes that
 * rename its JSON fields.
 */
using System;
using System.Collections.Generic;
using System.Text.Json.Serialization;

namespace ctxCore.Models
{
    /// <summary>
    /// Stores coordinates as float. Near latitude 51 a float can only step by about 0.0000038
    /// degrees, roughly 0.4 m, so finer values are rounded.
    /// </summary>
    public class ctPoint
    {
        public virtual float latitude { get; set; }
        public virtual float longitude { get; set; }

        public ctPoint() { }
    }

    /// <summary>
    /// Has the same lower-case names as ctPoint but uses double. Nothing converts between the two
    /// classes, and going from double to float needs an explicit cast that loses precision.
    /// </summary>
    public class ctLatLong
    {
        public virtual double latitude { get; set; }
        public virtual double longitude { get; set; }

        public ctLatLong() { }
    }

    /// <summary>
    /// Every string starts null and ctIndex starts at 0. Nothing here parses Forecolor or
    /// Backcolor, so their format is set by the code that reads them.
    /// </summary>
    public class ctxCode
    {
        public virtual string Text { get; set; }
        public virtual string ctRules { get; set; }
        public virtual string Val { get; set; }
        public virtual int ctIndex { get; set; }
        public virtual string Forecolor { get; set; }
        public virtual string Backcolor { get; set; }

        public ctxCode() { }


    }

    /// <summary>
    /// There are no initializers, so every string starts null and MailingList starts false. A user
    /// built without Email or DisplayName carries nulls, unlike the empty-string defaults in
    /// CommonAddress.
    /// </summary>
    public class ctxAppUser
    {
        public virtual string FirstName { get; set; }
        public virtual string UserRef { get; set; }
        public virtual bool MailingList { get; set; }
        public virtual string Email { get; set; }
        public virtual string Surname { get; set; }
        public virtual string DisplayName { get; set; }
        public virtual string IdProvider { get; set; }
        public virtual string LiveTheme { get; set; }

    }

    public class ctxAppPlatform
    {
        public virtual string Platform { get; set; }
        public virtual string AppStoreId { get; set; }
        public virtual string PaymentRef { get; set; }
        public virtual string SubscriptionRef { get; set; }
    }

    /// <summary>
    /// Every string defaults to the empty string, so joining address parts meets no null unless a
    /// caller assigns null on purpose.
    /// </summary>
    public class CommonAddress
    {
        public virtual long PlaceId { get; set; }

        public virtual string AddressPrefix { get; set; } = "";
        public virtual string SubBuildingName { get; set; } = "";
        public virtual string BuildingName { get; set; } = "";
        public virtual string BuildingNumber { get; set; } = "";
        public virtual string Street { get; set; } = "";
        public virtual string District { get; set; } = "";
        public virtual string Town { get; set; } = "";
        public virtual string County { get; set; } = "";
        public virtual string PostCode { get; set; } = "";
        /// <summary>
        /// These four floats have no initializer, so an unset address reads as 0, 0. That is also a
        /// valid coordinate pair, so it can't be told apart from a real point there.
        /// </summary>
        public virtual float Latitude { get; set; }
        public virtual float Longitude { get; set; }
        public virtual float Northing { get; set; }
        public virtual float Easting { get; set; }
        public virtual string MapRef { get; set; } = "";
        public virtual string W3W { get; set; } = "";
        public virtual string UPRN { get; set; } = "";
        public virtual string CtId { get; set; } = "";

    }

    /// <summary>
    /// Strings start empty and AccountStatusDate starts at DateTime.MinValue, which callers can
    /// test to tell that the date was never set.
    /// </summary>
    public class ctxBankDetails
    {
        public virtual long AccountId { get; set; }
        public virtual long OwnerId { get; set; }
        public virtual long OwnerType { get; set; }
        public virtual string BankName { get; set; } = string.Empty;
        public virtual string AccountName { get; set; } = string.Empty;
        public virtual string SortCode { get; set; } = string.Empty;
        public virtual string AccountNumber { get; set; } = string.Empty;
        public virtual string Reference { get; set; } = string.Empty;
        public virtual string AccountType { get; set; } = string.Empty;
        public virtual string AccountStatus { get; set; } = string.Empty;
        public virtual string AccountStatusReason { get; set; } = string.Empty;
        public virtual DateTime AccountStatusDate { get; set; } = DateTime.MinValue;
        public virtual string AccountNotes { get; set; } = string.Empty;
        public virtual telriNexRecordFields StandardRecordFields { get; set; }

    }

    /// <summary>
    /// Person and Address have no initializers, so both are null until assigned. Reading their
    /// members before that throws.
    /// </summary>
    public class ctxBasicContact
    {
        /// <summary>
        /// This PersonId is separate from Person.PersonId, and setting one does not change the
        /// other. Code that builds a contact must keep the two equal itself.
        /// </summary>
        public virtual long PersonId { get; set; }
        public virtual ctxBasicPerson Person { get; set; }
        public virtual CommonAddress Address { get; set; }
        public virtual string Role { get; set; } = string.Empty;
    }

    /// <summary>
    /// Strings default to empty, the two dates default to DateTime.MinValue, and PersonId and PicId
    /// start at 0.
    /// </summary>
    public class ctxBasicPerson
    {
        public virtual long PersonId { get; set; }
        public virtual string Title { get; set; } = string.Empty;
        public virtual string Forename { get; set; } = string.Empty;
        public virtual string Surname { get; set; } = string.Empty;
        public virtual string Telephone { get; set; } = string.Empty;
        /// <summary>
        /// Telephone, Telephone1, OtherPhone and Mobile are independent strings. Nothing chooses a
        /// main number or removes duplicates among them.
        /// </summary>
        public virtual string Telephone1 { get; set; } = string.Empty;
        public virtual string OtherPhone { get; set; } = string.Empty;
        public virtual string Email { get; set; } = string.Empty;
        public virtual string Mobile { get; set; } = string.Empty;
        public virtual string Gender { get; set; } = string.Empty;
        public virtual DateTime DateOfBirth { get; set; } = DateTime.MinValue;
        public virtual string MiddleNames { get; set; } = string.Empty;
        public virtual string NamePrefix { get; set; } = string.Empty;
        public virtual string NameSuffix { get; set; } = string.Empty;
        public virtual string UserRef { get; set; } = string.Empty;
        /// <summary>
        /// GDPRAproved is a date and GDPRConsent is a separate bool, and neither is derived from
        /// the other. A record can therefore hold consent true while the date is still
        /// DateTime.MinValue.
        /// </summary>
        public virtual DateTime GDPRAproved { get; set; } = DateTime.MinValue;
        public virtual long PicId { get; set; }
        public virtual bool GDPRConsent { get; set; }
        public virtual telriNexRecordFields StandardRecordFields { get; set; }


    }

    /// <summary>
    /// EventStatus and EventType are raw ints, and no enum in this code gives them meaning. Nothing
    /// requires DueDate to fall on or after EventDate.
    /// </summary>
    public class ctxBasicEvent
    {
        public virtual long EventId { get; set; }
        public virtual string EventDesc { get; set; } = string.Empty;
        public virtual long OwnerId { get; set; }
        public virtual int EventStatus { get; set; }
        public virtual int EventType { get; set; }
        public virtual DateTime EventDate { get; set; } = DateTime.MinValue;
        public virtual DateTime DueDate { get; set; } = DateTime.MinValue;
        public virtual bool Reminder { get; set; }
        public virtual string Notes { get; set; } = string.Empty;
        public virtual string AttachedDoc { get; set; } = string.Empty;
        public virtual string OtherRef { get; set; } = string.Empty;
        public virtual string Ref { get; set; } = string.Empty;

    }

    /// <summary>
    /// Unlike most classes here, these properties are not virtual, so a subclass cannot override
    /// them.
    /// </summary>
    public class ctxDocument
    {
        public long DocId { get; set; }
        public string DocumentName { get; set; } = string.Empty;
        public string DocExtension { get; set; } = string.Empty;
        /// <summary>
        /// DocumentData starts null, so code that reads its Length must check for null first.
        /// DocExtension is stored apart from DocumentName, and nothing keeps the two consistent.
        /// </summary>
        public byte[] DocumentData { get; set; }
        public string DocSource { get; set; } = string.Empty;
        public telriNexRecordFields StandardRecordFields { get; set; }
    }
    /// <summary>
    /// All eight strings start empty, so fields left unset read as empty rather than null.
    /// RequestType is free text and is not checked against any list here.
    /// </summary>
    public class ctxActivationRequest
    {
        public virtual string UserRef { get; set; } = "";
        public virtual string EmailAddress { get; set; } = "";
        public virtual string ActivationId { get; set; } = "";
        public virtual string RequestType { get; set; } = "";
        public virtual string ClientId { get; set; } = "";
        public virtual string DemoProjectName { get; set; } = "";
        public virtual string DemoPhone { get; set; } = "";
        public virtual string DemoComments { get; set; } = "";

    }

    /// <summary>
    /// No property has an initializer: strings start null, longs start at 0, bools start false and
    /// LicenceExpiry starts at DateTime.MinValue. ProjectConnectionString, DbName and ServerName
    /// are each set on their own, and nothing derives one from another.
    /// </summary>
    public class nordaTecion
    {
        public virtual string RoleRef { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual string IxrolorRole { get; set; }
        public virtual long ctxStaffId { get; set; }
        public virtual long ctxStaffLevel { get; set; }
        public virtual string Email { get; set; }
        public virtual string AdminEmail { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string DbName { get; set; }
        public virtual string ServerName { get; set; }
        public virtual string CurrentIP { get; set; }
        public virtual bool Default { get; set; }
        public virtual DateTime LicenceExpiry { get; set; }
        public virtual bool IsLocal { get; set; }
        public virtual string LocalConfig { get; set; }
        public virtual string UserGeneralProfile { get; set; }
        public virtual string ProjectConnectionString { get; set; }
        public virtual string DisplayName { get; set; }
        public virtual string ExternalCon { get; set; }
        public virtual string ExternalTenantId { get; set; }
        public virtual string ExternalClientId { get; set; }
        public virtual string ExternalClientSecret { get; set; }

    }

    /// <summary>
    /// Content is a string rather than bytes, unlike ctxDocument.DocumentData. FolderName is not
    /// linked to any ctxFolderItem object.
    /// </summary>
    public class ctxFileItem
    {
        public virtual string Name { get; set; } = string.Empty;
        public virtual string SimpleName { get; set; } = string.Empty;
        public virtual string URL { get; set; } = string.Empty;
        public virtual string Content { get; set; } = string.Empty;
        public virtual string ContentType { get; set; } = string.Empty;
        public virtual string FolderName { get; set; } = string.Empty;
        public virtual DateTime Created { get; set; } = DateTime.MinValue;

    }

    public class ctxFolderItem
    {
        public virtual string Name { get; set; } = string.Empty;
        public virtual string Url { get; set; } = string.Empty;
        /// <summary>
        /// Items has no initializer and is not virtual, so a new folder holds a null list. Callers
        /// must assign a list before adding files.
        /// </summary>
        public List<ctxFileItem> Items { get; set; }
    }

    /// <summary>
    /// Shares most of its fields with ctxGoProgressMsg. It lacks Action, Info and GoMsgId, and it
    /// adds the Mileage list.
    /// </summary>
    public class ctxGoFinishVehJourney
    {
        public virtual string ProjectId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual long ProvId { get; set; }
        public virtual DateTime Start { get; set; }
        public virtual DateTime Finish { get; set; }
        public virtual double Longitude { get; set; }
        public virtual double Lattitude { get; set; }
        public virtual int Progress { get; set; }
        public virtual int Seats { get; set; }
        public virtual int Wheelchairs { get; set; }
        public virtual double Cash { get; set; }
        /// <summary>
        /// Starts null. Each ctxGoMileage in it repeats ProvId and ProjectId, and nothing checks
        /// that those match the values on this object.
        /// </summary>
        public virtual List<ctxGoMileage> Mileage { get; set; }
    }

    /// <summary>
    /// StaffId, DriverId and PAId are three separate longs. Setting one never fills the others, so
    /// code must set the one its reader expects.
    /// </summary>
    public class ctxGoHubUser
    {
        public virtual string UserRef { get; set; }
        public virtual string HubName { get; set; }
        public virtual DateTime Arrived { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string DisplayName { get; set; }
        public virtual long StaffId { get; set; }
        public virtual long DriverId { get; set; }
        public virtual long PAId { get; set; } // should use StaffId
        public virtual bool IsOnline { get; set; }
        public virtual string App { get; set; }
    }

    /// <summary>
    /// The Pu and Do fields come in parallel sets: name, address, id, type and coordinates.
    /// </summary>
    public class ctxGoJourney
    {
        public virtual string GoRef { get; set; }
        public virtual long ProvId { get; set; }
        public virtual long JourneyId { get; set; }
        public virtual long RequestId { get; set; }
        public virtual long UserId { get; set; }
        public virtual long VehNo { get; set; }
        public virtual long AccessId { get; set; }
        public virtual int UserType { get; set; }
        public virtual string UserName { get; set; }
        public virtual DateTime Start { get; set; }
        public virtual DateTime Finish { get; set; }
        public virtual string OdoUnits { get; set; }
        public virtual string PuName { get; set; }
        public virtual string PuAddress { get; set; }
        /// <summary>
        /// Each Pu and Do coordinate is stored twice, as a string here and as a double in the Nr
        /// properties below. They are independent properties, so changing PuLatitude leaves
        /// PuLatitudeNr as it was, and callers must keep the two in step.
        /// </summary>
        public virtual string PuLatitude { get; set; }
        public virtual string PuLongitude { get; set; }
        public virtual string DoName { get; set; }
        public virtual string DoAddress { get; set; }
        public virtual string DoLatitude { get; set; }
        public virtual string DoLongitude { get; set; }
        public virtual int Seats { get; set; }
        public virtual int Wheelchairs { get; set; }
        public virtual int Progress { get; set; }
        public virtual string JourneyNotes { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string VehName { get; set; }
        public virtual string VehType { get; set; }
        public virtual double Cash { get; set; }
        public virtual double ExternalPrice { get; set; }
        public virtual string ExternalRateName { get; set; }
        public virtual int CtStatus { get; set; }
        public virtual long PAId { get; set; }
        public virtual int BSOG { get; set; }
        public virtual long PuId { get;set; }
        public virtual long DoId { get;set; }
        public virtual int PuType { get;set; }
        public virtual int DoType { get;set; }
        public virtual int ScheduleType { get; set; }
        public virtual DateTime Downloaded { get; set; }
        public virtual long DriverId { get; set; }
        public virtual long RunId { get; set; }
        public virtual string MyTheme { get; set; }        
        /// <summary>
        /// Progress is an int while ThemedProgress is a string, and nothing here derives one from
        /// the other.
        /// </summary>
        public virtual string ThemedProgress { get; set; }
        public virtual double PuLatitudeNr { get; set; }
        public virtual double PuLongitudeNr { get; set; }
        public virtual double DoLatitudeNr { get; set; }
        public virtual double DoLongitudeNr { get; set; }
        public virtual string AccessNotes { get; set; }
        public virtual string CancelReason { get; set; }



    }

    /// <summary>
    /// Every distance value is stored, not computed. For example, with StartOdo 1000 and FinishOdo
    /// 1025, Distance stays 0 until a caller sets it, and the Miles flag converts none of these
    /// values.
    /// </summary>
    public class ctxGoMileage
    {
        public virtual long ProvId { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual long MileageId { get; set; }
        public virtual long VehNo { get; set; }
        public virtual long JourneyId { get; set; }
        public virtual long RequestId { get; set; }
        public virtual long StartOdo { get; set; }
        public virtual long FinishOdo { get; set; }
        public virtual long Distance { get; set; }
        public virtual string MileageType { get; set; }
        public virtual bool Miles { get; set; }
        public virtual int BSOG { get; set; }
        public virtual long DistM { get; set; }
        public virtual long DistK { get; set; }
        public virtual long DriverId { get; set; }
        public virtual string CtId { get; set; }
        public virtual string VehicleDesc { get; set; }
        public virtual string VehicleRegNo { get; set; }

    }

    /// <summary>
    /// System.Text.Json reads and writes these properties under the lower-case names in the
    /// attributes, so ProvId appears as provid. Renaming a C# property keeps the JSON name, but
    /// editing an attribute string changes it.
    /// </summary>
    public class ctxGoMessage
    {
        [JsonPropertyName("message")]
        public string Message { get; set; }
        [JsonPropertyName("messagename")]
        public string Messagename { get; set; }
        [JsonPropertyName("projectid")]
        public string ProjectId { get; set; }
        [JsonPropertyName("fromuserref")]
        public string FromUserRef { get; set; }
        [JsonPropertyName("fromname")]
        public string FromName { get; set; }
        [JsonPropertyName("provid")]
        public long ProvId { get; set; }
        [JsonPropertyName("requestpath")]
        public string RequestPath { get; set; }
        [JsonPropertyName("latitude")]
        public double Latitude { get; set; }
        [JsonPropertyName("longitude")]
        public double Longitude { get; set; }
        /// <summary>
        /// Start, Finish and Sent are non-nullable DateTime values, so when they are missing from
        /// the JSON they stay at DateTime.MinValue after deserialization.
        /// </summary>
        [JsonPropertyName("start")]
        public DateTime Start { get; set; }
        [JsonPropertyName("finish")]
        public DateTime Finish { get; set; }
        [JsonPropertyName("touserref")]
        public string ToUserRef { get; set; }
        [JsonPropertyName("action")]
        public string Action { get; set; } // used as Type for actual Immediate Message and to identify completed Immediate Message
        [JsonPropertyName("info")]
        public string Info { get; set; }
        [JsonPropertyName("sent")]
        public DateTime Sent { get; set; }
        [JsonPropertyName("localstatus")]
        public int LocalStatus { get; set; }
        /// <summary>
        /// JsonIgnore keeps TimeReceived out of the JSON in both directions, so it only ever holds
        /// a value assigned in code.
        /// </summary>
        [JsonIgnore]
        public DateTime TimeReceived { get; set; }
    }

    /// <summary>
    /// OldId, NewId and OtherId read as 0 when unset. NotificationId is a string, unlike the long
    /// ids.
    /// </summary>
    public class ctxGoNotificationMsg
    {
        public virtual string ProjectId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual long ProvId { get; set; }
        public virtual string Action { get; set; }
        public virtual int Progress { get; set; }
        public virtual string Info { get; set; }
        public virtual long OldId { get; set; }
        public virtual long NewId { get; set; }
        public virtual long OtherId { get; set; }
        public virtual string NotificationId { get; set; }
    }

    /// <summary>
    /// Holds the fields of ctxGoFinishVehJourney except Mileage, plus Action, Info and GoMsgId.
    /// </summary>
    public class ctxGoProgressMsg
    {
        public virtual string ProjectId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual long ProvId { get; set; }
        public virtual DateTime Start { get; set; }
        public virtual DateTime Finish { get; set; }
        public virtual double Longitude { get; set; }
        public virtual double Lattitude { get; set; }
        public virtual string Action { get; set; }
        public virtual int Progress { get; set; }
        public virtual string Info { get; set; }
        public virtual int Seats { get; set; }
        public virtual int Wheelchairs { get; set; }
        public virtual double Cash { get; set; }
        public virtual string GoMsgId { get; set; }

    }

    /// <summary>
    /// Puts driver details and the details of one project in a single flat record, so a driver on
    /// two projects needs two objects. Nothing keeps DefaultProject true on only one of them.
    /// </summary>
    public class ctxGoProjectDriver
    {
        public virtual string UserRef { get; set; }
        public virtual string DriverName { get; set; }
        public virtual string Email { get; set; }
        public virtual string Phone { get; set; }
        public virtual string Mobile { get; set; }
        public virtual string Address { get; set; }
        public virtual double Lattitude { get; set; }
        public virtual double Longitude { get; set; }
        public virtual string What3Words { get; set; }
        public virtual long DriverId { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string ProjectPhone { get; set; }
        public virtual string ProjectWebsite { get; set; }
        public virtual string ProjectEmail { get; set; }
        public virtual string ProjectScheduleRules { get; set; }
        public virtual string ProjectGeneralRules { get; set; }
        public virtual bool DefaultProject { get; set; }
        /// <summary>
        /// These dates have no initializer and read as DateTime.MinValue until set, so a test such
        /// as LicenceExpiry &lt; DateTime.Now is true for an unset date.
        /// </summary>
        public virtual DateTime LicenceCheck { get; set; }
        public virtual DateTime LicenceExpiry { get; set; }
        public virtual DateTime PhotoCardExpiry { get; set; }
        public virtual DateTime DisclosureExpiry { get; set; }
        public virtual bool Disclosure { get; set; }
        public virtual DateTime TrainingExpiry { get; set; }
        public virtual string UserGeneralProfile { get; set; }
        public virtual string UserAppProfile { get; set; }
    }

    
}
