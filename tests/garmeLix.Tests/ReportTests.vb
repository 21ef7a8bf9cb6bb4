Imports System.Data
Imports System.Xml.Linq
Imports ctxCore.Models
Imports dalneRio
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' The report jobs: a quick report (frmQReport made without its constructor, so no window: its
''' criteria, parameters, layouts and confirmation) run through ctxReporting on the SQL Server stand-in
''' (VALROLIA_TEST_SQL), a designed report's definition, and the report templates downloaded from the
''' web stand-in's template store (VALROLIA_TEST_WEB), as Update Report Templates does.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Read once and shared by every test in the class. Sql is the connection string given to the
    ''' data factory and to ctxReporting. Web is joined directly with "api/", so it must end with a
    ''' slash.
    ''' </summary>
    Private Shared ReadOnly Sql As String = Environment.GetEnvironmentVariable("VALROLIA_TEST_SQL")
    Private Shared ReadOnly Web As String = Environment.GetEnvironmentVariable("VALROLIA_TEST_WEB")
    ''' <summary>
    ''' Seeding is lazy, so the three trips are inserted and the procedure is created at most once
    ''' per process, by whichever test reads Value first; a second CREATE PROCEDURE would fail. Two
    ''' trips fall inside the range the first test sets and the third falls after it. The procedure
    ''' marks every seeded trip DONE whatever dates it is given.
    ''' </summary>
    Private Shared ReadOnly Journeys As New Lazy(Of Boolean)(Function() New ctxDBS.DataFactory(Sql).ExecuteSQLListAsync(New List(Of String) From {
        "INSERT INTO Trips (RequestId, PuName, DoName, PuTime, ExternalPrice, AccRef, InvoiceKey, ctStatus) VALUES (1, 'RepTest A', 'Shop', '2033-05-02 09:00', 4, 'BAKER01', 0, 0), (1, 'RepTest B', 'Shop', '2033-05-20 09:00', 5, 'BAKER01', 0, 0), (1, 'RepTest C', 'Shop', '2033-06-01 09:00', 6, 'BAKER01', 0, 0)",
        "CREATE PROCEDURE dbo.RepTestDone @SD date, @FD date AS UPDATE Trips SET Subjective = 'DONE' WHERE PuName LIKE 'RepTest%'"}).Result > 0)

    ''' <summary>
    ''' Loads every report definition and picks the one with this name. Single throws if there is
    ''' none or more than one, so a missing or duplicated definition fails the test here.
    ''' </summary>
    Private Shared Function Def(name As String) As ctxReportDef
        Return New ctxReportingCore.ctxReporting(Sql).LoadAllReports().Result.AllReportDefs.Single(Function(r) r.ReportName = name)
    End Function

    ''' <summary>A quick report window holding a definition, with the ribbon items its criteria use.</summary>
    Private Shared Function QuickReport(d As ctxReportDef) As frmQReport
        ' The constructor is skipped, so no designer-made control exists yet. Each control that
        ' SetCriteria and RunTheReport touch is created here by name; SetF sets it through the
        ' WithEvents property when there is one.
        Dim frm = NewForm(Of frmQReport)()
        ' These are the two date editors, the two option combos and the text option. SetCriteria
        ' then sets their captions and visibility from the definition's ReportParams.
        For Each n In {"bedtpSD", "bedtpFD", "becboOpt1", "becboOpt2", "beTxtOpt"}
            SetF(frm, n, New BarEditItem())
        Next
        SetF(frm, "cboOpt1", New RepositoryItemComboBox())
        SetF(frm, "cboOpt2", New RepositoryItemComboBox())
        ' The tests read this check's caption to tell whether a success procedure needs
        ' confirmation.
        SetF(frm, "bcSucessSQL", New BarCheckItem())
        SetF(frm, "lbLayout", New BarStaticItem())
        SetF(frm, "btnClearLayout", New BarButtonItem())
        SetF(frm, "GridView1", New GridView())
        ' The definition has to be in place before SetCriteria, which reads it to lay out the
        ' criteria.
        SetF(frm, "CurrentDefv3", d)
        Run(frm, "SetCriteria")
        Return frm
    End Function

    <Fact>
    Public Sub QuickReport_DatesBecomeItsParameters_AndItRunsThroughCtxReporting()
        ' Makes sure the seed rows exist before Trips is queried; the check fails if the batch
        ' affected no rows.
        Assert.True(Journeys.Value)
        Dim d = Def("Journeys Not Invoiced")
        Dim frm = QuickReport(d)
        Assert.Equal("Start Date", CType(GetF(frm, "bedtpSD"), BarEditItem).Caption)
        Assert.Equal(BarItemVisibility.Never, CType(GetF(frm, "beTxtOpt"), BarEditItem).Visibility)
        Assert.Equal("No Confirmation Required", CType(GetF(frm, "bcSucessSQL"), BarCheckItem).Caption)
        ' The start editor is given a time of day, but the parameters below are bare dates, so
        ' RunTheReport keeps only the date part.
        CType(GetF(frm, "bedtpSD"), BarEditItem).EditValue = New Date(2033, 5, 1, 13, 0, 0)
        CType(GetF(frm, "bedtpFD"), BarEditItem).EditValue = New Date(2033, 5, 31)
        ' Fills the parameters, then shows the rows in the grid, which has no window here.
        Run(frm, "RunTheReport")
        ' RunTheReport builds one ctxParam per criterion from the editors, in definition order:
        ' start first, then finish.
        Dim pms = CType(GetF(frm, "v3Params"), List(Of ctxParam))
        Assert.Equal(New Object() {New Date(2033, 5, 1), New Date(2033, 5, 31)}, pms.Select(Function(p) p.ParamValue).ToArray())
        Dim rep As New ctxReportingCore.ctxReporting(Sql)
        ' Running the definition directly with the parameters the form built gives the rows to
        ' check.
        Dim rows = rep.RunCtxReport(d, pms).Result
        Assert.Equal(d.WorkingTableName, rows.TableName)
        ' Other rows in Trips are filtered out by name. The third seeded trip comes after the
        ' finish date and is missing, which shows both bounds are applied.
        Assert.Equal({"RepTest A", "RepTest B"}, rows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("PuName"))).Where(Function(n) n.StartsWith("RepTest")))

        ' A single date shows one editor, and the date chosen there is the one sent.
        Dim day = QuickReport(New ctxReportDef With {.ReportName = "RepTest Day", .ReportParams = "DT,0,Day"})
        ' The test does not fix which of the two editors carries a lone date; Single needs exactly
        ' one of them to show.
        Dim shown = {"bedtpSD", "bedtpFD"}.Select(Function(n) CType(GetF(day, n), BarEditItem)).Single(Function(b) b.Visibility = BarItemVisibility.Always)
        shown.EditValue = New Date(2033, 5, 2)
        Run(day, "RunTheReport")
        ' One DT criterion gives exactly one parameter, carrying the day picked in the visible
        ' editor.
        Assert.Equal(New Date(2033, 5, 2), CType(GetF(day, "v3Params"), List(Of ctxParam)).Single().ParamValue)
    End Sub

    <Fact>
    Public Sub QuickReport_AnIdThatIsNotANumberStopsTheRun()
        ' Each criterion is "name,type,caption". An ID type shows the text editor, captioned with
        ' the third field, instead of the dates.
        Dim frm = QuickReport(New ctxReportDef With {.ReportName = "RepTest Id", .ReportParams = "ID,0,Invoice"})
        Dim txt = CType(GetF(frm, "beTxtOpt"), BarEditItem)
        Assert.Equal(BarItemVisibility.Always, txt.Visibility)
        Assert.Equal("Invoice", txt.Caption)
        ' Text that is not a number does not throw; it leaves the single parameter's value
        ' Nothing.
        txt.EditValue = "abc"
        Run(frm, "RunTheReport")
        Assert.Null(CType(GetF(frm, "v3Params"), List(Of ctxParam)).Single().ParamValue)
        ' Each run rebuilds v3Params, so the second run replaces the Nothing with the number
        ' parsed from the text.
        txt.EditValue = "12"
        Run(frm, "RunTheReport")
        Assert.Equal(12, CType(GetF(frm, "v3Params"), List(Of ctxParam)).Single().ParamValue)
    End Sub

    <Fact>
    Public Sub QuickReport_LayoutIsSavedUnderTheReportsName_AndAppliedAgainUnlessCleared()
        ' A fresh random folder, deleted in Finally, so saved layouts never carry over between
        ' runs.
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Try
            Dim frm = QuickReport(New ctxReportDef With {.ReportName = "RepTest Layout", .ReportParams = ""})
            ' The default layout is read and written here as the report name plus ".ctxgl".
            SetF(frm, "ReportDefPath", dir)
            Dim gv = CType(GetF(frm, "GridView1"), GridView)
            ' A visible column with a known width gives the saved layout something measurable to
            ' restore.
            Dim col = gv.Columns.AddVisible("AccRef")
            col.Width = 140
            ' An empty path asks for the default layout under the report's name.
            Run(frm, "SaveLayoutPath", "")
            Assert.True(File.Exists(Path.Combine(dir, "RepTest Layout.ctxgl")))
            Assert.Equal("Default Layout Saved", CType(GetF(frm, "lbLayout"), BarStaticItem).Caption)
            col.Width = 20
            ' While Clear Layout is pressed, OpenLayoutDef leaves the grid alone, so the changed
            ' width stays.
            CType(GetF(frm, "btnClearLayout"), BarButtonItem).Down = True
            Run(frm, "OpenLayoutDef", "")
            Assert.Equal(20, col.Width)
            CType(GetF(frm, "btnClearLayout"), BarButtonItem).Down = False
            ' Once it is released, the saved width comes back and the file's full path is recorded
            ' as the current layout.
            Run(frm, "OpenLayoutDef", "")
            Assert.Equal(140, col.Width)
            Assert.Equal("Default Layout Loaded", CType(GetF(frm, "lbLayout"), BarStaticItem).Caption)
            Assert.Equal(dir & "\RepTest Layout.ctxgl", GetF(frm, "CurrentLayoutFile"))
            ' A layout saved elsewhere is a custom one; a report with no layout file loads none.
            Run(frm, "SaveLayoutPath", Path.Combine(dir, "Mine.ctxgl"))
            ' Saving to any path other than the default counts as a custom layout.
            Assert.Equal("Custom Layout Saved", CType(GetF(frm, "lbLayout"), BarStaticItem).Caption)
            ' No layout file in the folder has this report's name, so OpenLayoutDef loads nothing
            ' and clears the recorded file.
            SetF(frm, "CurrentDefv3", New ctxReportDef With {.ReportName = "RepTest None"})
            Run(frm, "OpenLayoutDef", "")
            Assert.Equal("No Layout Loaded", CType(GetF(frm, "lbLayout"), BarStaticItem).Caption)
            Assert.Equal("", GetF(frm, "CurrentLayoutFile"))
        Finally
            ' The recursive delete also removes the custom layout saved beside the default one.
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub QuickReport_ConfirmationNotGivenRunsNoSuccessProcedure_AndIsNotAskedAgain()
        Assert.True(Journeys.Value)
        ' The success procedure marks every seeded trip DONE, so finding no DONE rows at the end
        ' proves it never ran.
        Dim d As New ctxReportDef With {.ReportName = "RepTest Confirm", .ProcName = "dbo.QRUninvoicedTrips", .WorkingTableName = "QRTrips",
            .SuccessProcName = "dbo.RepTestDone", .ReportParams = "SD,0,Start Date|FD,0,Finish Date"}
        Dim frm = QuickReport(d)
        ' Setting SuccessProcName is what switches the check's caption to ask for confirmation.
        Assert.Equal("Confirmation Required", CType(GetF(frm, "bcSucessSQL"), BarCheckItem).Caption)
        ' These three lines set up the state a finished run leaves behind: a pending success run,
        ' its parameters and a ticked check.
        SetF(frm, "v3NeedToRunSuccess", True)
        SetF(frm, "v3SuccessParams", GetF(frm, "v3Params"))
        CType(GetF(frm, "bcSucessSQL"), BarCheckItem).Checked = True
        ' Closing asks; with no window to answer, the answer is not Yes.
        Run(frm, "frmQReport_FormClosing", Nothing, Nothing)
        ' A refusal clears all the pending state, so closing again does not ask a second time.
        Assert.False(CBool(GetF(frm, "v3NeedToRunSuccess")))
        Assert.Null(GetF(frm, "v3SuccessParams"))
        Assert.False(CType(GetF(frm, "bcSucessSQL"), BarCheckItem).Checked)
        ' COUNT(*) comes back as text.
        Assert.Equal("0", New ctxDBS.DataFactory(Sql).GetOneValueAsync("SELECT COUNT(*) FROM Trips WHERE Subjective = 'DONE'").Result)
    End Sub

    ''' <summary>Downloads a project's templates into a new folder as Update Report Templates does.</summary>
    Private Shared Function Download(project As String, dir As String) As ProjectCloudStorageAPI
        ' DataRootURL is shared by every instance, so each call sets it again before the store is
        ' made.
        ProjectCloudStorageAPI.DataRootURL = Web & "api/"
        ' Each call gets a new token through DemoToken's authorize-then-token exchange. The same
        ' folder is given both to the constructor and as LocalReportsFolder.
        Dim store As New ProjectCloudStorageAPI(project, Nothing, dir) With {.AccessToken = DemoToken(), .LocalReportsFolder = dir}
        ' Wait blocks until the download ends. Failures are counted in ctErrorCount rather than
        ' thrown, as the next test shows.
        store.DownloadAllFiles().Wait()
        Return store
    End Function

    <Fact>
    Public Sub Templates_AllAreDownloadedIntoTheTemplatesFolder_AndAProjectNotTheUsersIsRefused()
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Try
            Dim store = Download("Demo Transport", dir)
            ' One of the expected files sits in a subfolder, so the store's folder structure is
            ' rebuilt under the target.
            Assert.Equal(0, store.ctErrorCount)
            For Each f In {"Invoice.docx", "CustomerBalances.repx", "Statements/Statement.rtf"}
                Assert.True(File.Exists(Path.Combine(dir, f)), f)
            Next
            ' The demo user does not belong to this project. The download records one error, and
            ' the folder is created but gets no files.
            Dim other = Download("Somebody Else", Path.Combine(dir, "other"))
            Assert.Equal(1, other.ctErrorCount)
            Assert.Empty(Directory.GetFiles(Path.Combine(dir, "other")))
        Finally
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DesignedReport_MenuGivesOneMainReportWithCriteria_ItsLayoutNamesItsTable_AndItRuns()
        Dim rep As New ctxReportingCore.ctxReporting(Sql)
        ' Only the XtraReport-type quick reports of the valroLia workspace are kept, and Single
        ' needs exactly one menu.
        Dim menu = rep.GetCtxReportMenus(rep.LoadAllReports().Result.AllReportDefs).GetWorkspaceQuickReports("valroLia", ctxReportingOptions.ctxReportTypes.XtraReport).Single()
        Assert.Equal(1, menu.GetMainReportCount)
        Dim main = menu.GetMyMainReports()(0)
        Assert.Empty(menu.GetMySubReports(main.ReportName))
        ' The parameters come back in definition order, SD then FD, and their values are set by
        ' index below.
        Dim pms = main.ExtractReportParams(False)
        Assert.Equal({"SD", "FD"}, pms.Select(Function(p) p.ParamName))
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Try
            Download("Demo Transport", dir)
            ' The template's root DataMember names the table that RunCtxReport returns, which is
            ' what binds the layout to the rows.
            Assert.Equal(main.WorkingTableName, CStr(XElement.Load(dir & "\" & main.ReportFileName).Attribute("DataMember")))
        Finally
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
        ' The range is wide, so the BAKER01 check does not depend on when any trip falls.
        pms(0).ParamValue = New Date(2000, 1, 1)
        pms(1).ParamValue = New Date(2099, 12, 31)
        Dim t = rep.RunCtxReport(main, pms).Result
        Assert.Equal(main.WorkingTableName, t.TableName)
        Assert.Contains("BAKER01", t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("AccRef"))))
    End Sub

End Class
