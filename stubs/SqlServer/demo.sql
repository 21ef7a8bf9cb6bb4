-- Demo data for one project of the SQL Server stand-in: companies, customers with places and
-- people, journeys to invoice (one in October booked without an account), VAT codes, services,
-- zones, charge rates, staff and settings.
INSERT INTO Companies (CompanyName, InvCounter, CredCounter, BatchCounter, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, CompanyPath, DescMode) VALUES
('Valley Community Transport', 1000, 500, 10, '', 0, NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, '', 0),
('Valley Dial-a-Ride', 2000, 800, 5, '', 0, NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, '', 0)
INSERT INTO ctxPeople (Title, Forename, Surname, Telephone, Mobile, Email, Fax) VALUES
('Mrs', 'Ann', 'Baker', '01632 960001', '07700 900001', 'ann.baker@example.org', ''),
('Mr', 'Tom', 'Clark', '01632 960002', '07700 900002', 'tom.clark@example.org', ''),
('Ms', 'Jo', 'Evans', '01632 960003', '07700 900003', 'accounts@riverside.example.org', ''),
('Mr', 'Sam', 'Hughes', '01632 960004', '07700 900004', 'sam.hughes@example.org', '')
INSERT INTO ctxPlaces (pName, sName, Street, Town, County, Postcode, PostalAddress, ctZone, Lat, Long, North, East) VALUES
('12', '', 'High Street', 'Valleyford', 'Westshire', 'VF1 1AA', '12 High Street
Valleyford
VF1 1AA', 'Central', 51.5, -2.5, 0, 0),
('3', 'Mill Cottage', 'Mill Lane', 'Valleyford', 'Westshire', 'VF2 3BB', 'Mill Cottage
3 Mill Lane
Valleyford
VF2 3BB', 'North', 51.52, -2.49, 0, 0),
('Riverside Day Centre', '', 'River Road', 'Valleyford', 'Westshire', 'VF3 4CC', 'Riverside Day Centre
River Road
Valleyford
VF3 4CC', 'Central', 51.49, -2.51, 0, 0),
('7', '', 'Station Road', 'Valleyford', 'Westshire', 'VF1 2DD', '7 Station Road
Valleyford
VF1 2DD', 'Central', 51.5, -2.52, 0, 0)
INSERT INTO ctxCustomers (AccRef, AccName, CompanyId, PlaceId, PersonId, Objective, Subjective, LinkedRef, ctStatus, ctStaff, LastEdit) VALUES
('BAKER01', 'Ann Baker', 1, 1, 1, '4000', 'TRANS', '', 0, 'DEMO', GETDATE()),
('CLARK01', 'Tom Clark', 1, 2, 2, '4000', 'TRANS', '', 0, 'DEMO', GETDATE()),
('RIVER01', 'Riverside Day Centre', 2, 3, 3, '4010', 'DAR', '', 0, 'DEMO', GETDATE())
INSERT INTO ctServices (ctService, ctIndex, ctStatus, ctRules, BSOG, Charging, MembershipMonths, MembershipPrice, PassengerService, BackColorName, ForeColorName) VALUES
('Community Car', 1, 0, '', 0, 1, 12, 10, 1, 'White', 'Black'), ('Dial-a-Ride', 2, 0, '', 1, 1, 12, 15, 1, 'LightBlue', 'Black')
INSERT INTO ctZones (ctZone, ctIndex, ctStatus) VALUES ('Central', 1, 0), ('North', 2, 0), ('South', 3, 0)
INSERT INTO ChargeRates (RateName, RateType, ctRules, ctStyle, ctStatus) VALUES ('Standard Mileage', 0, '0.45', '', 0), ('Fixed Fare', 1, '5.00', '', 0)
INSERT INTO ctCodes (ctCode, ctStyle, ctRules, ctMatch, ctIcon, ctParent, ctType, ctOwner, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctIndex, ctReason, Score, BackColor, ForeColor) VALUES
('20', '', '', '', 0, 26, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 1, '', 0, 0, 0),
('5', '', '', '', 0, 26, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 2, '', 0, 0, 0),
('0', '', '', '', 0, 26, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 3, '', 0, 0, 0),
('4000', '', '', '', 0, 24, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 1, '', 0, 0, 0),
('4010', '', '', '', 0, 24, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 2, '', 0, 0, 0),
('TRANS', '', '', '', 0, 25, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 1, '', 0, 0, 0),
('DAR', '', '', '', 0, 25, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 2, '', 0, 0, 0),
('Minibus', '', '', '', 0, 90, 0, '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', 1, '', 0, 0, 0)
INSERT INTO ctxOperators (OperatorName) VALUES ('Valley Community Transport')
INSERT INTO ctxDrivers (PersonId, PlaceId, UserId, Team, DriverType) VALUES (4, 4, 0, 'Day', 'Volunteer')
INSERT INTO ctxVehicles (RegNo, DiaryDescription, VehSeating, VehType, DiaryCategory, DriverID, ShowInDiary, ctStatus, OpId, MOT, RoadTax, Insurance, ActiveFrom, ActiveUntil, DrivingLicenceCat, DriverCategory, DriverTraining) VALUES
('VA12 BUS', 'Minibus 1', 12, 'Minibus', 'Minibus', 4, 1, 0, 0, '2027-03-01', '2027-01-01', '2027-02-01', '2020-01-01', '2030-12-31', 'D1', 'Minibus', 'MiDAS')
INSERT INTO ctxStaff (UserName, ctPassword, PersonId, ServiceId, ctLevel, StaffGroup, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, ActiveUser, DefOpId, Email, galretiaLiveEnabled, LiveRef, UserRef) VALUES
('demo', '', 0, 0, 10, 'ctxUsers', '', 0, NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 1, 1, 'demo@example.org', 0, '', 'demo-user')
INSERT INTO ctxUserSettings (SettingsType, StaffGroup, SettingValue, ctRules, ctOwner, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, StaffId) VALUES
(1, 'ctxUsers', '12', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(23, 'ctxUsers', '127.0.0.1', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(24, 'ctxUsers', '2525', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(25, 'ctxUsers', 'office@demo-transport.test', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(147, 'ctxUsers', 'office', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(148, 'ctxUsers', 'LhKjoPKLaIEZDFnJN/ME33GChya08UwRFXeQcAgYF9A=', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(200, 'ctxUsers', 'demotransport.example', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(201, 'ctxUsers', 'aDKPEkf4OFTQ57FyGnOlpbBRi9gmwIIPjPyRP00wSD4gIQs7r5pPc8N9ITWsvJquZrw9MfZLlALUYNyke0lv6Q==', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0),
(203, 'ctxUsers', 'YES', '', '', NEWID(), GETDATE(), GETDATE(), 0, 'DEMO', '', 0, 0)
INSERT INTO Requests (UserName, UserId, UserType, ServiceId, AccRef, Regular, RegularStartDate, RegularFinishDate, ScheduleType, ctStatus) VALUES
('Ann Baker', 1, 0, 1, 'BAKER01', 0, NULL, NULL, 0, 0),
('Tom Clark', 2, 0, 1, 'CLARK01', 1, '2026-01-01', '2026-12-31', 0, 0),
('Riverside Day Centre', 3, 1, 2, 'RIVER01', 1, '2026-01-01', '2026-12-31', 0, 0)
INSERT INTO Trips (RequestId, Parent, PuName, PuAddress, PuTime, DoName, DoAddress, DoTime, ExternalPrice, AccRef, Objective, Subjective, DriverId, PAId, VehNo, Seats, Wheelchairs, FrequencyDays, FrequencyUnit, FrequencyNo, FreqType, ChargeId, InvoiceKey, ctStatus) VALUES
(1, 0, 'Home', '12 High Street', '2026-11-03 09:00', 'Valleyford Surgery', 'Church Lane', '2026-11-03 09:30', 12.50, 'BAKER01', '', '', 4, 0, 1, 1, 0, '0000000', 0, 0, '', 1, 0, 0),
(1, 0, 'Valleyford Surgery', 'Church Lane', '2026-11-03 11:00', 'Home', '12 High Street', '2026-11-03 11:30', 12.50, 'BAKER01', '', '', 4, 0, 1, 1, 0, '0000000', 0, 0, '', 1, 0, 0),
(2, 0, 'Mill Cottage', '3 Mill Lane', '2026-11-10 10:00', 'Town Market', 'Market Square', '2026-11-10 10:20', 8.00, 'CLARK01', '', '', 4, 0, 1, 1, 0, '0010100', 0, 0, '', 1, 0, 0),
(3, 0, 'Riverside Day Centre', 'River Road', '2026-11-12 14:00', 'Leisure Centre', 'Park Road', '2026-11-12 14:30', 45.00, 'RIVER01', '', '', 4, 0, 1, 8, 2, '1111100', 0, 0, '', 2, 0, 0),
(3, 0, 'Leisure Centre', 'Park Road', '2026-11-12 16:00', 'Riverside Day Centre', 'River Road', '2026-11-12 16:30', 45.00, 'RIVER01', '', '', 4, 0, 1, 8, 2, '1111100', 0, 0, '', 2, 0, 0),
(1, 0, 'Home', '12 High Street', '2026-10-20 09:00', 'Valleyford Library', 'Market Square', '2026-10-20 09:20', 6.00, '', '', '', 4, 0, 1, 1, 0, '0000000', 0, 0, '', 1, 0, 0)
INSERT INTO ctxProviders (JourneyId, DriverId, Start, Finish, ctStatus) VALUES (3, 4, '2026-11-10 10:00', '2026-11-10 10:20', 0)
