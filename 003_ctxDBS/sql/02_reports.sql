-- Report definitions (rows of ctxReports) and their procedures. ReportType holds the int value of
-- ctxReportingOptions.ctxReportTypes: QuickReport 30, XtraReport 32, BuildInvoicesReport 35, Letters 39.
-- Parameters named in ReportParams (SD, FD, ID ...) reach the procedures as @SD, @FD, @ID.
CREATE PROCEDURE dbo.BuildInvoicesFromTrips @SD date, @FD date AS
SET NOCOUNT ON
-- QuickBooks Online (accounts application setting 83 = 5) takes classes and tax codes by name; Sage
-- takes department and tax code numbers (department 0, tax code T1 at 20%).
DECLARE @QB int = CASE WHEN EXISTS (SELECT 1 FROM ctxUserSettings WHERE SettingsType = 83 AND SettingValue = '5') THEN 1 ELSE 0 END
SELECT 'Journey on ' + CONVERT(varchar(10), Trips.PuTime, 103) + ' from ' + Trips.PuName + ' to ' + Trips.DoName AS Details,
  Trips.AccRef, CAST(Trips.ExternalPrice AS money) AS Net, CAST(ROUND(Trips.ExternalPrice * 0.2, 2) AS money) AS VAT,
  CAST(Trips.ExternalPrice + ROUND(Trips.ExternalPrice * 0.2, 2) AS money) AS Gross, CAST(1 AS money) AS Quantity,
  ISNULL(ctxCustomers.Objective, '') AS Nominal,
  CASE WHEN @QB = 1 THEN ISNULL(ctxCustomers.Subjective, '') ELSE '0' END AS Department,
  ISNULL(Trips.Objective, '') AS Objective, ISNULL(Trips.Subjective, '') AS Subjective, CAST(20 AS float) AS VATRate,
  CASE WHEN @QB = 1 THEN 'Standard' ELSE '1' END AS VATDesc, Trips.JourneyId AS ExternalLink1, Trips.RequestId AS ExternalLink2, CAST(0 AS bigint) AS ExternalLink3,
  ISNULL(ctxCustomers.CompanyId, 0) AS CompanyId, Trips.PuTime AS LineDate, ctxCustomers.AccName AS CustName,
  Requests.UserId, Requests.UserName
FROM Trips INNER JOIN Requests ON Trips.RequestId = Requests.RequestId
  LEFT OUTER JOIN ctxCustomers ON Trips.AccRef = ctxCustomers.AccRef
WHERE (Trips.PuTime >= @SD) AND (Trips.PuTime < DATEADD(day, 1, @FD)) AND (ISNULL(Trips.InvoiceKey, 0) = 0)
  AND (Trips.ctStatus < 50) AND (Trips.ExternalPrice > 0)
ORDER BY Trips.AccRef, Trips.PuTime
GO
-- No SET NOCOUNT here: the program reads the row count of a success procedure (-1 means failure).
CREATE PROCEDURE dbo.BuildInvoicesSuccess @SD date, @FD date AS
UPDATE Trips SET InvoiceKey = InvoiceLines.InvoiceKey
FROM Trips INNER JOIN InvoiceLines ON InvoiceLines.ExternalLink1 = Trips.JourneyId
WHERE (Trips.PuTime >= @SD) AND (Trips.PuTime < DATEADD(day, 1, @FD)) AND (ISNULL(Trips.InvoiceKey, 0) = 0) AND (InvoiceLines.ctStatus < 50)
GO
CREATE PROCEDURE dbo.InvoiceLetter @ID bigint AS
SET NOCOUNT ON
SELECT Invoices.InvoiceKey, Invoices.InvoiceNumber, Invoices.InvoiceDate, Invoices.AccRef, ctxCustomers.AccName,
  ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ctxPeople.Email, ctxPlaces.PostalAddress, ctxPlaces.Postcode,
  Invoices.InvoiceNet, Invoices.InvoiceVAT, Invoices.InvoiceGross, Invoices.InvoiceType, Companies.CompanyName
FROM Invoices LEFT OUTER JOIN ctxCustomers ON Invoices.AccRef = ctxCustomers.AccRef
  LEFT OUTER JOIN ctxPeople ON ctxCustomers.PersonId = ctxPeople.PersonId
  LEFT OUTER JOIN ctxPlaces ON ctxCustomers.PlaceId = ctxPlaces.PlaceId
  LEFT OUTER JOIN Companies ON Invoices.CompanyId = Companies.CompanyId
WHERE Invoices.InvoiceKey = @ID
GO
CREATE PROCEDURE dbo.InvoiceBatchLetters @ID bigint AS
SET NOCOUNT ON
SELECT Invoices.InvoiceKey, Invoices.InvoiceNumber, Invoices.InvoiceDate, Invoices.AccRef, ctxCustomers.AccName,
  ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ctxPeople.Email, ctxPlaces.PostalAddress, ctxPlaces.Postcode,
  Invoices.InvoiceNet, Invoices.InvoiceVAT, Invoices.InvoiceGross, Invoices.InvoiceType, Companies.CompanyName
FROM Invoices LEFT OUTER JOIN ctxCustomers ON Invoices.AccRef = ctxCustomers.AccRef
  LEFT OUTER JOIN ctxPeople ON ctxCustomers.PersonId = ctxPeople.PersonId
  LEFT OUTER JOIN ctxPlaces ON ctxCustomers.PlaceId = ctxPlaces.PlaceId
  LEFT OUTER JOIN Companies ON Invoices.CompanyId = Companies.CompanyId
WHERE (Invoices.Batch = @ID) AND (Invoices.ctStatus < 50)
ORDER BY Invoices.InvoiceNumber
GO
-- The success procedure of the batch letters: once their printing is confirmed, the batch's invoices are issued.
CREATE PROCEDURE dbo.InvoiceBatchIssued @ID bigint AS
UPDATE Invoices SET IssuedDate = GETDATE() WHERE (Batch = @ID) AND (ctStatus < 50) AND (IssuedDate IS NULL)
GO
CREATE PROCEDURE dbo.QRInvoicesInPeriod @SD date, @FD date AS
SET NOCOUNT ON
SELECT Invoices.InvoiceNumber, Invoices.InvoiceDate, Invoices.AccRef, ctxCustomers.AccName, Invoices.Batch,
  Invoices.InvoiceNet, Invoices.InvoiceVAT, Invoices.InvoiceGross, Invoices.InvoiceStatus
FROM Invoices LEFT OUTER JOIN ctxCustomers ON Invoices.AccRef = ctxCustomers.AccRef
WHERE (Invoices.InvoiceDate >= @SD) AND (Invoices.InvoiceDate < DATEADD(day, 1, @FD)) AND (Invoices.ctStatus < 50)
ORDER BY Invoices.InvoiceDate, Invoices.InvoiceNumber
GO
CREATE PROCEDURE dbo.QRUninvoicedTrips @SD date, @FD date AS
SET NOCOUNT ON
SELECT Trips.JourneyId, Trips.PuTime, Trips.PuName, Trips.DoName, Trips.AccRef, Trips.ExternalPrice
FROM Trips WHERE (Trips.PuTime >= @SD) AND (Trips.PuTime < DATEADD(day, 1, @FD)) AND (ISNULL(Trips.InvoiceKey, 0) = 0) AND (Trips.ctStatus < 50)
ORDER BY Trips.PuTime
GO
CREATE PROCEDURE dbo.CustomerMailing AS
SET NOCOUNT ON
SELECT ctxCustomers.AccRef, ctxCustomers.AccName, ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ctxPeople.Email,
  ctxPlaces.PostalAddress, ctxPlaces.Postcode
FROM ctxCustomers LEFT OUTER JOIN ctxPeople ON ctxCustomers.PersonId = ctxPeople.PersonId
  LEFT OUTER JOIN ctxPlaces ON ctxCustomers.PlaceId = ctxPlaces.PlaceId
WHERE ctxCustomers.ctStatus < 50
ORDER BY ctxCustomers.AccRef
GO
CREATE PROCEDURE dbo.XRCustomerBalances @SD date, @FD date AS
SET NOCOUNT ON
SELECT ctxCustomers.AccRef, ctxCustomers.AccName, COUNT(Invoices.InvoiceKey) AS Invoices,
  CAST(ISNULL(SUM(Invoices.InvoiceGross), 0) AS money) AS Gross
FROM ctxCustomers LEFT OUTER JOIN Invoices ON Invoices.AccRef = ctxCustomers.AccRef AND Invoices.ctStatus < 50
  AND Invoices.InvoiceDate >= @SD AND Invoices.InvoiceDate < DATEADD(day, 1, @FD)
WHERE ctxCustomers.ctStatus < 50
GROUP BY ctxCustomers.AccRef, ctxCustomers.AccName
ORDER BY ctxCustomers.AccRef
GO
INSERT INTO ctxReports (ReportName, ReportFileName, RecordReportName, WorkspaceName, ReportType, MenuName, ParentReportName, IsSubReport,
  WorkingTableName, ProcName, SuccessProcName, ReportParams, SuccessParams, CtId, ctStatus, DateCreated, LastEdit, ctStaff, ReportNotes) VALUES
('Journeys To Invoice', '', '', '', 35, 'Journeys', '', 0, 'BuildLines', 'dbo.BuildInvoicesFromTrips', 'dbo.BuildInvoicesSuccess', 'SD,0,Start Date|FD,0,Finish Date', 'SD,0,Start Date|FD,0,Finish Date', NEWID(), 0, GETDATE(), GETDATE(), 'DEMO', 'One invoice line per priced journey'),
('Invoice Letter', 'Invoice.docx', 'Invoice', '', 39, 'Invoice', '', 0, 'InvoiceLetter', 'dbo.InvoiceLetter', '', 'ID,0,Invoice', '', NEWID(), 0, GETDATE(), GETDATE(), 'DEMO', ''),
('Invoice Batch Letters', 'InvoiceBatch.docx', 'InvoiceBatch', '', 39, 'Invoice Batch', '', 0, 'InvoiceBatch', 'dbo.InvoiceBatchLetters', 'dbo.InvoiceBatchIssued', 'ID,0,Batch', 'ID,0,Batch', NEWID(), 0, GETDATE(), GETDATE(), 'DEMO', ''),
('Invoices In Period', '', '', 'valroLia', 30, 'Invoices', '', 0, 'QRInvoices', 'dbo.QRInvoicesInPeriod', '', 'SD,0,Start Date|FD,0,Finish Date', '', NEWID(), 0, GETDATE(), GETDATE(), 'DEMO', ''),
('Journeys Not Invoiced', '', '', 'valroLia', 30, 'Journeys', '', 0, 'QRTrips', 'dbo.QRUninvoicedTrips', '', 'SD,0,Start Date|FD,0,Finish Date', '', NEWID(), 0, GETDATE(), GETDATE(), 'DEMO', ''),
('Customer Letters', 'CustomerLetter.docx', '', 'valroLia', 31, 'Customers', '', 0, 'Mailing', 'dbo.CustomerMailing', '', '', '', NEWID(), 0, GETDATE(), GETDATE(), 'DEMO', ''),
('Customer Balances', 'CustomerBalances.repx', '', 'valroLia', 32, 'Customers', '', 0, 'Balances', 'dbo.XRCustomerBalances', '', 'SD,0,Start Date|FD,0,Finish Date', '', NEWID(), 0, GETDATE(), GETDATE(), 'DEMO', '')
GO
