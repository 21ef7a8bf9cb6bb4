Imports System.ComponentModel
Imports System.Threading.Tasks
Imports ctxCore.Models
Imports ctxDBS
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository

''' <summary>
''' The project's own company, customers and journeys for the invoicing tests, in the SQL Server
''' stand-in (VALROLIA_TEST_SQL): journeys in March 2031 (two and one for the customers, one with no
''' account) to generate, and in April 2031 to commit.
''' </summary>
Public Class InvoicingData
    ''' <summary>
    ''' Every database call in the fixture and the tests goes through this one string; the settings
    ''' test also rebuilds its DataFactory from it after pointing at an unreachable server.
    ''' </summary>
    Public Shared ReadOnly Sql As String = Environment.GetEnvironmentVariable("VALROLIA_TEST_SQL")
    Public ReadOnly Central As AppCentral
    Public ReadOnly Reports As List(Of ctxReportDef)

    ''' <summary>
    ''' xUnit builds this fixture once for the InvoicingTests class, so the rows below are inserted
    ''' once and every test sees the others' writes; the credit-note test reads the credit counter
    ''' first for that reason.
    ''' </summary>
    Public Sub New()
        ' Module1's static AuthManager is set by reflection, built on the temp path, before
        ' AppCentral is configured.
        InvoicingTests.M.GetField("AuthManager").SetValue(Nothing, New nordaTec.ctxAuthManager(Nothing, Path.GetTempPath(), "invtest"))
        Central = New AppCentral With {.AppKey = "YOUR-APP-KEY"}
        Central.ConfigureDatabaseService(New ProjectUser With {.ProjectName = "Demo Transport", .UserName = "InvTest",
            .ProjectConnectionString = Sql, .AppProfile = New UserAppProfile With {.valroLia = 2}})
        Dim df = Central.MyDataFactory
        ' OBJECT_ID gives NULL, read back as "", when the invoicing procedure is absent. Only then
        ' is the system version check run, and it is waited on before the standard data loads.
        If df.GetOneValueAsync("SELECT OBJECT_ID('galretiaSys_Accounts.InsertNewInvoice')").Result = "" Then Central.PerformSystemVersionCheck().Wait()
        Central.LoadAllStandardSystemStuff()
        ' Counters start at 3000 for invoices, 900 for credits and 20 for batches, so a first new
        ' batch is 21 with invoices 3001 and 3002. The earlier month holds four journeys (10 and
        ' 10 for INVT01, 20 for INVT02, 5 with no account) and the later month two (7.5 and 30).
        ' The procedure echoes its option and day parameters into Details so the criteria test can
        ' see what the form passed.
        df.ExecuteSQLListAsync(New List(Of String) From {
            "INSERT INTO Companies (CompanyName, InvCounter, CredCounter, BatchCounter, ctRules, ctIcon, CtId, LastEdit, DateCreated, ctStatus, ctStaff, ctReason, Score, CompanyPath, DescMode) VALUES ('InvTest Transport', 3000, 900, 20, '', 0, NEWID(), GETDATE(), GETDATE(), 0, 'TEST', '', 0, '', 0)",
            "INSERT INTO ctxCustomers (AccRef, AccName, CompanyId, PlaceId, PersonId, Objective, Subjective, LinkedRef, ctStatus, ctStaff, LastEdit) SELECT 'INVT01', 'Ivy Test', CompanyId, 1, 1, '4000', '1', '', 0, 'TEST', GETDATE() FROM Companies WHERE CompanyName = 'InvTest Transport'",
            "INSERT INTO ctxCustomers (AccRef, AccName, CompanyId, PlaceId, PersonId, Objective, Subjective, LinkedRef, ctStatus, ctStaff, LastEdit) SELECT 'INVT02', 'Ian Test', CompanyId, 2, 2, '4000', '1', '', 0, 'TEST', GETDATE() FROM Companies WHERE CompanyName = 'InvTest Transport'",
            "INSERT INTO Trips (RequestId, PuName, DoName, PuTime, ExternalPrice, AccRef, InvoiceKey, ctStatus) VALUES (1, 'Home', 'Shop', '2031-03-03 09:00', 10, 'INVT01', 0, 0), " &
            "(1, 'Home', 'Shop', '2031-03-04 09:00', 10, 'INVT01', 0, 0), (1, 'Home', 'Shop', '2031-03-05 09:00', 20, 'INVT02', 0, 0), (1, 'Home', 'Shop', '2031-03-06 09:00', 5, '', 0, 0), " &
            "(1, 'Home', 'Shop', '2031-04-03 09:00', 7.5, 'INVT01', 0, 0), (1, 'Home', 'Shop', '2031-04-04 09:00', 30, 'INVT02', 0, 0)",
            "CREATE PROCEDURE dbo.InvTestOptions @SD date, @FD date, @SV bigint, @ZN varchar(50), @DT datetime AS SET NOCOUNT ON " &
            "SELECT 'Service ' + CAST(@SV AS varchar(10)) + ' in ' + @ZN + ' on ' + CONVERT(varchar(10), @DT, 103) AS Details, 'INVT01' AS AccRef, " &
            "CAST(1 AS money) AS Net, CAST(0.2 AS money) AS VAT, CAST(1.2 AS money) AS Gross, '4000' AS Nominal, '1' AS Department, '' AS Objective, " &
            "'' AS Subjective, CAST(20 AS float) AS VATRate, '1' AS VATDesc, 0 AS ExternalLink1, 0 AS ExternalLink2, 0 AS ExternalLink3, CompanyId, " &
            "@SD AS LineDate FROM Companies WHERE CompanyName = 'InvTest Transport'"}).Wait()
        ' All report definitions are read once here; Journeys() picks its definition from this
        ' list by name.
        Reports = New ctxReportingCore.ctxReporting(Sql).LoadAllReports().Result.AllReportDefs
    End Sub
End Class

''' <summary>
''' The invoicing jobs through Form1's own code (made without its constructor, which starts the
''' sign-in, and given the ribbon items a path reads: no window, so no control) and AppCentral,
''' against the SQL Server stand-in.
''' </summary>
Public Class InvoicingTests
    Implements IClassFixture(Of InvoicingData)

    ''' <summary>
    ''' Module1's shared fields (AuthManager, CentralApp, IsAllCustomers, InvSettings) are read and
    ''' written through this type by reflection.
    ''' </summary>
    Friend Shared ReadOnly M As Type = GetType(AppCentral).Assembly.GetType("garmeLix.Module1")
    Private ReadOnly data As InvoicingData
    ''' <summary>
    ''' xUnit makes a new InvoicingTests for each test, so each test starts on its own blank form
    ''' while the database rows are shared.
    ''' </summary>
    Private ReadOnly frm As Form1 = NewForm(Of Form1)()
    Private ReadOnly Company As galretiaCompany

    Public Sub New(d As InvoicingData)
        data = d
        ' These are static fields (set with a Nothing target), so each test sets them again: to
        ' the fixture's AppCentral, and to settings holding only the test company.
        M.GetField("CentralApp").SetValue(Nothing, d.Central)
        M.GetField("IsAllCustomers").SetValue(Nothing, False)
        ' Single throws unless exactly one company of that name exists, so the fixture's inserts
        ' must not have run twice against this database.
        Company = d.Central.LoadCompanies().Result.Single(Function(c) c.CompanyName = "InvTest Transport")
        M.GetField("InvSettings").SetValue(Nothing, New InvoiceSettings With {.Companies = New BindingList(Of galretiaCompany) From {Company}})
        ' On an object made without its constructor, the designer fields are Nothing. The ribbon
        ' items and repository combos that SetCriteria and LoadTheData read are therefore filled
        ' with fresh objects that have no window.
        For Each n In {"bedtpSD", "bedtpFD", "becboOpt1", "becboOpt2", "becboBatches"}
            SetF(frm, n, New BarEditItem())
        Next
        For Each n In {"cboOpt1", "cboOpt2", "cboBatches"}
            SetF(frm, n, New RepositoryItemComboBox())
        Next
        SetF(frm, "dtpSD", New RepositoryItemTimeEdit())
        SetF(frm, "lbCustCount", New BarStaticItem())
        SetF(frm, "btnFixMissingAccountRefs", New BarButtonItem())
    End Sub

    ''' <summary>The first value of the query's first row, "" for none; @C in it is the test company's id, @K the key given.</summary>
    Private Function One(sql As String, Optional key As Long = 0) As String
        ' Both parameters are always sent, whether or not the query names them; key is 0 when not
        ' given.
        Dim t = data.Central.MyDataFactory.GetDataTableFromSQLAsync(sql, "", New List(Of SimpleParam) From {
            New SimpleParam With {.ParamName = "@C", .ParamValue = Company.CompanyId}, New SimpleParam With {.ParamName = "@K", .ParamValue = key}}).Result
        ' A NULL first value, such as MIN over no rows, also comes back as "" because DBNull's
        ' ToString is empty.
        Return If(t.Rows.Count = 0, "", t.Rows(0)(0).ToString())
    End Function

    Private ReadOnly Property Ins As BindingList(Of Invoice)
        Get
            ' The list is read from the form on every use, because LoadTheData and
            ' LoadExistingBatch assign a new list to the field.
            Return CType(GetF(frm, "Ins"), BindingList(Of Invoice))
        End Get
    End Property

    ''' <summary>Picks a build definition and its dates as the ribbon does, then generates.</summary>
    Private Async Function Generate(def As ctxReportDef, sd As Date, fd As Date) As Task
        SetF(frm, "CurrentDefv3", def)
        ' SetCriteria lays out the criteria editors from the definition's parameters before the
        ' dates are put into them.
        Run(frm, "SetCriteria")
        CType(GetF(frm, "bedtpSD"), BarEditItem).EditValue = sd
        CType(GetF(frm, "bedtpFD"), BarEditItem).EditValue = fd
        ' Run returns the private method's result as Object; it is cast to Task so the generation
        ' is awaited before the test reads Ins.
        Await CType(Run(frm, "LoadTheData"), Task)
    End Function

    Private Function Journeys() As ctxReportDef
        ' Single throws unless the loaded definitions hold exactly one with this name.
        Return data.Reports.Single(Function(r) r.ReportName = "Journeys To Invoice")
    End Function

    <Fact>
    Public Async Function Criteria_OptionCombosAndDayFillTheirParameters() As Task
        ' ReportParams lists parameters separated by "|", each given as a name, a number and a
        ' caption; SV and ZN are the option parameters and DT the day.
        Dim def As New ctxReportDef With {.ReportName = "InvTest Options", .ProcName = "dbo.InvTestOptions", .WorkingTableName = "InvTestLines",
            .ReportType = ctxReportingOptions.ctxReportTypes.BuildInvoicesReport, .ReportParams = "SD,0,Start|FD,0,Finish|SV,0,Service|ZN,0,Zone|DT,0,Day"}
        SetF(frm, "CurrentDefv3", def)
        Run(frm, "SetCriteria")
        ' Services fill the first combo and zones the second, each from the project's own lists.
        Dim opt1 = CType(GetF(frm, "becboOpt1"), BarEditItem), opt2 = CType(GetF(frm, "becboOpt2"), BarEditItem)
        ' Each option combo's Tag names the parameter it fills, in the order the parameters are
        ' listed.
        Assert.Equal({"SV", "ZN"}, {CStr(opt1.Tag), CStr(opt2.Tag)})
        ' The second entry of each list is chosen; the Details below show these are service 2 and
        ' zone North.
        opt1.EditValue = CType(GetF(frm, "cboOpt1"), RepositoryItemComboBox).Items(1)
        opt2.EditValue = CType(GetF(frm, "cboOpt2"), RepositoryItemComboBox).Items(1)
        CType(GetF(frm, "bedtpSD"), BarEditItem).EditValue = #3/1/2031#
        CType(GetF(frm, "bedtpFD"), BarEditItem).EditValue = #3/9/2031#

        Await CType(Run(frm, "LoadTheData"), Task)

        ' The procedure returned one row, so there is one invoice with one line. Its day is the
        ' finish date's, not the start's, formatted day first by style 103, so DT is read from the
        ' finish editor.
        Assert.Equal("Service 2 in North on 09/03/2031", Ins.Single().Lines.Single().Details)

        ' A day alone shows the finish date editor that it is read from.
        SetF(frm, "CurrentDefv3", New ctxReportDef With {.ReportParams = "DT,0,Day"})
        Run(frm, "SetCriteria")
        Assert.Equal(BarItemVisibility.Always, CType(GetF(frm, "bedtpFD"), BarEditItem).Visibility)
    End Function

    <Fact>
    Public Async Function Generate_BuildsInvoicesWithCustomers_AndSetsAsideTheJourneyWithNoAccount() As Task
        Await Generate(Journeys(), #3/1/2031#, #3/31/2031#)

        ' The invoice of journeys with no account comes first under "NoAccount", followed by one
        ' invoice per customer.
        Assert.Equal({"NoAccount", "INVT01", "INVT02"}, Ins.Select(Function(i) i.AccRef).ToArray())
        ' All four journeys of the month are loaded, including the one with no account.
        Assert.Equal(4, CInt(GetF(frm, "LoadedLineCount")))
        Assert.Equal({1, 2, 1}, Ins.Select(Function(i) i.Lines.Count).ToArray())
        Assert.Equal("Ivy Test", Ins(1).Customer.AccName)
        ' INVT01's two journeys of 10 net, with 20% VAT of 2 each, give 24 gross.
        Assert.Equal(24D, Ins(1).InvoiceGross)
        ' The journey with no account marks the set invalid, which also enables the
        ' missing-account button.
        Assert.True(CBool(GetF(frm, "HasInvalidItems")))
        Assert.True(CType(GetF(frm, "btnFixMissingAccountRefs"), BarButtonItem).Enabled)
    End Function

    <Fact>
    Public Async Function FixMissingAccountRef_TheLineJoinsItsCustomersInvoices() As Task
        Await Generate(Journeys(), #3/1/2031#, #3/31/2031#)
        ' The count is 1 here, the one journey with no account, and 0 after the rebuild.
        Assert.Equal(1, CInt(Run(frm, "AddCustomerToInvoices")))
        ' What frmAccRefFix's buttons write on the chosen line, then the rebuild the form runs after it.
        Dim lns As New InvoiceLines
        For Each l In Ins.SelectMany(Function(i) i.Lines)
            ' Every statement after Then on this single-line If belongs to it, so only the line
            ' with a blank AccRef is changed.
            If l.AccRef = "" Then l.AccRef = "INVT02" : l.CustName = "Ian Test" : l.CompanyId = Company.CompanyId : l.InvoiceGroup = "INVT02"
            lns.Lines.Add(l)
        Next
        ' BuildTheInvoices regroups every line from scratch, so the invoices and the invalid flag
        ' are recomputed from the changed line set.
        Run(frm, "BuildTheInvoices", lns)

        Assert.Equal(0, CInt(Run(frm, "AddCustomerToInvoices")))
        Assert.False(CBool(GetF(frm, "HasInvalidItems")))
        Assert.DoesNotContain(Ins, Function(i) i.AccRef = "NoAccount")
        ' The changed journey, net 5 with VAT 1, lands on an INVT02 invoice of its own with gross
        ' 6, beside INVT02's 20-net invoice; the predicate tells the two apart.
        Assert.Equal(6D, Ins.Single(Function(i) i.AccRef = "INVT02" AndAlso i.Lines.Count = 1 AndAlso i.InvoiceNet = 5D).InvoiceGross)
    End Function

    <Fact>
    Public Sub LineEditing_RatesOfferedAreTheProjectsVatCodes()
        SetF(frm, "cboVatRates", New RepositoryItemComboBox())
        ' SortCodes fills the combo from the project's VAT codes; with this data the rates come
        ' out as Doubles, highest first.
        Run(frm, "SortCodes")
        Assert.Equal({20.0, 5.0, 0.0}, CType(GetF(frm, "cboVatRates"), RepositoryItemComboBox).Items.Cast(Of Double)().ToArray())
    End Sub

    <Fact>
    Public Async Function CommitToNewBatch_NumbersFromTheCompany_MarksTheJourneys_AndTheBatchLoads() As Task
        ' The later month has two journeys, 7.5 for INVT01 and 30 for INVT02, so there are two
        ' invoices.
        Await Generate(Journeys(), #4/1/2031#, #4/30/2031#)
        ' -1 asks for a new batch; a positive value names an existing batch, as the numbering test
        ' shows.
        SetF(frm, "PostToExistingBatch", -1)

        Assert.True(Await CType(Run(frm, "SaveGeneratedInvoices"), Task(Of Boolean)))

        Dim where = " FROM Invoices WHERE CompanyId = @C AND Batch = 21"
        ' Batch 21 is BatchCounter 20 plus 1, and the invoices take 3001 and 3002 after InvCounter
        ' 3000; the company's counters are left at the last numbers used.
        Assert.Equal({"2", "3001", "3002"}, {One("SELECT COUNT(*)" & where), One("SELECT MIN(InvoiceNumber)" & where), One("SELECT MAX(InvoiceNumber)" & where)})
        Dim co = " FROM Companies WHERE CompanyId = @C"
        Assert.Equal({"3002", "21"}, {One("SELECT InvCounter" & co), One("SELECT BatchCounter" & co)})
        ' ISNULL counts a NULL key as uninvoiced; none of the month's journeys is left without an
        ' invoice key.
        Assert.Equal("0", One("SELECT COUNT(*) FROM Trips WHERE PuTime >= '2031-04-01' AND PuTime < '2031-05-01' AND ISNULL(InvoiceKey, 0) = 0"))
        ' The new batch heads the list of last batches that the form offers.
        Assert.Equal(21, CType(GetF(frm, "LastBatches"), List(Of cboBatchItem))(0).Batch)

        ' Load batch: the batch read back with its lines and customers.
        SetF(frm, "Ins", Nothing)
        CType(GetF(frm, "becboBatches"), BarEditItem).EditValue = New cboBatchItem With {.CompanyId = Company.CompanyId, .Batch = 21}
        Await CType(Run(frm, "LoadExistingBatch"), Task)
        Assert.Equal({3001, 3002}, Ins.Select(Function(i) i.InvoiceNumber).OrderBy(Function(n) n).ToArray())
        ' 37.5 is the two journeys' net, 7.5 + 30.
        Assert.Equal(37.5D, Ins.Sum(Function(i) i.Lines.Sum(Function(l) l.Net)))
        Assert.All(Ins, Sub(i) Assert.NotNull(i.Customer))
    End Function

    <Fact>
    Public Sub Numbering_CreditNotesTakeTheCreditCounter_AndAnEarlierBatchKeepsTheBatchCounter()
        ' Only invoices of company 7 are numbered; the company-8 one keeps 0 for both number and
        ' batch. The credit note (type 2) takes CredCounter + 1 = 41, the others take 121 and 122
        ' in list order, and all take batch BatchCounter + 1 = 5.
        Dim c As New galretiaCompany With {.CompanyId = 7, .InvCounter = 120, .CredCounter = 40, .BatchCounter = 4}
        SetF(frm, "Ins", New BindingList(Of Invoice) From {
            New Invoice With {.CompanyId = 7}, New Invoice With {.CompanyId = 7, .InvoiceType = 2}, New Invoice With {.CompanyId = 7}, New Invoice With {.CompanyId = 8}})
        SetF(frm, "PostToExistingBatch", -1)
        Run(frm, "SetInvBatchAndNo", c)
        Assert.Equal({121, 41, 122, 0}, Ins.Select(Function(i) i.InvoiceNumber).ToArray())
        Assert.Equal({5, 5, 5, 0}, Ins.Select(Function(i) i.Batch).ToArray())
        Assert.Equal({122, 41, 5}, {c.InvCounter, c.CredCounter, c.BatchCounter})

        ' With existing batch 3, the invoices take that batch and BatchCounter stays at 5.
        SetF(frm, "PostToExistingBatch", 3)
        Run(frm, "SetInvBatchAndNo", c)
        Assert.Equal({3, 3, 3, 0}, Ins.Select(Function(i) i.Batch).ToArray())
        Assert.Equal(5, c.BatchCounter)
    End Sub

    <Fact>
    Public Async Function CreditNote_SavedWithItsNumberAndTotals_ThenCancelledAndConfirmed() As Task
        ' The credit counter is read first, because other tests sharing this database may already
        ' have moved it.
        Dim cred = CInt(One("SELECT CredCounter FROM Companies WHERE CompanyId = @C"))
        Dim ln As New InvoiceLine With {.Details = "Refund of overcharge", .AccRef = "INVT01", .LineType = 2, .Net = 10D, .VATRate = 20, .CompanyId = Company.CompanyId}
        ' 10 net at 20% gives 2 VAT and 12 gross, which is the total SetMyTotals puts on the
        ' invoice and the database must hold.
        ln.VAT = frm.GetTheVatToAdd(20D, ln.Net)
        ln.Gross = ln.Net + ln.VAT
        Dim inv As New Invoice With {.InvoiceType = 2, .AccRef = "INVT01", .CompanyId = Company.CompanyId, .Batch = 20,
            .Lines = New BindingList(Of InvoiceLine) From {ln}}
        inv.SetMyTotals()
        ' The steps of SaveActiveInvoice for a new document: a number, the invoice, then its lines.
        inv.InvoiceNumber = Await CType(Run(frm, "GetNewInvoiceNo", Company.CompanyId, True), Task(Of Integer))
        SetF(frm, "WorkingInvoice", inv)
        Await CType(Run(frm, "SaveInvoice"), Task(Of Integer))
        ' Between the two saves, the key that SaveInvoice gave the invoice is passed on to its
        ' lines, which the queries below find by InvoiceKey.
        inv.UpdateLinesWithKeys()
        Await CType(Run(frm, "SaveInvoiceLines"), Task(Of Integer))

        Dim row = " FROM Invoices WHERE InvoiceKey = @K"
        Assert.Equal(cred + 1, inv.InvoiceNumber)
        Assert.Equal({CStr(cred + 1), "2"}, {One("SELECT InvoiceNumber" & row, inv.InvoiceKey), One("SELECT InvoiceType" & row, inv.InvoiceKey)})
        Assert.Equal(12D, CDec(One("SELECT InvoiceGross" & row, inv.InvoiceKey)))
        Assert.Equal(CStr(cred + 1), One("SELECT CredCounter FROM Companies WHERE CompanyId = @C"))

        ' Cancel: the same saves with status 50 update the stored rows.
        inv.ctStatus = 50
        ln.ctStatus = 50
        ' With the key now set, the same saves update the rows already stored.
        Await CType(Run(frm, "SaveInvoice"), Task(Of Integer))
        Await CType(Run(frm, "SaveInvoiceLines"), Task(Of Integer))
        Assert.Equal("50", One("SELECT ctStatus" & row, inv.InvoiceKey))
        Dim lines = " FROM InvoiceLines WHERE InvoiceKey = @K"
        ' A single line row with status 50 shows that the second line save updated its row rather
        ' than adding one.
        Assert.Equal({"1", "50"}, {One("SELECT COUNT(*)" & lines, inv.InvoiceKey), One("SELECT MAX(ctStatus)" & lines, inv.InvoiceKey)})

        ' Confirm batch (Print Only): the invoice takes its number as reference and the confirmed status.
        Await CType(Run(frm, "UpdateCompletedInvoice", CInt(inv.InvoiceKey), CStr(inv.InvoiceNumber), CInt(InvoiceStatusEnum.Confirmed)), Task)
        Assert.Equal({CStr(cred + 1), "3"}, {One("SELECT InvoiceRef" & row, inv.InvoiceKey), One("SELECT InvoiceStatus" & row, inv.InvoiceKey)})
    End Function

    <Fact>
    Public Async Function Settings_CompaniesAndOptionsSavedAndReadBack() As Task
        Dim central = data.Central
        ' The new company has no id yet, so it is found back by name; the existing one is found by
        ' id, with its changed path.
        Dim fresh As New galretiaCompany With {.CompanyName = "InvTest Second", .InvCounter = 100, .CredCounter = 50, .BatchCounter = 1}
        Company.CompanyPath = Path.Combine(Path.GetTempPath(), "invtest")
        Assert.True(Await central.SaveCompanies(New List(Of galretiaCompany) From {Company, fresh}))

        Dim back = Await central.LoadCompanies()
        Assert.Equal(Company.CompanyPath, back.Single(Function(c) c.CompanyId = Company.CompanyId).CompanyPath)
        Assert.Equal(100, back.Single(Function(c) c.CompanyName = "InvTest Second").InvCounter)

        ' The dialog's options as frmInvoiceSettings stores them, read on the next start by BuildSettings.
        Await central.Manager.UpdateSystemSetting(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.ctxCompleteBatch, "Yes")
        Await central.Manager.UpdateSystemSetting(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.ctxQbPaymentTerms1, "14 Days")
        central.LoadAllStandardSystemStuff()
        Await CType(Run(frm, "BuildSettings"), Task(Of Boolean))
        Dim s = CType(M.GetField("InvSettings").GetValue(Nothing), InvoiceSettings)
        Assert.True(s.CombineLines)
        Assert.Equal("14 Days", s.QBNetTerms)
        Assert.Contains(s.Companies, Function(c) c.CompanyName = "InvTest Second")
        ' Both settings are put back to "No" and blank, so later BuildSettings calls in other
        ' tests do not see these values.
        Await central.Manager.UpdateSystemSetting(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.ctxCompleteBatch, "No")
        Await central.Manager.UpdateSystemSetting(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.ctxQbPaymentTerms1, "")

        ' A batch the database refuses is reported.
        central.MyDataFactory = New DataFactory("Server=127.0.0.1,1;Database=ctxDemo;User Id=ctxapp;Password=ctxapp;Encrypt=False;Connect Timeout=2", False)
        Try
            Assert.False(Await central.SaveCompanies(New List(Of galretiaCompany) From {Company}))
        Finally
            ' Finally puts a working DataFactory back even if the assertion fails, since this
            ' AppCentral is shared by every test in the class.
            central.MyDataFactory = New DataFactory(InvoicingData.Sql, False)
        End Try
    End Function

    <Fact>
    Public Async Function Generate_WithNoDefinition_BuildsNothing() As Task
        SetF(frm, "CurrentDefv3", Nothing)
        ' With no definition, LoadTheData builds nothing: Ins stays Nothing on the fresh form and
        ' the line count stays 0.
        Await CType(Run(frm, "LoadTheData"), Task)
        Assert.Null(Ins)
        Assert.Equal(0, CInt(GetF(frm, "LoadedLineCount")))
    End Function

End Class
