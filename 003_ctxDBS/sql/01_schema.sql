-- The project database's schema: the tables the program's jobs read and write, with only the
-- columns the code uses. Tables the program creates itself (ctxSystemInfo, QuickBooksConfig) and
-- the columns its pre-update and workspace field checks add are not created here; neither are the
-- workspace procedures, functions and views (galretiaSys_System, galretiaSys_Accounts).
-- galretiaX names used by the workspace SQL are synonyms of the ctxX tables.
CREATE SCHEMA galretiaSys_System
GO
CREATE SCHEMA galretiaSys_Accounts
GO
CREATE TABLE Companies (CompanyId int IDENTITY(1,1) PRIMARY KEY, CompanyName varchar(150), InvCounter int, CredCounter int, BatchCounter int,
  ctRules varchar(50), ctIcon int, CtId varchar(50), LastEdit datetime, DateCreated datetime, ctStatus int, ctStaff varchar(50),
  ctReason varchar(50), Score int, CompanyPath varchar(500), DescMode int)
CREATE TABLE Invoices (InvoiceKey bigint IDENTITY(1,1) PRIMARY KEY, AccRef varchar(50), CompanyId bigint, InvoiceDate datetime,
  InvoiceNumber bigint, InvoiceRef varchar(50), InvoiceNet money, InvoiceVAT money, InvoiceGross money, InvoiceGrossPaid money,
  InvoiceType int, Batch bigint, BatchDate datetime, ConfirmedDate datetime, IssuedDate datetime, PaidInFullDate datetime,
  InvoiceStatus int, InvoiceText1 varchar(150), InvoiceText2 varchar(150), InvoiceText3 varchar(150), InvoiceTitle varchar(50),
  Objective varchar(50), Subjective varchar(50), ctRules varchar(50), ctIcon int, CtId varchar(50), LastEdit datetime,
  DateCreated datetime, ctStatus int, ctStaff varchar(50), ctReason varchar(50), Score int)
CREATE TABLE InvoiceLines (LineId bigint IDENTITY(1,1) PRIMARY KEY, InvoiceKey bigint, LineType int, Details varchar(5000),
  AccRef varchar(50), InvoiceNumber bigint, Net money, VAT money, Gross money, Quantity money, Nominal varchar(50),
  Department varchar(50), Objective varchar(50), Subjective varchar(50), VATRate float, VATDesc varchar(50),
  ExternalLink1 bigint, ExternalLink2 bigint, ExternalLink3 bigint, Ref varchar(50), CompanyId bigint, ctRules varchar(50),
  ctIcon int, CtId varchar(50), LastEdit datetime, DateCreated datetime, ctStatus int, ctStaff varchar(50), ctReason varchar(50),
  Score int, LineIndex bigint, LineDate datetime, ctLineType varchar(50))
CREATE TABLE ctxPeople (PersonId bigint IDENTITY(1,1) PRIMARY KEY, Title varchar(50), Forename varchar(50), Surname varchar(50),
  Telephone varchar(50), Mobile varchar(50), Email varchar(150), Fax varchar(50))
CREATE TABLE ctxPlaces (PlaceId bigint IDENTITY(1,1) PRIMARY KEY, pName varchar(150), sName varchar(150), Street varchar(150),
  Town varchar(50), County varchar(50), Postcode varchar(15), PostalAddress text, ctZone varchar(50), Lat float, Long float,
  North float, East float)
CREATE TABLE ctxCustomers (CustomerId bigint IDENTITY(1,1) PRIMARY KEY, AccRef varchar(50), AccName varchar(150), CompanyId bigint,
  PlaceId bigint, PersonId bigint, Objective varchar(50), Subjective varchar(50), LinkedRef varchar(50), ctStatus int,
  ctStaff varchar(50), LastEdit datetime)
CREATE TABLE ctxOperators (OperatorID bigint IDENTITY(1,1) PRIMARY KEY, OperatorName varchar(150))
CREATE TABLE ctxDrivers (PersonId bigint PRIMARY KEY, PlaceId bigint, UserId bigint, Team varchar(50), DriverType varchar(50))
CREATE TABLE ctxVehicles (VehNo bigint IDENTITY(1,1) PRIMARY KEY, RegNo varchar(15), DiaryDescription varchar(50), VehSeating int,
  VehType varchar(50), DiaryCategory varchar(50), DriverID bigint, ShowInDiary bit, ctStatus int, OpId bigint, MOT datetime,
  RoadTax datetime, Insurance datetime, ActiveFrom datetime, ActiveUntil datetime, DrivingLicenceCat varchar(50),
  DriverCategory varchar(50), DriverTraining varchar(50))
CREATE TABLE ctxProviders (ProvId bigint IDENTITY(1,1) PRIMARY KEY, JourneyId bigint, DriverId bigint, Start datetime, Finish datetime, ctStatus int)
CREATE TABLE ctxStaff (StaffId bigint IDENTITY(1,1) PRIMARY KEY, UserName varchar(50), ctPassword varchar(50), ctPreferences text,
  PersonId bigint, ServiceId bigint, ctLevel int, ParentGroup varchar(50), StaffGroup varchar(50), ctHomePage varchar(150),
  TemplatesPath varchar(500), PlaceId bigint, ctRules varchar(50), ctIcon int, CtId varchar(50), LastEdit datetime,
  DateCreated datetime, ctStatus int, ctStaff varchar(50), ctReason varchar(50), Score int, LastLogIn datetime,
  LastLogOut datetime, ActiveUser bit, PassExpiry datetime, DefOpId bigint, Email varchar(150), galretiaLiveEnabled bit,
  LiveRef varchar(150), ToolWorkspaces text, PnPWorkspaces text, UserRef varchar(150))
CREATE TABLE ctxUserSettings (SettingsId bigint IDENTITY(1,1) PRIMARY KEY, SettingsType int, StaffGroup varchar(50),
  SettingValue varchar(5000), ctRules varchar(50), ctOwner varchar(50), CtId varchar(50), LastEdit datetime, DateCreated datetime,
  ctStatus int, ctStaff varchar(50), ctReason varchar(50), Score int, StaffId bigint)
CREATE TABLE ctxUserPreferences (CtId varchar(50), ctUserId bigint, galretiaType int, UserOptions text)
CREATE TABLE ctCodes (CodeId bigint IDENTITY(1,1) PRIMARY KEY, ctCode varchar(150), ctStyle varchar(50), ctRules varchar(50),
  ctMatch varchar(50), ctIcon int, ctParent int, ctType int, ctOwner varchar(50), CtId varchar(50), LastEdit datetime,
  DateCreated datetime, ctStatus int, ctStaff varchar(50), ctIndex int, ctReason varchar(50), Score int, BackColor int, ForeColor int)
CREATE TABLE ctZones (ZoneId bigint IDENTITY(1,1) PRIMARY KEY, ctZone varchar(50), ctIndex int, ctStatus int)
CREATE TABLE ctServices (ServiceId bigint IDENTITY(1,1) PRIMARY KEY, ctService varchar(50), ctIndex int, ctStatus int, ctRules varchar(50),
  BSOG int, Charging bit, MembershipMonths int, MembershipPrice money, PassengerService bit, BackColorName varchar(150), ForeColorName varchar(150))
CREATE TABLE ChargeRates (RateId bigint IDENTITY(1,1) PRIMARY KEY, RateName varchar(50), RateType int, ctRules varchar(500),
  ctStyle varchar(50), ctStatus int)
CREATE TABLE ctRuns (RunId bigint IDENTITY(1,1) PRIMARY KEY, RunName varchar(50), UserId bigint)
CREATE TABLE Requests (RequestId bigint IDENTITY(1,1) PRIMARY KEY, UserName varchar(150), UserId bigint, UserType int,
  ServiceId bigint, AccRef varchar(50), Regular bit, RegularStartDate datetime, RegularFinishDate datetime, ScheduleType int, ctStatus int)
CREATE TABLE Trips (JourneyId bigint IDENTITY(1,1) PRIMARY KEY, RequestId bigint, Parent bigint, PuName varchar(150),
  PuAddress varchar(500), PuTime datetime, DoName varchar(150), DoAddress varchar(500), DoTime datetime, ExternalPrice money,
  AccRef varchar(50), Objective varchar(50), Subjective varchar(50), DriverId bigint, PAId bigint, VehNo bigint, Seats int,
  Wheelchairs int, FrequencyDays varchar(50), FrequencyUnit int, FrequencyNo int, FreqType varchar(50), ChargeId bigint,
  InvoiceKey bigint, ctStatus int)
CREATE TABLE StaffDiary (PersonId bigint, ItemType int, StartDate datetime, FinishDate datetime, Available bit, ctStatus int)
CREATE TABLE ctxReports (ReportId bigint IDENTITY(1,1) PRIMARY KEY, ReportName varchar(150), ReportFileName varchar(500),
  RecordReportName varchar(50), WorkspaceName varchar(50), ReportType int, MenuName varchar(150), ParentReportName varchar(150),
  IsSubReport bit, WorkingTableName varchar(50), ProcName varchar(150), SuccessProcName varchar(150), ReportParams varchar(500),
  SuccessParams varchar(500), CtId varchar(50), ctStatus int, DateCreated datetime, LastEdit datetime, ctStaff varchar(50),
  ReportNotes text)
GO
CREATE SYNONYM galretiaPeople FOR dbo.ctxPeople
CREATE SYNONYM galretiaPlaces FOR dbo.ctxPlaces
CREATE SYNONYM galretiaCustomers FOR dbo.ctxCustomers
CREATE SYNONYM galretiaOperators FOR dbo.ctxOperators
CREATE SYNONYM galretiaDrivers FOR dbo.ctxDrivers
CREATE SYNONYM galretiaVehicles FOR dbo.ctxVehicles
CREATE SYNONYM galretiaProviders FOR dbo.ctxProviders
CREATE SYNONYM galretiaStaff FOR dbo.ctxStaff
CREATE SYNONYM galretiaUserSettings FOR dbo.ctxUserSettings
CREATE SYNONYM galretiaUserPreferences FOR dbo.ctxUserPreferences
CREATE SYNONYM galretiaSystemInfo FOR dbo.ctxSystemInfo
GO
