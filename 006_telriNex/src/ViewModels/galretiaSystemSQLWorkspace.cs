/*
 * Builds, without running anything, the T-SQL that recreates stored procedures, scalar functions
 * and views in the galretiaSys_System schema, with one list per kind of object. GetProcsSQLList,
 * GetFunctionsSQLList and GetViewSQLList each build a new list on every call. For each object they
 * add a drop guard named from SQLWorkspaceName, then its CREATE text, so the entries must run in
 * list order for each guard to clear the way for its CREATE. The view RegularManagerBase calls
 * GetUserTypeText and GetFrequencyString, so the function list must have run before the view list,
 * and several procedures read the three views. SQLWorkspaceName is the only state the getters
 * share.
 */
using telriNex.Models;
using System;
using System.Collections.Generic;
using System.Text;


namespace telriNex.ViewModels
{
    /// <summary>
    /// Produces the T-SQL scripts for the galretiaSys_System schema. Each list holds a drop guard
    /// followed by the matching CREATE, and each entry is meant to run as its own batch, because
    /// CREATE PROCEDURE, CREATE FUNCTION and CREATE VIEW must each be the first statement in a
    /// batch.
    /// </summary>
    public class galretiaSystemSQLWorkspace : galretiaSQLWorkspace
    {

        /// <summary>
        /// Used only to build the object names in the drop guards. The CREATE texts spell out
        /// galretiaSys_System themselves, so a different value here changes which objects are
        /// dropped but not where they are created.
        /// </summary>
        public string SQLWorkspaceName { get; set; }


        public galretiaSystemSQLWorkspace()
        {
            // The default equals the schema written into every CREATE text in the three lists, so
            // each guard names exactly the object its next entry recreates.
            SQLWorkspaceName = "galretiaSys_System";
        }

        #region Special Procs

        /// <summary>
        /// Returns sixty strings for thirty procedures, each guard directly followed by its CREATE,
        /// in a fixed order. PN, q and sb are reused for every procedure, and sb is replaced with a
        /// new StringBuilder before each CREATE so no earlier text carries into the next one. The
        /// list is new on every call, so a caller that changes it does not affect later calls.
        /// </summary>
        public List<string> GetProcsSQLList()
        {
            List<string> Items = new List<string>();


            // PN is used only in the guard; with the default SQLWorkspaceName it holds
            // galretiaSys_System.RegularManagerAllRequests here.
            string PN = "";
            PN = SQLWorkspaceName + ".RegularManagerAllRequests";
            // object_id with type 'p' returns NULL when no stored procedure of that name exists.
            // On a fresh database the guard therefore does nothing, and on a rerun it drops the
            // old procedure so the CREATE that follows does not fail on a name already taken.
            // Environment.NewLine only separates the two statements as whitespace.
            String q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            StringBuilder sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.RegularManagerAllRequests  "); 
// Every fragment starts with a space and none holds a line break, so the procedure is built as one
// long line. For example ' @SV bigint ' followed by '  AS ' gives '@SV bigint   AS'; without those
// spaces the text would read 'bigintAS'.
sb.Append(" @STP int,"); 
sb.Append(" @SD Date,"); 
sb.Append(" @FD Date,"); 
// @SV picks the branch in the body: a value above 0 limits rows to that ServiceId, while 0, a
// negative value or NULL (NULL > 0 is not true) returns every service for the schedule type and
// date window.
sb.Append(" @SV bigint "); 
sb.Append("  AS "); 
// SET NOCOUNT ON stops the rows-affected messages, so the caller receives only the result set.
sb.Append("  SET NOCOUNT ON "); 
// Both branches are the same SELECT apart from the ServiceId test, so their column lists must be
// changed together or callers would see different shapes depending on @SV. RegularFinishDate must
// fall between @SD and one day after @FD, both ends included: with @FD on a Monday, a finish on
// the Tuesday still matches. Provision prefers the run: Parent 5 gives that run's RunName, Parent
// 0 with VehNo 12 gives the vehicle's DiaryDescription, and both 0 gives 'UnAllocated'. The outer
// joins keep every RegularManagerBase row, with NULLs where nothing matches.
sb.Append("  IF @SV > 0 SELECT    galretiaSys_System.RegularManagerBase.UserName, galretiaSys_System.RegularManagerBase.UserType, galretiaSys_System.RegularManagerBase.ctService, galretiaSys_System.RegularManagerBase.RegularStartDate,    galretiaSys_System.RegularManagerBase.RegularFinishDate, galretiaSys_System.RegularManagerBase.FrequencyStyle, galretiaSys_System.RegularManagerBase.SelectedDays, galretiaSys_System.RegularManagerBase.StartTime,    galretiaSys_System.RegularManagerBase.PuName, galretiaSys_System.RegularManagerBase.PuAddress, galretiaSys_System.RegularManagerBase.FinishTime, galretiaSys_System.RegularManagerBase.DoName,    galretiaSys_System.RegularManagerBase.DoAddress, galretiaSys_System.RegularManagerBase.RequestId, galretiaSys_System.RegularManagerBase.JourneyId, galretiaSys_System.RegularManagerBase.ctStatus,    galretiaSys_System.RegularManagerBase.DriverId, galretiaSys_System.RegularManagerBase.PAId, galretiaSys_System.RegularManagerBase.UserId, Driver.Forename + ' ' + Driver.Surname AS DriverName,    PA.Forename + ' ' + PA.Surname AS PAName, galretiaSys_System.RegularManagerBase.ScheduleType, galretiaSys_System.LastActiveProviders.LastActiveDate, galretiaSys_System.RegularManagerBase.Parent, galretiaSys_System.RegularManagerBase.VehNo, CASE WHEN  galretiaSys_System.RegularManagerBase.Parent > 0 THEN ctRuns.RunName ELSE CASE WHEN galretiaSys_System.RegularManagerBase.VehNo > 0 THEN galretiaVehicles.DiaryDescription ELSE  'UnAllocated' END END AS Provision,    galretiaSys_System.RegularManagerBase.FrequencyDays, galretiaSys_System.RegularManagerBase.FrequencyUnit, galretiaSys_System.RegularManagerBase.FrequencyNo, galretiaSys_System.RegularManagerBase.FreqType, galretiaSys_System.RegularManagerBase.ChargeId, galretiaSys_System.RegularManagerBase.Seats, galretiaSys_System.RegularManagerBase.Wheelchairs  FROM    galretiaVehicles RIGHT OUTER JOIN   galretiaSys_System.RegularManagerBase ON galretiaVehicles.VehNo = galretiaSys_System.RegularManagerBase.VehNo LEFT OUTER JOIN   ctRuns ON galretiaSys_System.RegularManagerBase.Parent = ctRuns.RunId LEFT OUTER JOIN   galretiaSys_System.LastActiveProviders ON galretiaSys_System.RegularManagerBase.JourneyId = galretiaSys_System.LastActiveProviders.JourneyId LEFT OUTER JOIN   galretiaPeople AS PA ON galretiaSys_System.RegularManagerBase.PAId = PA.PersonId LEFT OUTER JOIN   galretiaPeople AS Driver ON galretiaSys_System.RegularManagerBase.DriverId = Driver.PersonId  WHERE (galretiaSys_System.RegularManagerBase.ScheduleType = @STP) AND (galretiaSys_System.RegularManagerBase.ServiceId = @SV) AND (galretiaSys_System.RegularManagerBase.RegularFinishDate BETWEEN @SD AND DATEADD(DAY,1,@FD)) ORDER BY galretiaSys_System.RegularManagerBase.RequestId, galretiaSys_System.RegularManagerBase.StartTime ELSE  SELECT    galretiaSys_System.RegularManagerBase.UserName, galretiaSys_System.RegularManagerBase.UserType, galretiaSys_System.RegularManagerBase.ctService, galretiaSys_System.RegularManagerBase.RegularStartDate,    galretiaSys_System.RegularManagerBase.RegularFinishDate, galretiaSys_System.RegularManagerBase.FrequencyStyle, galretiaSys_System.RegularManagerBase.SelectedDays, galretiaSys_System.RegularManagerBase.StartTime,  galretiaSys_System.RegularManagerBase.PuName, galretiaSys_System.RegularManagerBase.PuAddress, galretiaSys_System.RegularManagerBase.FinishTime, galretiaSys_System.RegularManagerBase.DoName,    galretiaSys_System.RegularManagerBase.DoAddress, galretiaSys_System.RegularManagerBase.RequestId, galretiaSys_System.RegularManagerBase.JourneyId, galretiaSys_System.RegularManagerBase.ctStatus,    galretiaSys_System.RegularManagerBase.DriverId, galretiaSys_System.RegularManagerBase.PAId, galretiaSys_System.RegularManagerBase.UserId, Driver.Forename + ' ' + Driver.Surname AS DriverName,    PA.Forename + ' ' + PA.Surname AS PAName, galretiaSys_System.RegularManagerBase.ScheduleType, galretiaSys_System.LastActiveProviders.LastActiveDate, galretiaSys_System.RegularManagerBase.Parent, galretiaSys_System.RegularManagerBase.VehNo, \t\t\t\t\t\t  CASE WHEN  galretiaSys_System.RegularManagerBase.Parent > 0 THEN ctRuns.RunName ELSE CASE WHEN galretiaSys_System.RegularManagerBase.VehNo > 0 THEN galretiaVehicles.DiaryDescription ELSE  'UnAllocated' END END AS Provision,    galretiaSys_System.RegularManagerBase.FrequencyDays, galretiaSys_System.RegularManagerBase.FrequencyUnit, galretiaSys_System.RegularManagerBase.FrequencyNo, galretiaSys_System.RegularManagerBase.FreqType, galretiaSys_System.RegularManagerBase.ChargeId, galretiaSys_System.RegularManagerBase.Seats, galretiaSys_System.RegularManagerBase.Wheelchairs  FROM    galretiaVehicles RIGHT OUTER JOIN   galretiaSys_System.RegularManagerBase ON galretiaVehicles.VehNo = galretiaSys_System.RegularManagerBase.VehNo LEFT OUTER JOIN   ctRuns ON galretiaSys_System.RegularManagerBase.Parent = ctRuns.RunId LEFT OUTER JOIN   galretiaSys_System.LastActiveProviders ON galretiaSys_System.RegularManagerBase.JourneyId = galretiaSys_System.LastActiveProviders.JourneyId LEFT OUTER JOIN   galretiaPeople AS PA ON galretiaSys_System.RegularManagerBase.PAId = PA.PersonId LEFT OUTER JOIN   galretiaPeople AS Driver ON galretiaSys_System.RegularManagerBase.DriverId = Driver.PersonId  WHERE (galretiaSys_System.RegularManagerBase.ScheduleType = @STP) AND (galretiaSys_System.RegularManagerBase.RegularFinishDate BETWEEN @SD AND DATEADD(DAY,1,@FD)) ORDER BY galretiaSys_System.RegularManagerBase.RequestId, galretiaSys_System.RegularManagerBase.StartTime");


            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".InsertCopyJourney";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Copies the Trips row whose JourneyId is @ID into a new Trips row. It returns the new
            // identity through SELECT SCOPE_IDENTITY() as a one-row result set. If @ID matches no
            // row, nothing is inserted and that result is NULL.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.InsertCopyJourney  "); 
sb.Append(" @ID bigint,"); 
sb.Append(" @SD Date,"); 
// @RID becomes the copy's RequestId in place of the source row's, and @SD supplies the date that
// the copied times are moved onto.
sb.Append(" @RID bigint,"); 
sb.Append(" @INITS VARCHAR(15),"); 
// @Unal = 1 writes 0 into Parent, DriverId, PAId and VehNo, so the copy starts with no run,
// driver, PA or vehicle; any other value keeps the source's values.
sb.Append(" @Unal bit"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// Each time column is rebuilt as midnight of @SD plus the source's time of day: a PuTime whose
// time part is 08:30 becomes 08:30 on @SD, whatever date it held before. PuTime, DoTime, DueStart
// and DueFinish are all moved this way. The copy also gets a fresh NEWID() text as CtId, the
// current time for LastEdit and DateCreated, ctStatus 0 and ctStaff from the initials. All other
// listed columns are copied unchanged.
sb.Append(" INSERT INTO Trips   (RequestId, JourneyType, Parent, PuId, PuType, PuName, PuAddress, PuZone, PuLat, PuLong, PuNorth, PuEast, PuMapRef, PuTime, PuNotes, DoNotes, DoId, DoType, DoName, DoAddress, DoZone, DoLat, DoLong, DoNorth,    DoEast, DoMapRef, DoTime, InternalPrice, ExternalPrice, ExternalRate, InternalRate, Distance, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, DriverId, PAId, Seats, Wheelchairs, VehNo, Objective,    Subjective, FrequencyDays, FrequencyUnit, FrequencyNo, FreqType, Notes, Purpose, AccRef, UserId, SectionId, SectionText, TemplateId, LinkId, CarrierId, ChargeId, DueStart, DueFinish) SELECT   @RID, JourneyType, CASE WHEN @Unal = 1 THEN 0 ELSE Parent END, PuId, PuType, PuName, PuAddress, PuZone, PuLat, PuLong, PuNorth, PuEast, PuMapRef, CAST(@SD AS DATETIME) + CAST(convert(time,PuTime) AS datetime), PuNotes, DoNotes, DoId, DoType, DoName, DoAddress, DoZone, DoLat, DoLong, DoNorth,    DoEast, DoMapRef, CAST(@SD AS DATETIME) + CAST(convert(time,DoTime) AS datetime), InternalPrice, ExternalPrice, ExternalRate, InternalRate, Distance, ctIcon, CONVERT(varchar(50),NEWID()), GETDATE(),GETDATE(), 0, @Inits, ctReason, Score, CASE WHEN @Unal = 1 THEN 0 ELSE DriverId END, CASE WHEN @Unal = 1 THEN 0 ELSE PAId END, Seats, Wheelchairs, CASE WHEN @Unal = 1 THEN 0 ELSE VehNo END, Objective,    Subjective, FrequencyDays, FrequencyUnit, FrequencyNo, FreqType, Notes, Purpose, AccRef, UserId, SectionId, SectionText, TemplateId, LinkId, CarrierId, ChargeId, CAST(@SD AS DATETIME) + CAST(convert(time,DueStart) AS datetime), CAST(@SD AS DATETIME) + CAST(convert(time,DueFinish) AS datetime) FROM    Trips AS Trips_1 WHERE    (JourneyId = @ID)  SELECT SCOPE_IDENTITY()"); 
 

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".InsertCopyRequest";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Copies the Requests row whose RequestId is @ID into a new row and returns its
            // identity the same way as InsertCopyJourney. BookingStart and RegularStartDate both
            // take @SD, and BookingFinish and RegularFinishDate both take @FD, so the copy's
            // booking and regular ranges cover the same span. Only the Requests row is copied; no
            // Trips rows are touched.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.InsertCopyRequest  "); 
sb.Append(" @ID bigint,"); 
sb.Append(" @SD Date,"); 
sb.Append(" @FD Date,"); 
sb.Append(" @INITS VARCHAR(15)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// As in the journey copy, the new row gets a fresh CtId, the current time for LastEdit and
// DateCreated, ctStatus 0 and ctStaff from @Inits. The other listed columns are copied as they
// are, Regular and ScheduleType included.
sb.Append(" INSERT INTO Requests   (UserName, AccessNotes, UserId, UserType, Owner, OwnerType, BookingType, ctType, Parent, BookedBy, BookingStart, BookingFinish, ServiceId, BookingRef, Notes, PassType, Purpose, Udef1, Udef2, Udef3, Udef4, AccRef,    Regular, RegularStartDate, RegularFinishDate, FrequencyDays, FrequencyUnit, FrequencyNo, FreqType, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, Originator, ChargeForDriver, ChargeForPA,    InternalPrice, ExternalPrice, RequestReason, RequestSource, JourneySummary, AccessId, AccessLevel, ScheduleType) SELECT    UserName, AccessNotes, UserId, UserType, Owner, OwnerType, BookingType, ctType, Parent, BookedBy, @SD, @FD, ServiceId, BookingRef, Notes, PassType, Purpose, Udef1, Udef2, Udef3, Udef4, AccRef,    Regular, @SD, @FD, FrequencyDays, FrequencyUnit, FrequencyNo, FreqType, ctRules, ctIcon, CONVERT(varchar(50),NEWID()), GETDATE(),GETDATE(), 0, @Inits, ctReason, Score, Originator, ChargeForDriver, ChargeForPA,    InternalPrice, ExternalPrice, RequestReason, RequestSource, JourneySummary, AccessId, AccessLevel, ScheduleType FROM    Requests AS Requests_1 WHERE    (RequestId = @ID)  SELECT SCOPE_IDENTITY()"); 



            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".EndRegularRequestFromDate";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Ends a regular request at @SD in two statements that run in this order: first the
            // request's RegularFinishDate, ctStaff and LastEdit are updated, then the provider
            // rows of its journeys that start on or after @SD are deleted.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.EndRegularRequestFromDate  "); 
sb.Append(" @ID bigint,"); 
sb.Append(" @SD Date,"); 
sb.Append(" @INITS VARCHAR(15)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// The DELETE reaches providers through Trips.JourneyId and Trips.RequestId. Because the WHERE
// tests Requests.RequestId = @ID, provider rows with no matching trip or request are never
// deleted, despite the outer joins. The test is Start >= @SD, so providers starting on @SD itself
// go along with later ones, while earlier ones stay. If @ID matches no request, the UPDATE changes
// nothing and the DELETE removes nothing.
sb.Append(" UPDATE Requests SET RegularFinishDate = @SD, ctStaff = @INITS, LastEdit = GETDATE() WHERE RequestId = @ID  DELETE galretiaProviders  FROM    galretiaProviders LEFT OUTER JOIN   Trips ON galretiaProviders.JourneyId = Trips.JourneyId LEFT OUTER JOIN   Requests LEFT OUTER JOIN   ctServices ON Requests.ServiceId = ctServices.ServiceId ON Trips.RequestId = Requests.RequestId WHERE (Requests.RequestId = @ID) AND (galretiaProviders.Start >= @SD)"); 

 

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllDiaryCats";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Returns the ctCodes rows with ctParent 90 that at least one vehicle uses as its
            // DiaryCategory. Only vehicles with ShowInDiary 1 and ctStatus below 50 count, and
            // categories no such vehicle uses are not returned.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllDiaryCats  "); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // The GROUP BY over every selected column collapses the many vehicles sharing a
            // category into one row per code. Because the join is a LEFT OUTER JOIN from
            // galretiaVehicles, a shown vehicle whose DiaryCategory matches no such code yields a
            // row of NULLs, and all such vehicles collapse into one all-NULL row. The outer ORDER
            // BY on ctIndex sets the final order.
            sb.Append("     Select    Cats.CodeId, Cats.ctCode, Cats.ctStyle, Cats.ctRules, Cats.ctMatch, Cats.ctIcon, Cats.ctParent, Cats.ctType, Cats.ctOwner, Cats.CtId,    Cats.LastEdit, Cats.DateCreated, Cats.ctStatus, Cats.ctStaff, Cats.ctIndex, Cats.ctReason, Cats.Score, Cats.BackColor, Cats.ForeColor     FROM    galretiaVehicles LEFT OUTER JOIN   (Select    TOP (100) PERCENT CodeId, ctCode, ctStyle, ctRules, ctMatch, ctIcon, ctParent, ctType, ctOwner, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctIndex,      ctReason, Score, BackColor, ForeColor     FROM    ctCodes     WHERE    (ctParent = 90)     ORDER BY ctIndex) As Cats On galretiaVehicles.DiaryCategory = Cats.ctCode     WHERE    (galretiaVehicles.ShowInDiary = 1) And    (galretiaVehicles.ctStatus < 50)     GROUP BY  Cats.CodeId, Cats.ctCode, Cats.ctStyle, Cats.ctRules, Cats.ctMatch, Cats.ctIcon, Cats.ctParent, Cats.ctType, Cats.ctOwner, Cats.CtId,    Cats.LastEdit, Cats.DateCreated, Cats.ctStatus, Cats.ctStaff, Cats.ctIndex, Cats.ctReason, Cats.Score, Cats.BackColor, Cats.ForeColor     ORDER BY Cats.ctIndex "); 

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".OperatorDiaryCats";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Same as AllDiaryCats but limited to vehicles whose OpId equals @OP; an operator with
            // no shown vehicles gets an empty result.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.OperatorDiaryCats  "); 
sb.Append(" @OP bigint"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// The GROUP BY and the possible all-NULL row behave as in AllDiaryCats, and only the OpId test
// differs, so a change to the column list belongs in both procedures.
sb.Append("     Select    Cats.CodeId, Cats.ctCode, Cats.ctStyle, Cats.ctRules, Cats.ctMatch, Cats.ctIcon, Cats.ctParent, Cats.ctType, Cats.ctOwner, Cats.CtId,    Cats.LastEdit, Cats.DateCreated, Cats.ctStatus, Cats.ctStaff, Cats.ctIndex, Cats.ctReason, Cats.Score, Cats.BackColor, Cats.ForeColor     FROM    galretiaVehicles LEFT OUTER JOIN   (Select    TOP (100) PERCENT CodeId, ctCode, ctStyle, ctRules, ctMatch, ctIcon, ctParent, ctType, ctOwner, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctIndex,      ctReason, Score, BackColor, ForeColor     FROM    ctCodes     WHERE    (ctParent = 90)     ORDER BY ctIndex) As Cats On galretiaVehicles.DiaryCategory = Cats.ctCode     WHERE    (galretiaVehicles.ShowInDiary = 1) And  (galretiaVehicles.ctStatus < 50) AND (galretiaVehicles.OpId = @OP)      GROUP BY  Cats.CodeId, Cats.ctCode, Cats.ctStyle, Cats.ctRules, Cats.ctMatch, Cats.ctIcon, Cats.ctParent, Cats.ctType, Cats.ctOwner, Cats.CtId,    Cats.LastEdit, Cats.DateCreated, Cats.ctStatus, Cats.ctStaff, Cats.ctIndex, Cats.ctReason, Cats.Score, Cats.BackColor, Cats.ForeColor     ORDER BY Cats.ctIndex ");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllVehicleDiaryVehicles";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Reads the AllDiaryVehicles view, which already limits vehicles to ShowInDiary 1 and
            // ctStatus below 50, and sorts by DiaryCategory then DiaryDescription. The view must
            // exist before this procedure is called.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllVehicleDiaryVehicles  "); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            sb.Append(" SELECT    DriverName, DriverPhone, DriverID, RegNo, DiaryDescription, VehSeating, VehType, DiaryCategory, DriverUserId, Team, DriverType, ctZone, Lat, Long, North, East, PostalAddress, VehNo, Surname, MOT, RoadTax, Insurance,    ActiveFrom, ActiveUntil, DrivingLicenceCat, DriverCategory, DriverTraining, OpId FROM    galretiaSys_System.AllDiaryVehicles ORDER BY galretiaSys_System.AllDiaryVehicles.DiaryCategory, galretiaSys_System.AllDiaryVehicles.DiaryDescription"); 

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllVehicleDiaryVehiclesForOperator";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Identical to AllVehicleDiaryVehicles apart from the OpId = @OP filter, so the two
            // column lists should be kept in step.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllVehicleDiaryVehiclesForOperator  "); 
sb.Append(" @OP bigint"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
sb.Append(" SELECT    DriverName, DriverPhone, DriverID, RegNo, DiaryDescription, VehSeating, VehType, DiaryCategory, DriverUserId, Team, DriverType, ctZone, Lat, Long, North, East, PostalAddress, VehNo, Surname, MOT, RoadTax, Insurance,    ActiveFrom, ActiveUntil, DrivingLicenceCat, DriverCategory, DriverTraining, OpId FROM    galretiaSys_System.AllDiaryVehicles WHERE (galretiaSys_System.AllDiaryVehicles.OpId = @OP) ORDER BY galretiaSys_System.AllDiaryVehicles.DiaryCategory, galretiaSys_System.AllDiaryVehicles.DiaryDescription"); 

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".StaffDiaryForPersonInRange";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Returns one person's unavailable StaffDiary entries (Available 0, ctStatus below 50)
            // that overlap the @SD to @FD window, in StartDate order.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.StaffDiaryForPersonInRange  "); 
sb.Append(" @Sid bigint,"); 
sb.Append(" @SD DateTime,"); 
sb.Append(" @FD DateTime"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// StartDate <= @FD AND FinishDate >= @SD is an overlap test, so entries that start before or end
// after the window still count. For a 09:00 to 17:00 window, an entry from 08:00 to 10:00 matches
// and one from 17:30 to 18:00 does not. One ending exactly at 09:00 matches because both bounds
// are inclusive.
sb.Append(" SELECT    PersonId, ItemType, StartDate, FinishDate FROM    StaffDiary WHERE   (PersonId = @Sid) AND (Available = 0) AND (ctStatus < 50) AND (StartDate <= @FD) AND (FinishDate >= @SD) ORDER BY StartDate "); 

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".ProvsForDriverRequestInDateRange";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Lists the providers of driver @Did with ctStatus below 50 on the journeys of request
            // @Rid whose Start to Finish span overlaps @SD to @FD. It uses the same inclusive
            // overlap test as StaffDiaryForPersonInRange.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.ProvsForDriverRequestInDateRange  "); 
sb.Append(" @Rid bigint,"); 
sb.Append(" @Did bigint,"); 
sb.Append(" @SD DateTime,"); 
sb.Append(" @FD DateTime"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// The INNER JOIN to Trips is what ties a provider to a request, so providers whose JourneyId has
// no Trips row are never returned. Rows come back in Start then Finish order.
sb.Append(" SELECT    galretiaProviders.ProvId, galretiaProviders.Start, galretiaProviders.Finish, Trips.RequestId FROM    galretiaProviders INNER JOIN   Trips ON galretiaProviders.JourneyId = Trips.JourneyId WHERE    (Trips.RequestId = @Rid) AND (galretiaProviders.DriverId = @Did) AND (galretiaProviders.ctStatus < 50) AND (galretiaProviders.Start <= @FD) AND (galretiaProviders.Finish >= @SD) ORDER BY galretiaProviders.Start, galretiaProviders.Finish"); 
 
            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".GroupSystemSettings";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            // Returns every galretiaUserSettings row for one StaffGroup, ordered by SettingsType.
            // UpsertGroupSetting writes rows keyed by the same StaffGroup and SettingsType pair.
            sb.Append(" CREATE PROCEDURE galretiaSys_System.GroupSystemSettings  "); 
            sb.Append(" @Gp varchar(50)"); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            sb.Append(" Select SettingsId, SettingsType, StaffGroup, SettingValue, ctRules, ctOwner, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, StaffId FROM galretiaUserSettings WHERE (StaffGroup = @Gp)  ORDER BY SettingsType ");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllUserPrefs";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllUserPrefs  "); 
            sb.Append(" @ID bigint"); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // Returns all preference rows of one user, whatever their App, ordered by
            // galretiaType; AppUserPrefs is the variant filtered by App.
            sb.Append(" Select   CtId, ctUserId, galretiaType, UserOptions From galretiaUserPreferences Where (ctUserId = @ID) ORDER BY galretiaType "); 



            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllSystemCodes";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllSystemCodes  "); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // Ordering by ctParent then ctIndex keeps the codes of each parent together and in
            // their index order.
            sb.Append(" SELECT    CodeId, ctCode, ctStyle, ctRules, ctMatch, ctIcon, ctParent, ctType, ctOwner, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctIndex, ctReason, Score, BackColor, ForeColor, BackColorName, ForeColorName FROM    ctCodes ORDER BY ctParent, ctIndex");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllSystemZones";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllSystemZones  "); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // Select * ties the result's columns to those of ctZones; rows are sorted by ctIndex,
            // then by zone name where indexes are equal.
            sb.Append(" Select * From ctZones Order By ctIndex, ctZone");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllSystemServices";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllSystemServices  "); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // Same pattern for ctServices: every column, ordered by ctIndex and then ctService.
            sb.Append(" Select * From ctServices Order By ctIndex, ctService");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllSystemStaff";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.AllSystemStaff  "); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// The LEFT OUTER JOIN keeps staff whose DefOpId matches no operator, and their OperatorName comes
// back NULL. Rows are sorted by UserName.
sb.Append(" SELECT    galretiaStaff.StaffId, galretiaStaff.UserName, galretiaStaff.ctPassword, galretiaStaff.ctPreferences, galretiaStaff.PersonId, galretiaStaff.ServiceId, galretiaStaff.ctLevel, galretiaStaff.ParentGroup, galretiaStaff.StaffGroup, galretiaStaff.ctHomePage, galretiaStaff.TemplatesPath,    galretiaStaff.PlaceId, galretiaStaff.ctRules, galretiaStaff.ctIcon, galretiaStaff.CtId, galretiaStaff.LastEdit, galretiaStaff.DateCreated, galretiaStaff.ctStatus, galretiaStaff.ctStaff, galretiaStaff.ctReason, galretiaStaff.Score, galretiaStaff.LastLogIn, galretiaStaff.LastLogOut, galretiaStaff.ActiveUser,    galretiaStaff.PassExpiry, galretiaStaff.DefOpId, galretiaStaff.Email, galretiaStaff.galretiaLiveEnabled, galretiaStaff.LiveRef, galretiaStaff.ToolWorkspaces, galretiaStaff.PnPWorkspaces, galretiaStaff.UserRef, galretiaOperators.OperatorName FROM    galretiaStaff LEFT OUTER JOIN   galretiaOperators ON galretiaStaff.DefOpId = galretiaOperators.OperatorID ORDER BY galretiaStaff.UserName"); 



            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".OneStaffMember";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.OneStaffMember  "); 
            sb.Append(" @Uref varchar(50)");  
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
// UserRef LIKE @Uref treats % and _ in @Uref as wildcards, so a pattern can return several staff
// rows, sorted by UserName. A value with no wildcards works as a plain match.
sb.Append(" SELECT    StaffId, UserName, ctPassword, ctPreferences, PersonId, ServiceId, ctLevel, ParentGroup, StaffGroup, ctHomePage, TemplatesPath, PlaceId, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score,    LastLogIn, LastLogOut, ActiveUser, PassExpiry, DefOpId, Email, galretiaLiveEnabled, LiveRef, ToolWorkspaces, PnPWorkspaces, UserRef FROM    galretiaStaff WHERE (UserRef LIKE @Uref) ORDER BY UserName");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".OneStaffMemberFromId";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.OneStaffMemberFromId  "); 
            sb.Append(" @Sid bigint"); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // Returns the same column list as OneStaffMember but selects the row by StaffId
            // against @Sid.
            sb.Append(" SELECT    StaffId, UserName, ctPassword, ctPreferences, PersonId, ServiceId, ctLevel, ParentGroup, StaffGroup, ctHomePage, TemplatesPath, PlaceId, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score,    LastLogIn, LastLogOut, ActiveUser, PassExpiry, DefOpId, Email, galretiaLiveEnabled, LiveRef, ToolWorkspaces, PnPWorkspaces, UserRef FROM    galretiaStaff WHERE (StaffId LIKE @Sid) ORDER BY UserName");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AddUserRefToStaffMember";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE galretiaSys_System.AddUserRefToStaffMember  "); 
sb.Append(" @Sid bigint,"); 
sb.Append(" @Uref varchar(50),"); 
sb.Append(" @Rref varchar(50)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// Sets both UserRef and LiveRef on the staff row whose StaffId is @Sid; if no row has that id,
// nothing changes and no error is raised. After this update, OneStaffMember and AppStaffMember
// find the row by the new UserRef.
sb.Append(" UPDATE galretiaStaff SET UserRef = @Uref, LiveRef = @Rref WHERE (Staffid = @Sid)"); 



            Items.Add(sb.ToString());

            // Inserts one PassengerEvents row for each galretiaPassengers row whose UserId = @Id.
            // If none match, nothing is inserted. The event's CtId is the caller-supplied @Guid.
            PN = SQLWorkspaceName + ".InsertAutoEventPassenger";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.InsertAutoEventPassenger  "); 
sb.Append(" @Id bigint,"); 
sb.Append(" @Tp varchar(50),"); 
sb.Append(" @Inits varchar(50),"); 
sb.Append(" @Bdy text,"); 
sb.Append(" @Ref varchar(50),"); 
sb.Append(" @Guid varchar(50)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// GETDATE() is evaluated once for the statement, so EventDate, DueDate, LastEdit and DateCreated
// hold the same moment on every inserted row. The other fixed values set EventDesc to 'Auto Event'
// and the remaining columns to empty strings or 0.
sb.Append(" INSERT INTO PassengerEvents   (OwnerId, EventDate, DueDate, LastEdit, DateCreated, CtId, Notes, EventType, ctStaff, OwnerType, ctIcon, EventStyle, EventDesc, Reminder, Action, Target, EventStatus, Ref, OtherRef, ctStatus, ctReason, Objective, Subjective,    Amount, Score) SELECT    PersonId, GETDATE() AS Expr1, GETDATE() AS Expr2, GETDATE() AS Expr3, GETDATE() AS Expr4, @Guid AS Expr5, @Bdy AS Expr6, @Tp AS Expr7, @Inits AS Expr8, 0 AS Expr9, 0 AS Expr10, 0 AS Expr11,    'Auto Event' AS Expr12, 0 AS Expr13, '' AS Expr14, '' AS Expr15, 0 AS Expr16, @Ref AS Expr17, '' AS Expr18, 0 AS Expr19, '' AS Expr20, '' AS Expr21, '' AS Expr22, 0 AS Expr23, 0 as Scr FROM    galretiaPassengers WHERE    (UserId = @Id)"); 
 



            Items.Add(sb.ToString());

            // Same shape as the passenger version, except OwnerType is 3 and the owner comes from
            // galretiaPupils.
            PN = SQLWorkspaceName + ".InsertAutoEventPupil";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.InsertAutoEventPupil  "); 
sb.Append(" @Id bigint,"); 
sb.Append(" @Tp varchar(50),"); 
sb.Append(" @Inits varchar(50),"); 
sb.Append(" @Bdy text,"); 
sb.Append(" @Ref varchar(50),"); 
sb.Append(" @Guid varchar(50)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// Apart from the 3 written as OwnerType and the source and target tables, this text must stay in
// step with the passenger version, including the order of the fixed values, because INSERT ...
// SELECT matches columns by position, not by alias.
sb.Append(" INSERT INTO PupilEvents   (OwnerId, EventDate, DueDate, LastEdit, DateCreated, CtId, Notes, EventType, ctStaff, OwnerType, ctIcon, EventStyle, EventDesc, Reminder, Action, Target, EventStatus, Ref, OtherRef, ctStatus, ctReason, Objective, Subjective,    Amount, Score) SELECT    PersonId, GETDATE() AS Expr1, GETDATE() AS Expr2, GETDATE() AS Expr3, GETDATE() AS Expr4, @Guid AS Expr5, @Bdy AS Expr6, @Tp AS Expr7, @Inits AS Expr8, 3 AS Expr9, 0 AS Expr10, 0 AS Expr11,    'Auto Event' AS Expr12, 0 AS Expr13, '' AS Expr14, '' AS Expr15, 0 AS Expr16, @Ref AS Expr17, '' AS Expr18, 0 AS Expr19, '' AS Expr20, '' AS Expr21, '' AS Expr22, 0 AS Expr23, 0 as Scr FROM    galretiaPupils WHERE    (UserId = @Id)"); 
 



            Items.Add(sb.ToString());

            // Organisation events take OrgId from galretiaOrganisations as OwnerId, with OwnerType
            // 0 as for passengers. Every organisation whose UserId is @Id gets its own row, and
            // all of them share @Guid as CtId.
            PN = SQLWorkspaceName + ".InsertAutoEventOrganisation";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE galretiaSys_System.InsertAutoEventOrganisation  "); 
sb.Append(" @Id bigint,"); 
sb.Append(" @Tp varchar(50),"); 
sb.Append(" @Inits varchar(50),"); 
sb.Append(" @Bdy text,"); 
sb.Append(" @Ref varchar(50),"); 
sb.Append(" @Guid varchar(50)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
sb.Append(" INSERT INTO OrgEvents   (OwnerId, EventDate, DueDate, LastEdit, DateCreated, CtId, Notes, EventType, ctStaff, OwnerType, ctIcon, EventStyle, EventDesc, Reminder, Action, Target, EventStatus, Ref, OtherRef, ctStatus, ctReason, Objective, Subjective,    Amount, Score) SELECT    OrgId, GETDATE() AS Expr1, GETDATE() AS Expr2, GETDATE() AS Expr3, GETDATE() AS Expr4, @Guid AS Expr5, @Bdy AS Expr6, @Tp AS Expr7, @Inits AS Expr8, 0 AS Expr9, 0 AS Expr10, 0 AS Expr11,    'Auto Event' AS Expr12, 0 AS Expr13, '' AS Expr14, '' AS Expr15, 0 AS Expr16, @Ref AS Expr17, '' AS Expr18, 0 AS Expr19, '' AS Expr20, '' AS Expr21, '' AS Expr22, 0 AS Expr23, 0 as Scr FROM    galretiaOrganisations WHERE    (UserId = @Id)"); 
 



            Items.Add(sb.ToString());

            // Run events use RunId from the ctRuns rows whose UserId is @Id as OwnerId, and are
            // written into RunEvents with OwnerType 0.
            PN = SQLWorkspaceName + ".InsertAutoEventRun";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.InsertAutoEventRun  "); 
sb.Append(" @Id bigint,"); 
sb.Append(" @Tp varchar(50),"); 
sb.Append(" @Inits varchar(50),"); 
sb.Append(" @Bdy text,"); 
sb.Append(" @Ref varchar(50),"); 
sb.Append(" @Guid varchar(50)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
sb.Append(" INSERT INTO RunEvents   (OwnerId, EventDate, DueDate, LastEdit, DateCreated, CtId, Notes, EventType, ctStaff, OwnerType, ctIcon, EventStyle, EventDesc, Reminder, Action, Target, EventStatus, Ref, OtherRef, ctStatus, ctReason, Objective, Subjective,    Amount, Score) SELECT    RunId, GETDATE() AS Expr1, GETDATE() AS Expr2, GETDATE() AS Expr3, GETDATE() AS Expr4, @Guid AS Expr5, @Bdy AS Expr6, @Tp AS Expr7, @Inits AS Expr8, 0 AS Expr9, 0 AS Expr10, 0 AS Expr11,    'Auto Event' AS Expr12, 0 AS Expr13, '' AS Expr14, '' AS Expr15, 0 AS Expr16, @Ref AS Expr17, '' AS Expr18, 0 AS Expr19, '' AS Expr20, '' AS Expr21, '' AS Expr22, 0 AS Expr23, 0 as Scr FROM    ctRuns WHERE    (UserId = @Id)"); 
 



            Items.Add(sb.ToString());

            // School events use SchoolId from the galretiaSchools rows whose UserId is @Id as
            // OwnerId, written into SchoolEvents with OwnerType 0. All five auto-event procedures
            // take the same six parameters in the same order.
            PN = SQLWorkspaceName + ".InsertAutoEventSchool";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);

            sb = new StringBuilder();

            sb.Append(" CREATE PROCEDURE galretiaSys_System.InsertAutoEventSchool  "); 
sb.Append(" @Id bigint,"); 
sb.Append(" @Tp varchar(50),"); 
sb.Append(" @Inits varchar(50),"); 
sb.Append(" @Bdy text,"); 
sb.Append(" @Ref varchar(50),"); 
sb.Append(" @Guid varchar(50)"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
sb.Append(" INSERT INTO SchoolEvents   (OwnerId, EventDate, DueDate, LastEdit, DateCreated, CtId, Notes, EventType, ctStaff, OwnerType, ctIcon, EventStyle, EventDesc, Reminder, Action, Target, EventStatus, Ref, OtherRef, ctStatus, ctReason, Objective, Subjective,    Amount, Score) SELECT   SchoolId, GETDATE() AS Expr1, GETDATE() AS Expr2, GETDATE() AS Expr3, GETDATE() AS Expr4, @Guid AS Expr5, @Bdy AS Expr6, @Tp AS Expr7, @Inits AS Expr8, 0 AS Expr9, 0 AS Expr10, 0 AS Expr11,    'Auto Event' AS Expr12, 0 AS Expr13, '' AS Expr14, '' AS Expr15, 0 AS Expr16, @Ref AS Expr17, '' AS Expr18, 0 AS Expr19, '' AS Expr20, '' AS Expr21, '' AS Expr22, 0 AS Expr23, 0 as Scr FROM    galretiaSchools WHERE    (UserId = @Id)"); 
 



            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AppUserPrefs";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE [galretiaSys_System].[AppUserPrefs]  "); 
            sb.Append(" @ID bigint,"); 
            sb.Append(" @App VARCHAR(50)"); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // App LIKE @App makes the application name a pattern, so '%' returns the user's rows
            // for every application, as AllUserPrefs does but with the App column added. An exact
            // name returns only that application's rows, and rows whose App is NULL never match.
            sb.Append(" Select   CtId, ctUserId, galretiaType, UserOptions, App From galretiaUserPreferences Where (ctUserId = @ID) AND (App like @App) ORDER BY galretiaType ");



            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AppStaffMember";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE [galretiaSys_System].[AppStaffMember]  "); 
            sb.Append(" @Uref varchar(50)"); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // Returns a narrower staff record than OneStaffMember: it adds AppProfile, leaves out
            // ctPassword and the login and contact columns, and sorts by UserRef. UserRef is
            // matched with LIKE, so wildcards in @Uref widen the match.
            sb.Append(" SELECT    StaffId, UserName,  ctPreferences,  ServiceId, ctLevel, StaffGroup, ctHomePage, ctRules, DefOpId, ToolWorkspaces, PnPWorkspaces, AppProfile, UserRef FROM    galretiaStaff WHERE (UserRef LIKE @Uref) ORDER BY UserRef");



            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".AllSystemChargeRates";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE [galretiaSys_System].[AllSystemChargeRates]  "); 
            sb.Append("  AS "); 
            sb.Append("  SET NOCOUNT ON "); 
            // Lists only the rates with ctStatus below 50, sorted by RateName.
            sb.Append(" Select RateId, RateName, RateType, ctRules, ctStyle From ChargeRates Where (ctStatus < 50) ORDER BY RateName");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".UpsertGroupSetting";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE [galretiaSys_System].[UpsertGroupSetting]  "); 
sb.Append(" @Stf varchar(50),"); 
sb.Append(" @Dte DateTime,"); 
sb.Append(" @Val varchar(50),"); 
sb.Append(" @Gp varchar(50),"); 
sb.Append(" @Tp int"); 
sb.Append("  AS "); 
sb.Append("  SET NOCOUNT ON "); 
// The UPDATE and the INSERT run inside one SERIALIZABLE transaction. A concurrent call for the
// same SettingsType and StaffGroup therefore waits on the locks the UPDATE holds until commit,
// rather than both callers seeing zero rows and both inserting. An isolation level set inside a
// procedure reverts when it returns.
sb.Append(" SET TRANSACTION ISOLATION LEVEL SERIALIZABLE; BEGIN TRANSACTION; "); 
sb.Append(" UPDATE galretiaUserSettings SET SettingValue = @Val, LastEdit = @Dte, ctStaff = @Stf "); 
sb.Append(" WHERE (SettingsType = @Tp) AND (StaffGroup = @Gp)"); 
// @@ROWCOUNT is read straight after the UPDATE; any statement placed between them would reset it.
// A first call for SettingsType 4 and group 'Admin' updates 0 rows and inserts, and a second call
// updates 1 row and skips the INSERT. If several rows match, all of them are updated.
sb.Append("  IF @@ROWCOUNT = 0 BEGIN  "); 
sb.Append("  INSERT INTO galretiaUserSettings(SettingsType, SettingValue, StaffGroup, ctOwner, ctRules, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, StaffId) "); 
// A new row gets a fresh NEWID() text as CtId, @Dte for both LastEdit and DateCreated, StaffId 0
// and empty ctOwner, ctRules and ctReason.
sb.Append("  VALUES    (@Tp, @Val, @Gp, '', '', CONVERT(varchar(50),NEWID()), @Dte, @Dte, 0, @Stf, '',0, 0); "); 
sb.Append("  END COMMIT TRANSACTION;");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".UpsertUserPreference";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();
            sb.Append(" CREATE PROCEDURE [galretiaSys_System].[UpsertUserPreference]  "); 
sb.Append(" @Opt varchar(50),"); 
sb.Append(" @App varchar(50),"); 
sb.Append(" @ID bigint,"); 
sb.Append(" @Tp int"); 
sb.Append("  AS "); 
sb.Append("   SET NOCOUNT ON"); 
// Uses the same serializable update-or-insert pattern as UpsertGroupSetting, keyed on user, type
// and App.
sb.Append(" SET TRANSACTION ISOLATION LEVEL SERIALIZABLE; BEGIN TRANSACTION; "); 
sb.Append(" UPDATE galretiaUserPreferences SET UserOptions = @Opt"); 
// App is matched with = here, so @App must be the exact stored name for an existing row to be
// updated; any other value inserts a new row.
sb.Append(" WHERE (ctUserId = @ID) AND (galretiaType = @Tp) AND (App = @App)"); 
sb.Append("  IF @@ROWCOUNT = 0 BEGIN  "); 
sb.Append("  INSERT INTO galretiaUserPreferences (CtId, ctUserId, galretiaType, UserOptions, App) "); 
sb.Append("  VALUES    (CONVERT(varchar(50),NEWID()), @ID, @Tp, @Opt,@App); "); 
sb.Append("  END COMMIT TRANSACTION;");

            Items.Add(sb.ToString());

            PN = SQLWorkspaceName + ".UpsertAppSystemInfo";
            q = "IF object_id('" + PN + "','p') is not null " + Environment.NewLine + " DROP PROC " + PN;
            Items.Add(q);
            sb = new StringBuilder();

            // Keeps galretiaSystemInfo rows keyed by AppName: the UPDATE rewrites the version
            // numbers and GeneralOptions of rows with that name, and the INSERT runs only when
            // none exists.
            sb.Append("  CREATE PROCEDURE [galretiaSys_System].[UpsertAppSystemInfo]");
            sb.Append("   @AppName varchar(150),");
            sb.Append("   @DbVer int,");
            sb.Append("   @ViewVer int,");
            sb.Append("   @General text");

            sb.Append("  AS");

            sb.Append("   SET NOCOUNT ON");


            sb.Append("  SET TRANSACTION ISOLATION LEVEL SERIALIZABLE; BEGIN TRANSACTION; ");
            sb.Append("  UPDATE galretiaSystemInfo SET AppName = @AppName, DbVersion = @DbVer, ViewVersion = @ViewVer, GeneralOptions = @General");
            sb.Append("  WHERE (AppName = @AppName)");
            // @@ROWCOUNT counts the rows the UPDATE matched, even when the new values equal the
            // old ones, so a repeat call with unchanged values still skips the INSERT.
            sb.Append("   IF @@ROWCOUNT = 0 BEGIN  ");
            sb.Append("   INSERT INTO galretiaSystemInfo(AppName, DbVersion, ViewVersion, GeneralOptions) ");
            sb.Append("   VALUES    (@AppName, @DbVer, @ViewVer, @General); ");
            sb.Append("   END COMMIT TRANSACTION;");

            Items.Add(sb.ToString());


            return Items;
        }

        #endregion

        #region Function Management

        /// <summary>
        /// Returns four strings: the guard and CREATE for GetFrequencyString, then the guard and
        /// CREATE for GetUserTypeText. These must run before the view list, since
        /// RegularManagerBase calls both functions.
        /// </summary>
        public List<string> GetFunctionsSQLList()
        {
            List<string> Items = new List<string>();


            string FN = "";
            FN = SQLWorkspaceName + ".GetFrequencyString";
            // Type 'FN' in object_id matches scalar functions, which is what both CREATE FUNCTION
            // texts here produce.
            String q = "IF object_id('" + FN + "','FN') is not null " + Environment.NewLine + " DROP FUNCTION " + FN;
            StringBuilder sb;

            Items.Add(q);

            sb = new StringBuilder();


            sb.Append("CREATE FUNCTION galretiaSys_System.GetFrequencyString");
            // @Freq is read as seven '1' or '0' flags from Monday to Sunday, and whole strings
            // listed in the CASE get a name, such as 'Mon to Fri' for '1111100'. Any other string
            // gets one code per set flag, each but Monday's led by a comma, and then a leading
            // comma is removed: '1010100' gives 'M,W,F', and '0101000' gives ',Tu,Th' and then
            // 'Tu,Th'. NULL, and positions beyond the end of a short string, count as unset, so
            // '0000000' and NULL both give an empty string.
            sb.Append(" ( \t@Freq varchar(50) ) RETURNS varchar(50) AS BEGIN \tDECLARE @Ans varchar(50) \tDECLARE @D varchar(50) SET @Ans = CASE @Freq     WHEN '1111111' THEN       'EveryDay'     WHEN '1111100'  THEN       'Mon to Fri'  \t\t\t\t    WHEN '1111000' THEN     'Mon To Thur'  WHEN '1110000' THEN     'Mon To Wed'  WHEN '0000011' THEN     'Weekends'  WHEN '1000000' THEN     'Mondays'  WHEN '0100000' THEN     'Tuesdays'  WHEN '0010000' THEN     'Wednesdays'    WHEN '0001000' THEN     'Thursdays'    WHEN '0000100' THEN     'Fridays'    WHEN '0000010' THEN     'Saturdays'    WHEN '0000001' THEN     'Sundays'       ELSE   \t\t\tCASE WHEN SUBSTRING(@Freq,1,1)= '1' THEN   'M' ELSE '' END  + \t\t\tCASE WHEN SUBSTRING(@Freq,2,1)= '1' THEN ',Tu' ELSE ''  END + \t\t\tCASE WHEN SUBSTRING(@Freq,3,1)= '1' THEN  ',W' ELSE ''  END + \t\t\t\tCASE WHEN SUBSTRING(@Freq,4,1)= '1' THEN  ',Th' ELSE ''  END + \t\t\t\t\tCASE WHEN SUBSTRING(@Freq,5,1)= '1' THEN  ',F' ELSE ''  END + \t\t\t\t\t\tCASE WHEN SUBSTRING(@Freq,6,1)= '1' THEN  ',Sa' ELSE ''  END + \t\t\t\t\t\t\tCASE WHEN SUBSTRING(@Freq,7,1)= '1' THEN  ',Su' ELSE ''  END    END \tRETURN CASE WHEN SUBSTRING(@Ans,1,1) = ',' THEN SUBSTRING(@Ans,2,LEN(@Ans)-1) ELSE @Ans END END");
            
            Items.Add(sb.ToString());

            FN = SQLWorkspaceName + ".GetUserTypeText";
            q = "IF object_id('" + FN + "','FN') is not null " + Environment.NewLine + " DROP FUNCTION " + FN;
            
            Items.Add(q);

            sb = new StringBuilder();


            sb.Append("CREATE FUNCTION galretiaSys_System.GetUserTypeText");
            // Maps the numeric user type to a label: 0 Passenger, 1 Organisation, 2 Pupil, 3
            // School, 4 Driver, 5 PA and 10 Run. Any other value, such as 7, and NULL match no
            // branch, so @Ans stays NULL and becomes 'Unknown'.
            sb.Append("( \t  @UserType int ) RETURNS VARCHAR(15) AS BEGIN \tDECLARE @Ans AS VARCHAR(15)  SELECT @Ans =\tCASE  WHEN @UserType = 0 THEN 'Passenger' WHEN @UserType = 1 THEN 'Organisation' WHEN @UserType = 2 THEN 'Pupil' WHEN @UserType = 3 THEN 'School' WHEN @UserType = 4 THEN 'Driver' WHEN @UserType = 5 THEN 'PA' WHEN @UserType = 10 THEN 'Run' END      IF (@Ans IS NULL)        SET @Ans = 'Unknown';       RETURN @Ans; END");

            Items.Add(sb.ToString());


            return Items;
        }

        #endregion

        #region View Management

        /// <summary>
        /// Returns six strings: the guard then the CREATE for AllDiaryVehicles, RegularManagerBase
        /// and LastActiveProviders, in that order. 'V' in object_id limits each guard to views.
        /// </summary>
        public List<string> GetViewSQLList()
        {
            List<string> Items = new List<string>();

            string VN = "";
            VN = SQLWorkspaceName + ".AllDiaryVehicles";
            String q = "IF object_id('" + VN + "','V') is not null " + Environment.NewLine + " DROP VIEW " + VN;
            StringBuilder sb;

            Items.Add(q);

            sb = new StringBuilder();
            sb.Append("CREATE VIEW galretiaSys_System.AllDiaryVehicles AS ");


           
// The RIGHT OUTER JOIN to galretiaVehicles keeps every vehicle that passes the WHERE, even one
// with no matching galretiaDrivers row; the driver, place and person columns are then NULL.
// Because + on strings yields NULL when either side is NULL under the default setting, DriverName
// is NULL when either name part is missing, and DriverPhone is NULL unless both Telephone and
// Mobile are set. The view has no ORDER BY, so the procedures that read it sort for themselves.
sb.Append("    SELECT    TOP (100) PERCENT galretiaPeople.Forename + ' ' + galretiaPeople.Surname AS DriverName, 'Tel:' + galretiaPeople.Telephone + ' Mob:' + galretiaPeople.Mobile AS DriverPhone, galretiaVehicles.DriverID, galretiaVehicles.RegNo,    galretiaVehicles.DiaryDescription, galretiaVehicles.VehSeating, galretiaVehicles.VehType, galretiaVehicles.DiaryCategory, galretiaDrivers.UserId AS DriverUserId, galretiaDrivers.Team, galretiaDrivers.DriverType, galretiaPlaces.ctZone, galretiaPlaces.Lat, galretiaPlaces.Long, galretiaPlaces.North, galretiaPlaces.East,    galretiaPlaces.PostalAddress, galretiaVehicles.VehNo, galretiaPeople.Surname, galretiaVehicles.MOT,galretiaVehicles.RoadTax,galretiaVehicles.Insurance, galretiaVehicles.ActiveFrom, galretiaVehicles.ActiveUntil, galretiaVehicles.DrivingLicenceCat, galretiaVehicles.DriverCategory, galretiaVehicles.DriverTraining, galretiaVehicles.OpId    FROM    galretiaDrivers LEFT OUTER JOIN   galretiaPlaces ON galretiaDrivers.PlaceId = galretiaPlaces.PlaceId RIGHT OUTER JOIN   galretiaVehicles ON galretiaDrivers.PersonId = galretiaVehicles.DriverID LEFT OUTER JOIN   galretiaPeople ON galretiaDrivers.PersonId = galretiaPeople.PersonId    WHERE (galretiaVehicles.ctStatus < 50)   AND (galretiaVehicles.ShowInDiary = 1)"); 

        Items.Add(sb.ToString());

  
                VN = SQLWorkspaceName + ".RegularManagerBase";
                q = "IF object_id('" + VN + "','V') is not null " + Environment.NewLine + " DROP VIEW " + VN;

                Items.Add(q);

                sb = new StringBuilder();
                sb.Append("CREATE VIEW galretiaSys_System.RegularManagerBase AS ");



                // Only trips whose request has Regular 1 are kept, and that WHERE also drops trips
                // with no matching request despite the LEFT OUTER JOIN. FrequencyStyle follows
                // FrequencyUnit: 0 gives 'Daily Based', 1 with FrequencyNo 2 gives '2 Of the
                // Month', 2 with FrequencyNo 3 gives 'Every 3 Days', 3 gives 'List Based - ' plus
                // FreqType, and any other unit gives NULL. StartTime and FinishTime keep only the
                // time of day. ServiceId and ScheduleType are exposed for the filters in
                // RegularManagerAllRequests.
                sb.Append("SELECT    Requests.UserName, galretiaSys_System.GetUserTypeText(Requests.UserType) AS UserType, ctServices.ctService, Requests.RegularStartDate, Requests.RegularFinishDate,   CASE  WHEN Trips.FrequencyUnit = 0 THEN 'Daily Based' WHEN Trips.FrequencyUnit = 1 THEN CONVERT(varchar(10),Trips.FrequencyNo) + ' Of the Month' WHEN Trips.FrequencyUnit = 2 THEN 'Every ' + convert(varchar(10),Trips.FrequencyNo) + ' Days' WHEN Trips.FrequencyUnit = 3 THEN 'List Based - ' + Trips.FreqType  END AS FrequencyStyle, galretiaSys_System.GetFrequencyString(Trips.FrequencyDays) as SelectedDays, CONVERT(time,Trips.PuTime) AS StartTime, PuName, PuAddress, CONVERT(time,Trips.DoTime) AS FinishTime, DoName, DoAddress,  Trips.RequestId, Trips.JourneyId, Trips.ctStatus, Trips.DriverId, Trips.PAId, Trips.VehNo, Trips.Parent, Requests.UserId,  Requests.ServiceId, Requests.ScheduleType, Trips.FrequencyDays, Trips.FrequencyUnit, Trips.FrequencyNo, Trips.FreqType, Trips.Seats, Trips.Wheelchairs, Trips.ChargeId FROM    Trips LEFT OUTER JOIN   Requests LEFT OUTER JOIN   ctServices ON Requests.ServiceId = ctServices.ServiceId ON Trips.RequestId = Requests.RequestId WHERE (Requests.Regular = 1)");

                Items.Add(sb.ToString());

                VN = SQLWorkspaceName + ".LastActiveProviders";
           q = "IF object_id('" + VN + "','V') is not null " + Environment.NewLine + " DROP VIEW " + VN;
           sb = new StringBuilder();
			Items.Add(q);
            sb.Append("CREATE VIEW galretiaSys_System.LastActiveProviders AS ");
            // Gives one row per JourneyId holding the latest Start among its providers with
            // ctStatus below 50. Journeys with no such provider have no row, so
            // RegularManagerAllRequests, which LEFT OUTER JOINs this view, returns NULL
            // LastActiveDate for them.
            sb.Append("SELECT JourneyId, MAX(Start) AS LastActiveDate  FROM galretiaProviders WHERE(ctStatus < 50) GROUP BY JourneyId");
            Items.Add(sb.ToString());

			return Items;
			
			}

        #endregion

        #region Set Up Tables


        public List<MissingFieldItem> GetFieldChecks()
        {

            return null;
        }

        #endregion

    }
}
