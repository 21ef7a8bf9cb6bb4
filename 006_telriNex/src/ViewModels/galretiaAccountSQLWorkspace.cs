/*
 * Builds the T-SQL text that installs an accounts schema's stored procedures, and lists the column
 * additions the invoice tables need. GetProcsSQLList returns drop-if-exists strings alternating
 * with CREATE PROCEDURE strings for companies, invoice batches, invoices, invoice lines and a
 * customer link, in one list whose order must be kept when it is run. SQLWorkspaceName, set by the
 * constructor, feeds only the names in the drop statements. GetFieldChecks pairs each table and
 * column with the ALTER TABLE that adds it, and the function and view list methods return null.
 * Nothing is executed here; the strings are only handed back to the caller.
 */
using telriNex.Models;
using System;
using System.Collections.Generic;
using System.Text;

namespace telriNex.ViewModels
{
    /// <summary>
    /// Holds no database connection of its own in the shown code; every member either returns SQL
    /// text or returns null.
    /// </summary>
    public class galretiaAccountSQLWorkspace : galretiaSQLWorkspace
    {
        public galretiaAccountSQLWorkspace()
        {
            // This default must stay equal to the schema written literally into each CREATE
            // PROCEDURE below, because those texts do not read the property.
            SQLWorkspaceName = "galretiaSys_Accounts";
        }

        /// <summary>
        /// Used as the schema prefix in each drop-if-exists statement, so giving it another value
        /// changes which procedures get dropped but not where the CREATE statements put the new
        /// ones.
        /// </summary>
        public string SQLWorkspaceName { get; set; }

        /// <summary>
        /// Returns null rather than an empty list, so a caller must check for null before iterating
        /// the result.
        /// </summary>
        public List<string> GetFunctionsSQLList()
        {
            return null;
        }
        /// <summary>
        /// Appends exactly two strings per procedure, the drop check first and the CREATE second,
        /// giving 24 entries for the 12 procedures. Run in that order, each CREATE finds no old
        /// copy in place, so the whole list can be applied again to a database that already has the
        /// procedures.
        /// </summary>
        public List<string> GetProcsSQLList()
        {
            // 0100 Intialise
            List <string> l = new List<string>();
            // Reused for every procedure: it is overwritten with the schema-qualified name just
            // before each drop statement is built.
            string sPn = "";

            // 0200 Active Companies
            sPn = SQLWorkspaceName + ".ActiveCompanies";
            string s0;
            // object_id with type 'p' is non-null only when a stored procedure by that name
            // exists, so the DROP runs only then and a fresh database does not fail on a missing
            // object. Each drop is its own entry because SQL Server requires CREATE PROCEDURE to
            // start its own batch.
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
              " DROP PROC " + sPn;
            l.Add(s0);

            // The Append pieces are joined with no separator, so each one begins with spaces;
            // removing them would fuse tokens, for example "ON" and "SELECT" into "ONSELECT".
            StringBuilder sbProc1 = new StringBuilder();
            sbProc1.Append(" CREATE PROCEDURE galretiaSys_Accounts.ActiveCompanies  ");
            sbProc1.Append("  AS ");
            // SET NOCOUNT ON stops the server sending row-count messages, so the caller receives
            // only the SELECT result set.
            sbProc1.Append("   SET NOCOUNT ON");
            // Returns every company whose ctStatus is below 50, ordered by CompanyId; rows at 50
            // or above are left out.
            sbProc1.Append("  SELECT    CompanyId, CompanyName, InvCounter, CredCounter, BatchCounter, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, CompanyPath, DescMode FROM    Companies WHERE    (ctStatus < 50) ORDER BY CompanyId");
            l.Add(sbProc1.ToString());

            // 0400 Batches
            sPn = SQLWorkspaceName + ".Last12Batches";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
             " DROP PROC " + sPn;
            l.Add(s0);

            StringBuilder sbProc2 = new StringBuilder();
            sbProc2.Append(" CREATE PROCEDURE galretiaSys_Accounts.Last12Batches  ");
            sbProc2.Append("  AS ");
            sbProc2.Append("   SET NOCOUNT ON");
            // The inner query groups invoices with ctStatus below 50 into one row per company and
            // batch, with the latest BatchDate and the invoice count. Each company's batches are
            // ranked by Batch descending, the first 12 get order value 0 and the rest get 1, and
            // TOP 1 WITH TIES keeps every row tied with the first, so all value-0 rows are
            // returned. Example: a company with 15 batches numbered 1 to 15 yields batches 4 to
            // 15.
            sbProc2.Append("  SELECT TOP 1 WITH ties CompanyId, Batch, BatchDate, Nr FROM (SELECT CompanyId, Batch, Max(BatchDate) as BatchDate, COUNT(InvoiceKey) AS Nr FROM Invoices WHERE (ctStatus < 50) GROUP BY CompanyId, Batch) AS Invs \t ORDER BY     CASE WHEN row_number() OVER(PARTITION BY CompanyId ORDER BY Batch DESC) <= 12 THEN 0 ELSE 1 END");
            l.Add(sbProc2.ToString());

            // 0900 Invoice Batch
            sPn = SQLWorkspaceName + ".LoadCompanyBatchInvoices";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
              " DROP PROC " + sPn;
            l.Add(s0);

            StringBuilder sbProc3 = new StringBuilder();
            sbProc3.Append(" CREATE PROCEDURE galretiaSys_Accounts.LoadCompanyBatchInvoices  ");
            sbProc3.Append("  @Cd bigint, ");
            // The two parameters are the company id and the batch number matched in the WHERE
            // clause.
            sbProc3.Append("  @Bc bigint");
            sbProc3.Append("  AS ");
            sbProc3.Append("   SET NOCOUNT ON");
            // Filters on both company and batch, so a batch number shared by two companies still
            // returns only the requested company's invoices; rows are returned whatever their
            // ctStatus.
            sbProc3.Append("  SELECT    InvoiceKey, AccRef, CompanyId, InvoiceDate, InvoiceNumber, InvoiceRef, InvoiceNet, InvoiceVAT, InvoiceGross, InvoiceGrossPaid, InvoiceType, Batch, BatchDate, ConfirmedDate, IssuedDate, PaidInFullDate, InvoiceStatus,    InvoiceText1, InvoiceText2, InvoiceText3, InvoiceTitle, Objective, Subjective, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, OrderNumber, CustomerOrderNumber FROM    Invoices WHERE    (CompanyId = @Cd) AND (Batch = @Bc) ORDER BY InvoiceKey");
            l.Add(sbProc3.ToString());

            sPn = SQLWorkspaceName + ".LoadCompanyBatchInvoiceLines";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
             " DROP PROC " + sPn;
            l.Add(s0);


            StringBuilder sbProc4 = new StringBuilder();
            sbProc4.Append(" CREATE PROCEDURE galretiaSys_Accounts.LoadCompanyBatchInvoiceLines  ");
            sbProc4.Append("  @Cd bigint,");
            sbProc4.Append("  @Bc bigint");
            sbProc4.Append("  AS ");
            sbProc4.Append("   SET NOCOUNT ON");
            // Lines are selected by joining to Invoices and testing the invoice's CompanyId and
            // Batch, not the line's own CompanyId column, so the set matches
            // LoadCompanyBatchInvoices for the same arguments. Ordering by InvoiceKey then
            // LineDate groups each invoice's lines together.
            sbProc4.Append("  SELECT    InvoiceLines.LineId, InvoiceLines.InvoiceKey, InvoiceLines.LineType, InvoiceLines.Details, InvoiceLines.AccRef, InvoiceLines.InvoiceNumber, InvoiceLines.Net, InvoiceLines.VAT, InvoiceLines.Gross, InvoiceLines.Quantity,    InvoiceLines.Nominal, InvoiceLines.Department, InvoiceLines.Objective, InvoiceLines.Subjective, InvoiceLines.VATRate, InvoiceLines.VATDesc, InvoiceLines.ExternalLink1, InvoiceLines.ExternalLink2,    InvoiceLines.ExternalLink3, InvoiceLines.Ref, InvoiceLines.CompanyId, InvoiceLines.ctRules, InvoiceLines.ctIcon, InvoiceLines.CtId, InvoiceLines.LastEdit, InvoiceLines.DateCreated, InvoiceLines.ctStatus, InvoiceLines.ctStaff,    InvoiceLines.ctReason, InvoiceLines.Score, InvoiceLines.LineIndex, InvoiceLines.LineDate, InvoiceLines.ctLineType, InvoiceLines.OrderNumber, InvoiceLines.CustomerOrderNumber FROM    InvoiceLines INNER JOIN   Invoices ON InvoiceLines.InvoiceKey = Invoices.InvoiceKey WHERE    (Invoices.CompanyId = @Cd) AND (Invoices.Batch = @Bc) ORDER BY InvoiceLines.InvoiceKey, InvoiceLines.LineDate");
            l.Add(sbProc4.ToString());

            // 1200 Counter Update
            sPn = SQLWorkspaceName + ".UpdateCompanyCounters";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
             " DROP PROC " + sPn;
            l.Add(s0);

            StringBuilder sbProc5 = new StringBuilder();
            // Writes the three counters together with the audit fields in one UPDATE, so a caller
            // must pass all three current values even when only one has changed.
            sbProc5.Append(" CREATE PROCEDURE galretiaSys_Accounts.UpdateCompanyCounters  ");
            sbProc5.Append("   @pCompanyId bigint,");
            sbProc5.Append("   @pInvCounter int,");
            sbProc5.Append("   @pCredCounter int,");
            sbProc5.Append("   @pBatchCounter int,");
            sbProc5.Append("   @pLastEdit DateTime,");
            sbProc5.Append("   @pctStaff varchar(50)");
            sbProc5.Append("  AS ");
            sbProc5.Append("   SET NOCOUNT ON");
            // An unmatched @pCompanyId updates no rows and raises no error.
            sbProc5.Append("  UPDATE   Companies SET InvCounter = @pInvCounter, CredCounter = @pCredCounter, BatchCounter = @pBatchCounter, LastEdit = @pLastEdit, ctStaff = @pctStaff WHERE    (CompanyId = @pCompanyId)");
            l.Add(sbProc5.ToString());

            // 3100 Invoice mangament
            sPn = SQLWorkspaceName + ".InsertNewInvoice";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
     " DROP PROC " + sPn;
            l.Add(s0);

            // The parameter list has 33 entries, one per inserted column, and ends without a
            // trailing comma because Score is last.
            StringBuilder sbProc10 = new StringBuilder();
            sbProc10.Append(" CREATE PROCEDURE galretiaSys_Accounts.InsertNewInvoice  ");
            sbProc10.Append("   @pAccRef varchar(50),");
            sbProc10.Append("     @pCompanyId bigint,");
            sbProc10.Append("     @pInvoiceDate DateTime,");
            sbProc10.Append("     @pInvoiceNumber bigint,");
            sbProc10.Append("     @pInvoiceRef varchar(50),");
            sbProc10.Append("     @pInvoiceNet money,");
            sbProc10.Append("     @pInvoiceVAT money,");
            sbProc10.Append("     @pInvoiceGross money,");
            sbProc10.Append("     @pInvoiceGrossPaid money,");
            sbProc10.Append("     @pInvoiceType int,");
            sbProc10.Append("     @pBatch bigint,");
            sbProc10.Append("     @pBatchDate DateTime,");
            sbProc10.Append("     @pConfirmedDate DateTime,");
            sbProc10.Append("     @pIssuedDate DateTime,");
            sbProc10.Append("     @pPaidInFullDate DateTime,");
            sbProc10.Append("     @pInvoiceStatus int,");
            sbProc10.Append("     @pInvoiceText1 varchar(150),");
            sbProc10.Append("     @pInvoiceText2 varchar(150),");
            sbProc10.Append("     @pInvoiceText3 varchar(150),");
            sbProc10.Append("     @pInvoiceTitle varchar(50),");
            sbProc10.Append("     @pObjective varchar(50),");
            sbProc10.Append("     @pSubjective  varchar(50),");
            sbProc10.Append("     @pctRules varchar(50),");
            sbProc10.Append("     @pctIcon int,");
            sbProc10.Append("     @pCtId  varchar(50),");
            sbProc10.Append("     @pLastEdit DateTime,");
            sbProc10.Append("     @pDateCreated DateTime,");
            sbProc10.Append("     @pctStatus int,");
            sbProc10.Append("     @pctStaff varchar(50),");
            sbProc10.Append("     @pctReason  varchar(50),");
            // These two parameters feed the OrderNumber and CustomerOrderNumber columns added by
            // GetFieldChecks; their names differ from the column names.
            sbProc10.Append("     @pctOrderNumber  varchar(150),");
            sbProc10.Append("     @pctCustOrderNum  varchar(150),");
            sbProc10.Append("     @pScore int");
            sbProc10.Append("  AS ");
            sbProc10.Append("   SET NOCOUNT ON");
            // The INSERT column list and the VALUES list are matched by position, so a column
            // added to one must go in the same place in the other; OrderNumber and
            // CustomerOrderNumber come just before Score in both.
            sbProc10.Append("   INSERT INTO Invoices(AccRef, CompanyId, InvoiceDate, InvoiceNumber, InvoiceRef, InvoiceNet, InvoiceVAT, InvoiceGross, InvoiceGrossPaid, InvoiceType, Batch, BatchDate, ConfirmedDate, IssuedDate, PaidInFullDate, InvoiceStatus, InvoiceText1, InvoiceText2, InvoiceText3, InvoiceTitle, Objective, Subjective, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, OrderNumber, CustomerOrderNumber, Score)    VALUES (@pAccRef,   @pCompanyId,   @pInvoiceDate,   @pInvoiceNumber,   @pInvoiceRef,   @pInvoiceNet,   @pInvoiceVAT,   @pInvoiceGross,   @pInvoiceGrossPaid,   @pInvoiceType,   @pBatch,   @pBatchDate,   @pConfirmedDate,   @pIssuedDate,   @pPaidInFullDate,   @pInvoiceStatus,   @pInvoiceText1,   @pInvoiceText2,   @pInvoiceText3,   @pInvoiceTitle,   @pObjective,   @pSubjective,   @pctRules,   @pctIcon,   @pCtId,   @pLastEdit,   @pDateCreated,   @pctStatus,   @pctStaff,   @pctReason, @pctOrderNumber, @pctCustOrderNum,   @pScore)");
            // SCOPE_IDENTITY returns the identity value produced by this procedure's insert, as a
            // one-row result the caller can read as the new InvoiceKey.
            sbProc10.Append("     SELECT SCOPE_IDENTITY()");
            l.Add(sbProc10.ToString());

            sPn = SQLWorkspaceName + ".UpdateExistingInvoices";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
     " DROP PROC " + sPn;
            l.Add(s0);

            // Takes the row key plus the same 33 values as InsertNewInvoice.
            StringBuilder sbProc11 = new StringBuilder();
            sbProc11.Append(" CREATE PROCEDURE galretiaSys_Accounts.UpdateExistingInvoices  ");
            sbProc11.Append("   @pInvoiceKey bigint,");
            sbProc11.Append("   @pAccRef varchar(50),");
            sbProc11.Append("   @pCompanyId bigint,");
            sbProc11.Append("   @pInvoiceDate DateTime,");
            sbProc11.Append("   @pInvoiceNumber bigint,");
            sbProc11.Append("   @pInvoiceRef varchar(50),");
            sbProc11.Append("   @pInvoiceNet money,");
            sbProc11.Append("   @pInvoiceVAT money,");
            sbProc11.Append("   @pInvoiceGross money,");
            sbProc11.Append("   @pInvoiceGrossPaid money,");
            sbProc11.Append("   @pInvoiceType int,");
            sbProc11.Append("   @pBatch bigint,");
            sbProc11.Append("   @pBatchDate DateTime,");
            sbProc11.Append("   @pConfirmedDate DateTime,");
            sbProc11.Append("   @pIssuedDate DateTime,");
            sbProc11.Append("   @pPaidInFullDate DateTime,");
            sbProc11.Append("   @pInvoiceStatus int,");
            // The texts are declared as varchar(150) here, the same as in InsertNewInvoice.
            sbProc11.Append("   @pInvoiceText1 varchar(150),");
            sbProc11.Append("   @pInvoiceText2 varchar(150),");
            sbProc11.Append("   @pInvoiceText3 varchar(150),");
            sbProc11.Append("   @pInvoiceTitle varchar(50),");
            sbProc11.Append("   @pObjective varchar(50),");
            sbProc11.Append("   @pSubjective varchar(50),");
            sbProc11.Append("   @pctRules varchar(50),");
            sbProc11.Append("   @pctIcon int,");
            sbProc11.Append("   @pCtId varchar(50),");
            sbProc11.Append("   @pLastEdit DateTime,");
            sbProc11.Append("   @pDateCreated DateTime,");
            sbProc11.Append("   @pctStatus int,");
            sbProc11.Append("   @pctStaff varchar(50),");
            sbProc11.Append("   @pctReason varchar(50),");
            sbProc11.Append("   @pctOrderNumber varchar(150),");
            sbProc11.Append("   @pctCustOrderNum varchar(150),");
            sbProc11.Append("   @pScore int ");
            sbProc11.Append("  AS ");
            sbProc11.Append("   SET NOCOUNT ON");
            // Every column is overwritten, DateCreated included, so a caller must pass the
            // existing creation date or it will be replaced. The WHERE matches a single
            // InvoiceKey; a key with no row changes nothing.
            sbProc11.Append("   UPDATE Invoices SET  AccRef =  @pAccRef, CompanyId =  @pCompanyId, InvoiceDate =  @pInvoiceDate, InvoiceNumber =  @pInvoiceNumber, InvoiceRef =  @pInvoiceRef, InvoiceNet =  @pInvoiceNet, InvoiceVAT =  @pInvoiceVAT, InvoiceGross =  @pInvoiceGross, InvoiceGrossPaid =  @pInvoiceGrossPaid, InvoiceType =  @pInvoiceType, Batch =  @pBatch, BatchDate =  @pBatchDate, ConfirmedDate =  @pConfirmedDate, IssuedDate =  @pIssuedDate, PaidInFullDate =  @pPaidInFullDate, InvoiceStatus =  @pInvoiceStatus, InvoiceText1 =  @pInvoiceText1, InvoiceText2 =  @pInvoiceText2, InvoiceText3 =  @pInvoiceText3, InvoiceTitle =  @pInvoiceTitle, Objective =  @pObjective, Subjective =  @pSubjective, ctRules =  @pctRules, ctIcon =  @pctIcon, CtId =  @pCtId, LastEdit =  @pLastEdit, DateCreated =  @pDateCreated, ctStatus =  @pctStatus, ctStaff =  @pctStaff, ctReason =  @pctReason, OrderNumber = @pctOrderNumber, CustomerOrderNumber = @pctCustOrderNum, Score =  @pScore  WHERE (InvoiceKey = @pInvoiceKey)");
            l.Add(sbProc11.ToString());

            sPn = SQLWorkspaceName + ".InsertNewInvoiceLines";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
     " DROP PROC " + sPn;
            l.Add(s0);

            // Inserts one invoice line; the parent invoice key is passed in, so the invoice must
            // be inserted first to obtain it.
            StringBuilder sbProc12 = new StringBuilder();
            sbProc12.Append(" CREATE PROCEDURE galretiaSys_Accounts.InsertNewInvoiceLines  ");
            sbProc12.Append("   @pInvoiceKey bigint,");
            sbProc12.Append("   @pLineType int,");
            // Details accepts up to 5000 characters; the server truncates or rejects longer text
            // depending on its settings.
            sbProc12.Append("   @pDetails varchar(5000),");
            sbProc12.Append("   @pAccRef varchar(50),");
            sbProc12.Append("   @pInvoiceNumber bigint,");
            sbProc12.Append("   @pNet money,");
            sbProc12.Append("   @pVAT money,");
            sbProc12.Append("   @pGross money,");
            // Quantity is passed as money, so it carries fractional amounts to four decimal
            // places.
            sbProc12.Append("   @pQuantity money,");
            sbProc12.Append("   @pNominal varchar(50),");
            sbProc12.Append("   @pDepartment varchar(50),");
            sbProc12.Append("   @pObjective varchar(50),");
            sbProc12.Append("   @pSubjective varchar(50),");
            sbProc12.Append("   @pVATRate float,");
            sbProc12.Append("   @pVATDesc varchar(50),");
            sbProc12.Append("   @pExternalLink1 bigint,");
            sbProc12.Append("   @pExternalLink2 bigint,");
            sbProc12.Append("   @pExternalLink3 bigint,");
            sbProc12.Append("   @pRef varchar(50),");
            sbProc12.Append("   @pCompanyId bigint,");
            sbProc12.Append("   @pctRules varchar(50),");
            sbProc12.Append("   @pctIcon int,");
            sbProc12.Append("   @pCtId varchar(50),");
            sbProc12.Append("   @pLastEdit DateTime,");
            sbProc12.Append("   @pDateCreated DateTime,");
            sbProc12.Append("   @pctStatus int,");
            sbProc12.Append("   @pctStaff varchar(50),");
            sbProc12.Append("   @pctReason varchar(50),");
            sbProc12.Append("   @pctOrderNumber varchar(150),");
            sbProc12.Append("   @pctCustOrderNum varchar(150),");
            sbProc12.Append("   @pScore int,");
            sbProc12.Append("   @pLineIndex bigint,");
            sbProc12.Append("   @pLineDate DateTime,");
            sbProc12.Append("   @pctLineType varchar(50) ");
            sbProc12.Append("  AS ");
            sbProc12.Append("   SET NOCOUNT ON");
            // As with InsertNewInvoice, the column list and VALUES list are positional, so the two
            // must change together, here with 34 entries each.
            sbProc12.Append("   INSERT INTO InvoiceLines(InvoiceKey,LineType,Details,AccRef,InvoiceNumber,Net,VAT,Gross,Quantity,Nominal,Department,Objective,Subjective,VATRate,VATDesc,ExternalLink1,ExternalLink2,ExternalLink3,Ref,CompanyId,ctRules,ctIcon,CtId,LastEdit,DateCreated,ctStatus,ctStaff,ctReason, OrderNumber, CustomerOrderNumber, Score,LineIndex,LineDate,ctLineType)   VALUES ( @pInvoiceKey, @pLineType, @pDetails, @pAccRef, @pInvoiceNumber, @pNet, @pVAT, @pGross, @pQuantity, @pNominal, @pDepartment, @pObjective, @pSubjective, @pVATRate, @pVATDesc, @pExternalLink1, @pExternalLink2, @pExternalLink3, @pRef, @pCompanyId, @pctRules, @pctIcon, @pCtId, @pLastEdit, @pDateCreated, @pctStatus, @pctStaff, @pctReason, @pctOrderNumber, @pctCustOrderNum, @pScore, @pLineIndex, @pLineDate, @pctLineType)");
            // Returns the new LineId the same way InsertNewInvoice returns the new InvoiceKey.
            sbProc12.Append("     SELECT SCOPE_IDENTITY()");
            l.Add(sbProc12.ToString());

            sPn = SQLWorkspaceName + ".UpdateExistingInvoiceLines";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
     " DROP PROC " + sPn;
            l.Add(s0);

            StringBuilder sbProc13 = new StringBuilder();
            sbProc13.Append(" CREATE PROCEDURE galretiaSys_Accounts.UpdateExistingInvoiceLines  ");
            sbProc13.Append("   @pLineId bigint,");
            sbProc13.Append("   @pInvoiceKey bigint,");
            sbProc13.Append("   @pLineType int,");
            sbProc13.Append("   @pDetails varchar(5000),");
            sbProc13.Append("   @pAccRef varchar(50),");
            sbProc13.Append("   @pInvoiceNumber bigint,");
            sbProc13.Append("   @pNet money,");
            sbProc13.Append("   @pVAT money,");
            sbProc13.Append("   @pGross money,");
            sbProc13.Append("   @pQuantity money,");
            sbProc13.Append("   @pNominal varchar(50),");
            sbProc13.Append("   @pDepartment varchar(50),");
            sbProc13.Append("   @pObjective varchar(50),");
            sbProc13.Append("   @pSubjective varchar(50),");
            sbProc13.Append("   @pVATRate float,");
            sbProc13.Append("   @pVATDesc varchar(50),");
            sbProc13.Append("   @pExternalLink1 bigint,");
            sbProc13.Append("   @pExternalLink2 bigint,");
            sbProc13.Append("   @pExternalLink3 bigint,");
            sbProc13.Append("   @pRef varchar(50),");
            sbProc13.Append("   @pCompanyId bigint,");
            sbProc13.Append("   @pctRules varchar(50),");
            sbProc13.Append("   @pctIcon int,");
            sbProc13.Append("   @pCtId varchar(50),");
            sbProc13.Append("   @pLastEdit DateTime,");
            sbProc13.Append("   @pDateCreated DateTime,");
            sbProc13.Append("   @pctStatus int,");
            sbProc13.Append("   @pctStaff varchar(50),");
            sbProc13.Append("   @pctReason varchar(50),");
            sbProc13.Append("   @pctOrderNumber varchar(150),");
            sbProc13.Append("   @pctCustOrderNum varchar(150),");
            sbProc13.Append("   @pScore int,");
            sbProc13.Append("   @pLineIndex bigint,");
            sbProc13.Append("   @pLineDate DateTime,");
            sbProc13.Append("   @pctLineType varchar(50) ");
            sbProc13.Append("  AS ");
            sbProc13.Append("   SET NOCOUNT ON");
            // Overwrites every column of the line matched by LineId, including InvoiceKey, so
            // passing a different key moves the line to another invoice.
            sbProc13.Append("   UPDATE InvoiceLines SET  InvoiceKey =  @pInvoiceKey, LineType =  @pLineType, Details =  @pDetails, AccRef =  @pAccRef, InvoiceNumber =  @pInvoiceNumber, Net =  @pNet, VAT =  @pVAT, Gross =  @pGross, Quantity =  @pQuantity, Nominal =  @pNominal, Department =  @pDepartment, Objective =  @pObjective, Subjective =  @pSubjective, VATRate =  @pVATRate, VATDesc =  @pVATDesc, ExternalLink1 =  @pExternalLink1, ExternalLink2 =  @pExternalLink2, ExternalLink3 =  @pExternalLink3, Ref =  @pRef, CompanyId =  @pCompanyId, ctRules =  @pctRules, ctIcon =  @pctIcon, CtId =  @pCtId, LastEdit =  @pLastEdit, DateCreated =  @pDateCreated, ctStatus =  @pctStatus, ctStaff =  @pctStaff, ctReason =  @pctReason, OrderNumber = @pctOrderNumber, CustomerOrderNumber = @pctCustOrderNum, Score =  @pScore, LineIndex =  @pLineIndex, LineDate =  @pLineDate, ctLineType =  @pctLineType  WHERE (LineId = @pLineId)");
            l.Add(sbProc13.ToString());

            sPn = SQLWorkspaceName + ".CompleteInvoiceAfterPosting";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
    " DROP PROC " + sPn;
            l.Add(s0);

            // Unlike UpdateExistingInvoices, this touches only InvoiceRef, InvoiceStatus, ctStaff
            // and LastEdit, leaving the amounts and dates of the invoice as they are.
            StringBuilder sbProc20 = new StringBuilder();
            sbProc20.Append(" CREATE PROCEDURE galretiaSys_Accounts.CompleteInvoiceAfterPosting  ");
            sbProc20.Append("  @Key bigint,");
            sbProc20.Append("  @InvRef varchar(50),");
            sbProc20.Append("  @Sts int,");
            sbProc20.Append("  @Last DateTime,");
            sbProc20.Append("  @Stf varchar(50)");
            sbProc20.Append("  AS ");
            sbProc20.Append("   SET NOCOUNT ON");
            sbProc20.Append("  UPDATE   Invoices SET InvoiceRef = @InvRef, InvoiceStatus = @Sts, ctStaff = @Stf, LastEdit = @Last WHERE    (InvoiceKey = @Key)");
            l.Add(sbProc20.ToString());

            sPn = SQLWorkspaceName + ".InsertDefaultCompany";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
  " DROP PROC " + sPn;
            l.Add(s0);

            StringBuilder sbProc21 = new StringBuilder();
            sbProc21.Append(" CREATE PROCEDURE galretiaSys_Accounts.InsertDefaultCompany  ");
            sbProc21.Append("  AS ");
            sbProc21.Append("   SET NOCOUNT ON");
            // CompanyId is left out of the column list and read back with SCOPE_IDENTITY. CtId
            // gets a new GUID converted to text and both dates get the server's current time, so
            // each call adds a further company row rather than reusing an existing one.
            sbProc21.Append("  INSERT INTO Companies   (CompanyName, InvCounter, CredCounter, BatchCounter, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, CompanyPath, DescMode) VALUES    ('Default Company', 0, 0, 0, '', '', CONVERT(varchar(50), NEWID()), GETDATE(), GETDATE(), 0, 'GALRETIA', '', 0, '', 0)   SELECT SCOPE_IDENTITY()");
            l.Add(sbProc21.ToString());


            sPn = SQLWorkspaceName + ".UpdateCustomerLinkRef";
            s0 = "IF object_id('" + sPn + "','p') is not null " + System.Environment.NewLine +
  " DROP PROC " + sPn;
            l.Add(s0);

            StringBuilder sbProc22 = new StringBuilder();
            sbProc22.Append(" CREATE PROCEDURE galretiaSys_Accounts.UpdateCustomerLinkRef  ");
            sbProc22.Append("  @Ref varchar(50),");
            sbProc22.Append("  @Link varchar(50),");
            sbProc22.Append("  @Last DateTime,");
            sbProc22.Append("  @Stf varchar(50)");
            sbProc22.Append("  AS ");
            sbProc22.Append("   SET NOCOUNT ON");
            // Matches on AccRef, so every galretiaCustomers row with that reference gets the same
            // LinkedRef; a reference with no row changes nothing.
            sbProc22.Append("  UPDATE   galretiaCustomers SET LinkedRef = @Link, ctStaff = @Stf, LastEdit = @Last WHERE    (AccRef = @Ref)");
            l.Add(sbProc22.ToString());

            // The list is returned unexecuted, in the drop-then-create order built above.
            return l;

        }
        /// <summary>
        /// Returns null like GetFunctionsSQLList, so callers must guard against it the same way.
        /// </summary>
        public List<string> GetViewSQLList()
        {
            return null;
        }


        /// <summary>
        /// Returns four entries, one per table and column pair, each carrying the ALTER TABLE
        /// statement that adds that column.
        /// </summary>
        public List<MissingFieldItem> GetFieldChecks()
        {
            List<MissingFieldItem> l = new List<MissingFieldItem>();

            MissingFieldItem it = new MissingFieldItem();
            it.TableName = "Invoices";
            it.FieldName = "OrderNumber";
            // An ADD for a column that already exists fails in SQL Server, so these statements
            // suit only tables that lack the column. The column is declared NULL so existing rows
            // can take it without a default.
            it.AlterTableSQL = "ALTER TABLE Invoices ADD OrderNumber varchar(150) NULL";
            l.Add(it);

            it = new MissingFieldItem();
            it.TableName = "Invoices";
            it.FieldName = "CustomerOrderNumber";
            it.AlterTableSQL = "ALTER TABLE Invoices ADD CustomerOrderNumber varchar(150) NULL";
            l.Add(it);


            // InvoiceLines gets the same two varchar(150) columns as Invoices, matching the
            // @pctOrderNumber and @pctCustOrderNum parameters of the invoice line procedures.
            it = new MissingFieldItem();
            it.TableName = "InvoiceLines";
            it.FieldName = "OrderNumber";
            it.AlterTableSQL = "ALTER TABLE InvoiceLines ADD OrderNumber varchar(150) NULL";
            l.Add(it);

            it = new MissingFieldItem();
            it.TableName = "InvoiceLines";
            it.FieldName = "CustomerOrderNumber";
            it.AlterTableSQL = "ALTER TABLE InvoiceLines ADD CustomerOrderNumber varchar(150) NULL";
            l.Add(it);

            return l;
        }


    }
}
