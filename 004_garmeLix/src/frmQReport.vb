' Runs stored report definitions into a DevExpress grid and manages the criteria, the grid layouts
' and a confirmation step after each run. ShowCtxReportV3 fills the report list from a menu item.
' SetCriteria turns the selected definition's parameters into visible editors, and RunTheReport
' copies the editor values back into fresh parameter objects. ShowReportV3 then awaits the query,
' binds the table and restores the saved layout. CurrentDefv3 and v3Params are shared by all of
' these, so a definition must be selected before criteria are built or a run starts. When a
' definition names a success procedure and a run returns rows, its parameters are held as pending,
' and SortAndRunSuccessSQL asks for confirmation before the next report switch, rerun or close.
Imports telriNex
Imports telriNex.Models
Imports System.IO
Imports ctxCore.Models
Imports System.Threading.Tasks
Imports nordaTec
Imports ctxReportingCore
Imports DevExpress.XtraEditors
Imports ctxCore
Public Class frmQReport
    ''' <summary>
    ''' Record ID passed as the ID parameter. It is either typed by the user or copied from the auto
    ''' criteria in SetCriteria.
    ''' </summary>
    Public RecId As Integer
    ''' <summary>
    ''' Passed as the UD parameter only when auto criteria are present, and set from them in
    ''' SetCriteria.
    ''' </summary>
    Public UserId As Integer = 0
    Private dv As Data.DataView
    Public DefcboIndex As Integer = 0
    ''' <summary>
    ''' Starting folder for the open-layout dialog, set to the templates path when the form is
    ''' shown.
    ''' </summary>
    Private TheReportsFolder As String = ""
    ''' <summary>
    ''' Auto criteria given to ShowCtxReportV3. When present they prefill the editors, hide the ID
    ''' text box, and make the report run before the form appears.
    ''' </summary>
    Private MyAutoCriteria As AutoCriteria = Nothing
    Private AutoMode As Boolean = False
    Private UseExistingDataView As Integer = 0
    Dim iTheDataView As Data.DataView
    Private PrintCategory As Integer
    ''' <summary>
    ''' Position of the selected report in cboReports, updated whenever the selection changes.
    ''' </summary>
    Private ReportIndex As Integer = 0
    ''' <summary>
    ''' Folder holding the default layout files, one per report, each named after the report with a
    ''' .ctxgl extension.
    ''' </summary>
    Private ReportDefPath As String = ""
    Private SuccessSQL As String = ""
    Public CopyActualSQL As Boolean = False
    ''' <summary>
    ''' Path of the layout last restored, or empty when none was found. Releasing the clear-layout
    ''' toggle reapplies it.
    ''' </summary>
    Dim CurrentLayoutFile As String = ""
    Dim RunningEmailList As Boolean = False
    Public v3Reps As ctxReportMenuItem
    Public isV3 As Boolean = False
    ''' <summary>
    ''' Selected report definition. Criteria building, runs, default layout file names and the
    ''' success procedure all read it.
    ''' </summary>
    Dim CurrentDefv3 As ctxReportDef = Nothing
    ''' <summary>
    ''' Parameter objects for the next query. SetCriteria and RunTheReport each rebuild the list,
    ''' and ShowReportV3 passes it to the report run.
    ''' </summary>
    Dim v3Params As List(Of ctxParam) = Nothing
    ''' <summary>
    ''' Set only after a run that returned rows for a definition with a success procedure.
    ''' v3SuccessParams keeps that run's parameters until SortAndRunSuccessSQL either consumes or
    ''' discards them.
    ''' </summary>
    Dim v3NeedToRunSuccess As Boolean = False
    Dim v3SuccessParams As List(Of ctxParam) = Nothing


    ''' <summary>
    ''' Builds a fixed list of three schedule types valued 0, 1 and 2. On failure it shows an error
    ''' and returns an empty list rather than Nothing.
    ''' </summary>
    Private Function RefreshScheduleTypes() As List(Of AppCode)
        Try
            Dim MyScheduleTypes As New List(Of AppCode)
            Dim MyAppCode As AppCode
            MyAppCode = New AppCode
            MyAppCode.ctCode = "Schedule"
            MyAppCode.Value = CInt(0)
            MyScheduleTypes.Add(MyAppCode)
            MyAppCode = New AppCode
            MyAppCode.ctCode = "Vehicle Diary"
            MyAppCode.Value = CInt(1)
            MyScheduleTypes.Add(MyAppCode)
            MyAppCode = New AppCode
            MyAppCode.ctCode = "Vehicle Diary (Runs)"
            MyAppCode.Value = CInt(2)
            MyScheduleTypes.Add(MyAppCode)
            Return MyScheduleTypes
        Catch ex As Exception
            ctErrorBox(ex.Message & "In  RefeshSchedtypes", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return New List(Of AppCode)
        End Try

    End Function
    ''' <summary>
    ''' Opens a layout definition and loads it into the grid view on the report window 
    ''' </summary>
    Private Sub OpenLayoutDef(Optional LayoutPath As String = "")
        Try
            ' LayoutPath can contain a specific path or blank if not there is already a layout with the report title in the templates
            'folder that will be loaded
            Dim Mypath As String = ""
            Dim IsDefault As Boolean = True
            ' While the clear-layout toggle is down no layout is applied. CurrentLayoutFile keeps
            ' its old value, so releasing the toggle can restore it.
            If btnClearLayout.Down = True Then
                Exit Sub
            End If
            ' A blank path means the report's default layout: a report named Sales with
            ' ReportDefPath Templates gives Templates\Sales.ctxgl. Any other path is labelled as a
            ' custom layout.
            If LayoutPath = "" Then
                Mypath = ReportDefPath & "\" & CurrentDefv3.ReportName & ".ctxgl"
            Else
                Mypath = LayoutPath
                IsDefault = False
            End If
            ' A missing file is not an error. The grid keeps its current columns and
            ' CurrentLayoutFile is emptied, so a later restore with that value falls back to the
            ' default path.
            If File.Exists(Mypath) Then
                CurrentLayoutFile = Mypath
                GridView1.RestoreLayoutFromXml(Mypath, DevExpress.Utils.OptionsLayoutBase.FullLayout) ' the actual loading of the layout into the gridview 
                If IsDefault = True Then
                    lbLayout.Caption = "Default Layout Loaded"
                Else
                    lbLayout.Caption = "Custom Layout Loaded"
                End If
            Else
                CurrentLayoutFile = ""
                lbLayout.Caption = "No Layout Loaded"
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in OpenLayoutDef", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub SaveLayoutPath(Optional LayoutPath As String = "")
        Try
            Dim theFile As String = ""
            Dim IsDefault As Integer = 1
            ' The folder is created so that a first default save cannot fail on a missing
            ' directory. The folder of a custom path is not created here.
            If Not Directory.Exists(ReportDefPath) Then
                Directory.CreateDirectory(ReportDefPath)
            End If
            ' A blank path writes the default file that ShowReportV3 restores after every run. Any
            ' other path is a custom file that is only applied when opened explicitly.
            If LayoutPath = "" Then
                theFile = ReportDefPath & "\" & CurrentDefv3.ReportName & ".ctxgl"
            Else
                theFile = LayoutPath
                IsDefault = 0
            End If

            ' Storing all view and column options makes the saved file carry every setting, so a
            ' later full-layout restore reproduces the whole grid setup.
            GridView1.OptionsLayout.StoreAllOptions = True
            GridView1.OptionsLayout.Columns.StoreAllOptions = True


            GridView1.SaveLayoutToXml(theFile, DevExpress.Utils.OptionsLayoutBase.FullLayout)
            ' IsDefault is an Integer here, so any nonzero value counts as True.
            If IsDefault Then
                lbLayout.Caption = "Default Layout Saved"
            Else
                lbLayout.Caption = "Custom Layout Saved"
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in SaveLayoutPath", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Dataview used when another already created data view is to be used
    ''' </summary>
    Public Property TheDataView() As DataView
        Get
            Return iTheDataView
        End Get
        Set(ByVal Value As DataView)
            iTheDataView = Value
        End Set
    End Property
    ''' <summary>
    ''' Initialisation routines for form 
    ''' </summary>
    Private Sub SetMeUP()
        Try
            ' Both the grid and the progress panel fill the form, and ShowBusy decides which one
            ' is on top.
            Grid.Dock = DockStyle.Fill
            progWait.Dock = System.Windows.Forms.DockStyle.Fill
            ' The Finally below brings the grid back to the front even if setup throws.
            ShowBusy(True)

            ' The font size starts at the user's profile default.
            bendFont.EditValue = CentralApp.Manager.AppUser.GeneralProfile.DefFontSize
            bendFont.PerformClick()
            btnEdit.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            btnAddToMap.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Catch ex As Exception
            ctErrorBox(ex.Message & "In SetMeUP", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try
    End Sub
    Private Sub ShowBusy(ShowIt As Boolean)
        Try
            ' Only one of the two docked controls is visible at a time. The grid is hidden by
            ' z-order behind the progress panel, while the panel itself is also made invisible.
            If ShowIt Then

                progWait.Visible = True

                progWait.BringToFront()
                Grid.SendToBack()
            Else
                progWait.Visible = False
                progWait.SendToBack()
                Grid.BringToFront()


            End If
        Catch ex As Exception
            ctErrorBox(ex.Message, MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


    Public Sub ShowReport()

        Try

            ' Reruns the query with v3Params as they stand, without reading the editors as
            ' RunTheReport does. ShowReportV3 is an Async Sub, so this Catch only sees exceptions
            ' raised before its first Await. Later errors are handled, and the busy panel hidden,
            ' inside ShowReportV3 itself.
            ShowBusy(True)
            ShowReportV3()

        Catch ex As Exception
            ShowBusy(False)
            ctErrorBox(ex.Message & " in ShowReport", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub HideOpts()
        Try
            ' Returns every criteria editor to hidden and empty. SetCriteria depends on becboOpt1
            ' being hidden afterwards to choose the combo for a code parameter. It also depends on
            ' both combos being empty, so that newly loaded codes are not added to the previous
            ' report's codes.
            bedtpFD.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            bedtpSD.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            becboOpt1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            cboOpt1.Items.Clear()
            becboOpt2.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            cboOpt2.Items.Clear()
            beTxtOpt.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            beTxtOpt.EditValue = ""
        Catch ex As Exception
            ctErrorBox(ex.Message & " in HideOpts", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Shows the form
    ''' </summary>
    ''' <remarks>The major initialisation routine for the form</remarks>
    Public Sub ShowCtxReportV3(ByRef repMnu As ctxReportMenuItem, ByVal MakeModal As Boolean, Optional ByVal AutoItem As AutoCriteria = Nothing)
        Try
            isV3 = True
            ' With auto criteria, SetCriteria prefills the editors from them and the report runs
            ' before the form is shown.
            If AutoItem IsNot Nothing Then
                MyAutoCriteria = AutoItem
                AutoMode = True
            Else
                MyAutoCriteria = Nothing
                AutoMode = False
            End If
            v3Reps = repMnu
            ' Layouts are read from and saved to the templates folder, which also seeds the
            ' open-layout dialog.
            TheReportsFolder = CentralApp.TemplatesPath
            ReportDefPath = CentralApp.TemplatesPath
            ' The finish date defaults to today and the start date to the first day of the
            ' previous month. For example, on 10 January the start is 1 December of the year
            ' before, because DateAdd rolls the year back.
            bedtpFD.EditValue = Now.Date
            bedtpSD.EditValue = New Date(DateAdd(DateInterval.Month, -1, Now.Date).Year, DateAdd(DateInterval.Month, -1, Now.Date).Month, 1)
            ' The order matters: the editors are cleared first, then the list is loaded, which
            ' sets CurrentDefv3, and only then are criteria built from that definition.
            HideOpts()
            Me.LoadV3Menu()
            Me.SetCriteria()
            If Me.AutoMode Then
                RunTheReport()
            End If
            ' ShowDialog blocks until the form closes, whereas Show returns at once.
            If MakeModal Then
                Me.ShowDialog()

            Else
                Me.Show()
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ShowCtxReport", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub LoadV3Menu()
        Try
            ' BeginUpdate pairs with the EndUpdate in the Finally block, so the list redraws once,
            ' even after an error.
            cboReports.BeginUpdate()
            cboReports.Items.Clear()
            If v3Reps.Reports IsNot Nothing Then

                Dim cbo As cboValuItem
                For Each itm As ctxReportDef In v3Reps.Reports
                    ' Sub-reports are left out of the selectable list.
                    If itm.IsSubReport = False Then
                        cbo = New cboValuItem
                        cbo.Text = itm.ReportName
                        cbo.Tag = itm
                        cboReports.Items.Add(cbo)
                    End If

                Next
                ' The first listed report becomes current. This needs at least one non-sub report,
                ' otherwise Items(0) raises and the error box is shown.
                becboReports.EditValue = cboReports.Items(0)
                CurrentDefv3 = becboReports.EditValue.Tag
                Me.Text = becboReports.EditValue.Text
                ReportIndex = 0
            Else
                ' CurrentDefv3 is not set in this branch.
                Me.Text = "No Reports Loaded"
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadV3Menu", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            cboReports.EndUpdate()
        End Try

    End Sub
    Private Function GetSettingValV3(ByVal SettNo As Integer) As String
        ' Reads a user setting by number for SE parameters. An error shows a message and yields an
        ' empty string as the parameter value.
        Try

            Return CentralApp.Manager.GetUserSettingValue(SettNo)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetSettingVal", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Starts the report running
    ''' </summary>
    Private Sub RunTheReport()
        Try
            ' Pending confirmation state is reset at the start of every run. The run button asks
            ' about it first through SortAndRunSuccessSQL.
            bcSucessSQL.Checked = False
            v3SuccessParams = Nothing
            v3NeedToRunSuccess = False
            ' New parameter objects, so values held for an earlier run's confirmation stay as they were.
            v3Params = CurrentDefv3.ExtractReportParams(False)

            ' ''Here we set up the parameters for the report then show the report
            For Each pm In v3Params
                ' Each parameter's value comes from the editor that SetCriteria showed for its
                ' name, so the name groups in the two Select blocks must stay in step.
                Select Case pm.ParamName
                    Case "SD", "DS"
                        ' Dates are passed with their time part removed.
                        Dim sdt As Date = bedtpSD.EditValue
                        pm.ParamValue = sdt.Date
                    Case "FD", "DF"
                        Dim sdt As Date = bedtpFD.EditValue
                        pm.ParamValue = sdt.Date
                    Case "DT"
                        Dim sdt As Date
                        If bedtpSD.Tag = pm.ParamName Then
                            sdt = bedtpSD.EditValue
                        Else
                            sdt = bedtpFD.EditValue
                        End If
                        pm.ParamValue = sdt.Date
                    Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "RT"
                        Dim MyCode As AppCode


                        ' A code parameter reads the first combo when that combo's Tag holds this
                        ' name, and the second combo otherwise. This matches the order in which
                        ' SetCriteria assigned the combos.
                        If becboOpt1.Tag = pm.ParamName Then
                            MyCode = becboOpt1.EditValue
                            ' CN passes the code's ctIndex whatever its ParamType.
                            If pm.ParamName = "CN" Then

                                pm.ParamValue = MyCode.ctIndex
                                Continue For
                            End If
                        Else
                            MyCode = becboOpt2.EditValue
                            If pm.ParamName = "CN" Then
                                pm.ParamValue = MyCode.ctIndex
                                Continue For
                            End If
                        End If
                        ' The other names pass Value as an integer for int or bigint types, and
                        ' ctCode for varchar(50). Any other type leaves the value as extracted.
                        Select Case pm.ParamType
                            Case "bigint", "int"
                                pm.ParamValue = CInt(MyCode.Value)
                            Case "varchar(50)"
                                pm.ParamValue = MyCode.ctCode
                        End Select
                    ' CO and CI both pick a company from the list loaded by LoadReportCodesV3. CO
                    ' passes the company name (ctCode) and CI passes its id (Value).
                    Case "CO"

                        Dim MyCode As AppCode


                        If becboOpt1.Tag = pm.ParamName Then
                            MyCode = becboOpt1.EditValue
                        Else
                            MyCode = becboOpt2.EditValue
                        End If

                        pm.ParamValue = MyCode.ctCode

                    Case "CI"

                        Dim MyCode As AppCode


                        If becboOpt1.Tag = pm.ParamName Then
                            MyCode = becboOpt1.EditValue
                        Else
                            MyCode = becboOpt2.EditValue
                        End If

                        pm.ParamValue = CInt(MyCode.Value)

                    ' PP gets no value here and keeps what ExtractReportParams gave it.
                    Case "PP"

                    Case "SE"
                        ' CodeType holds the setting number for SE parameters.
                        pm.ParamValue = GetSettingValV3(CInt(pm.CodeType))
                    Case "ID"
                        ' Without auto criteria, the typed ID must be numeric. Otherwise the run
                        ' stops before the grid is unbound and ShowReportV3 is called, so the
                        ' previous data stays on screen.
                        If MyAutoCriteria Is Nothing Then
                            If IsNumeric(beTxtOpt.EditValue) Then
                                RecId = beTxtOpt.EditValue
                            Else
                                ctMsgBox("You must enter a valid ID to view this report", MsgBoxStyle.ApplicationModal, "valroLia")
                                RecId = 0
                                Exit Sub
                            End If
                            pm.ParamValue = RecId
                        Else
                            pm.ParamValue = RecId
                        End If
                    Case "NR", "NS", "ND"
                        ' NR and NS are converted with CInt, which rounds, so 12.7 becomes 13. ND
                        ' keeps the decimal part through CDbl. A non-number stops the run, as it
                        ' does for ID.
                        If IsNumeric(beTxtOpt.EditValue) Then
                            If pm.ParamName = "ND" Then
                                pm.ParamValue = CDbl(beTxtOpt.EditValue)

                            Else
                                pm.ParamValue = CInt(beTxtOpt.EditValue)
                            End If
                        Else
                            ctMsgBox("You must enter a number to view this report", MsgBoxStyle.ApplicationModal, "valroLia")
                            pm.ParamValue = 0
                            Exit Sub
                        End If

                    Case "UD"
                        ' As for ID, the typed value is used unless auto criteria hid the box.
                        If MyAutoCriteria Is Nothing Then
                            pm.ParamValue = beTxtOpt.EditValue
                        Else
                            pm.ParamValue = UserId
                        End If

                    ' Any other name takes the text box value unconverted.
                    Case Else
                        pm.ParamValue = beTxtOpt.EditValue

                End Select
            Next


            Grid.DataSource = Nothing
            ShowReportV3()


        Catch ex As Exception
            ctErrorBox(ex.Message & " in  RunTheReport", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub cboReports_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboReports.SelectedIndexChanged
        Try
            ' SortAndRunSuccessSQL is called while CurrentDefv3 still holds the previous report.
            ' Its prompt and its call to the success procedure both happen before its first Await
            ' yields, so they use the old definition rather than the one chosen here.
            Dim cbo As DevExpress.XtraEditors.ComboBoxEdit = DirectCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
            SortAndRunSuccessSQL() ' run any success code for the previous report if it needs to be run
            If isV3 = True Then
                ReportIndex = cbo.SelectedIndex
                ' The item's Tag holds the ctxReportDef placed there by LoadV3Menu.
                CurrentDefv3 = cbo.EditValue.Tag
                Me.Text = cbo.Text
                SetCriteria()
            Else
                ' When isV3 is False, CurrentDefv3 is left unchanged and the criteria are rebuilt
                ' from it.
                ReportIndex = cbo.SelectedIndex
                Me.Text = cbo.Text
                SetCriteria()
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & "In SelecReportChange", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnGridPrintPreview_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnGridPrintPreview.ItemClick
        Try
            ' Printing needs the grid's printing support. Without it the user is told, and nothing
            ' is previewed or printed.
            If Grid.IsPrintingAvailable = False Then
                ctMsgBox("The printing components arn't installed please contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            Grid.ShowPrintPreview()
        Catch ex As Exception
            ctErrorBox(ex.Message & "In GridPrintPreview", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnGridPrint_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnGridPrint.ItemClick
        Try
            If Grid.IsPrintingAvailable = False Then
                ctMsgBox("The printing components arn't installed please contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            Grid.Print()

        Catch ex As Exception
            ctErrorBox(ex.Message & "In GridPrintOptions", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnGridCopy_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnGridCopy.ItemClick
        Try

            ' Selecting all rows first makes the copy cover the whole grid rather than the current
            ' selection. The selection stays changed afterwards.
            GridView1.SelectAll()

            GridView1.CopyToClipboard()


        Catch ex As Exception
            ctErrorBox(ex.Message & " In CopyGrid", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub frmQReport_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try

            ' Closing is never cancelled here. The prompt only gives a last chance to confirm a
            ' pending run.
            SortAndRunSuccessSQL() ' run any success code for the previous report if it needs to be run

        Catch ex As Exception
            ctErrorBox(ex.Message & "In CloseReport", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Public Sub New()
        InitializeComponent()
        ' SetMeUP needs the controls created by InitializeComponent.
        SetMeUP()
    End Sub


    Private Sub bcSucessSQL_ItemDoubleClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bcSucessSQL.ItemDoubleClick
        CopyActualSQL = True
    End Sub

    Private Sub btnSaveLayout_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSaveLayout.ItemClick
        ' Overwrites the current report's default layout file without asking.
        SaveLayoutPath()

    End Sub

    Private Sub btnOpenLayout_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnOpenLayout.ItemClick
        Try
            ' A layout can only be applied after rows are loaded. OpenLayoutDef also does nothing
            ' while the clear-layout toggle is down.
            If GridView1.RowCount < 1 Then
                ctMsgBox("You must open and load the report before you can load a layout file", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            With OpenFileDialog1
                .Title = "Open Quick Report Layout"
                .Filter = "Layout Files|*.ctxgl|All Files|*.*"
                .InitialDirectory = TheReportsFolder
            End With
            If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Dim MyFile As String = OpenFileDialog1.FileName

                If IO.File.Exists(MyFile) Then
                    OpenLayoutDef(MyFile)
                End If
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " In OpenLayoutFile", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnDeleteLayout_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnDeleteLayout.ItemClick
        Try
            If ctMsgBox("Are you sure you wish the delete the layout file for " & CurrentDefv3.ReportName & " ? This cannot be undone", MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                ' Only the current report's default layout file is deleted. Custom files saved
                ' elsewhere are untouched.
                Dim theFile As String = ReportDefPath & "\" & CurrentDefv3.ReportName & ".ctxgl"
                If File.Exists(theFile) Then
                    File.Delete(theFile)
                    ' Rerunning through the button goes via SortAndRunSuccessSQL and RunTheReport,
                    ' so the grid is rebuilt without the deleted layout.
                    btnRunReport.PerformClick()
                End If

            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in DeleteLayout", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub



    Private Sub ClearLayout()
        Try
            ' Rerunning while the toggle is down makes OpenLayoutDef skip the layout, so the grid
            ' shows the query's own columns at best-fit widths.
            btnRunReport.PerformClick()

        Catch ex As Exception
            ctErrorBox(ex.Message & "In ClearLayout", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnSaveLayoutAs_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSaveLayoutAs.ItemClick
        Try
            With SaveFileDialog
                .Title = "Save Quick Report Layout"
                .Filter = "Layout Files|*.ctxgl|All Files|*.*"
                ' Custom layouts start in the desktop folder rather than the templates folder.
                ' Saving one does not change CurrentLayoutFile.
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop

            End With


            If SaveFileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Dim MyFile As String = SaveFileDialog.FileName
                SaveLayoutPath(MyFile)
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & "In SaveLayoutAs", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub ndFontSize_EditValueChanged(sender As Object, e As EventArgs) Handles ndFontSize.EditValueChanged
        Try
            ' Builds one font from the row font's family and the new size. It applies that font to
            ' headers, footers, group rows and data rows, then refits the column widths. A
            ' non-numeric size makes CSng throw, and the error box shows.
            Dim nd As DevExpress.XtraEditors.BaseEdit = DirectCast(sender, DevExpress.XtraEditors.BaseEdit)

            bendFont.EditValue = nd.EditValue
            Dim MyFont As New Font(GridView1.Appearance.Row.Font.FontFamily.Name, CSng(bendFont.EditValue))
            GridView1.Appearance.HeaderPanel.Font = MyFont
            GridView1.Appearance.FooterPanel.Font = MyFont
            GridView1.Appearance.GroupFooter.Font = MyFont
            GridView1.Appearance.GroupRow.Font = MyFont
            GridView1.Appearance.GroupPanel.Font = MyFont
            GridView1.Appearance.Row.Font = MyFont
            GridView1.BestFitColumns()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in FontChange", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


    Private Sub btnClearLayout_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnClearLayout.ItemClick
        Try
            ' Down means showing the raw columns, so the report is rerun with layouts skipped. Up
            ' reapplies CurrentLayoutFile, or the default file when that path is empty.
            If btnClearLayout.Down Then
                ClearLayout()
            Else
                OpenLayoutDef(CurrentLayoutFile)
            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in ClearApplyLayout", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub btnRunReport_ItemClick_1(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnRunReport.ItemClick
        SortAndRunSuccessSQL() ' run any success code for the previous report if it needs to be run

        RunTheReport()
        ' Auto mode only covers the first run, so it is cleared after any manual run.
        AutoMode = False
    End Sub

    Private Sub btnCloseReport_ItemClick_1(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnCloseReport.ItemClick
        Me.Close()
    End Sub

    Private Async Sub SortAndRunSuccessSQL()
        Try
            Dim SuccessCompleted As Boolean
            ' There are three outcomes. Confirming runs the success procedure with the saved
            ' parameters, declining discards them for good, and with nothing pending the flag and
            ' checkbox are just reset.
            If v3NeedToRunSuccess = True Then
                If ctMsgBox("Can you confirm that this report has been run or printed successfully, so that CTX can update the database accordingly ? - NOTE THIS CANNOT BE UNDONE", MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                    Dim repMain As New ctxReporting(CentralApp.MyDataFactory.ConStr)
                    Dim SuccessParams As List(Of ctxParam) = v3SuccessParams
                    ' Pending state is cleared before the call, whether it then succeeds, fails or
                    ' reports errors, so the same run is never offered for confirmation twice.
                    v3NeedToRunSuccess = False
                    v3SuccessParams = Nothing
                    bcSucessSQL.Checked = False
                    ' CurrentDefv3 is evaluated when the call is made, before the Await yields. A
                    ' report switch that follows therefore does not change which definition is
                    ' confirmed.
                    SuccessCompleted = Await repMain.RunCtxSuccessProc(CurrentDefv3, SuccessParams)
                    ' Only the first error message is shown. A False result without errors gets a
                    ' generic message.
                    If repMain.ctErrorCount > 0 Then
                        ctMsgBox(repMain.MyErrors(0) & " in SortAndRunSuccess", MsgBoxStyle.ApplicationModal, "valroLia")
                    ElseIf SuccessCompleted = False Then
                        ctMsgBox("Your confirmation failed for some reason - contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                    End If
                Else
                    ' Declining drops the pending parameters, so that run can no longer be
                    ' confirmed.
                    v3NeedToRunSuccess = False
                    v3SuccessParams = Nothing
                    bcSucessSQL.Checked = False
                End If

            Else

                v3NeedToRunSuccess = False
                bcSucessSQL.Checked = False

            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SortSuccessSQL", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Public Async Sub ShowReportV3()
        Try
            Dim newTable As System.Data.DataTable
            ' Unbinding and refreshing clears the old rows before the wait begins.
            Grid.DataSource = Nothing
            Grid.Refresh()
            Dim repMain As New ctxReporting(CentralApp.MyDataFactory.ConStr)
            ' Awaits the query with CurrentDefv3 and v3Params as they stand at this point.
            newTable = Await repMain.RunCtxReport(CurrentDefv3, v3Params)
            ' Only the first error is shown, and the returned table, which may be Nothing, is
            ' still bound.
            If repMain.ctErrorCount > 0 Then
                ctMsgBox(repMain.MyErrors(0), MsgBoxStyle.ApplicationModal, "valroLia")
            End If


            Grid.DataSource = newTable
            Grid.ForceInitialize()
            ' Columns are rebuilt from the new table and best-fitted. OpenLayoutDef may then
            ' replace them with the saved default layout.
            GridView1.PopulateColumns()
            GridView1.OptionsView.ColumnAutoWidth = False
            GridView1.BestFitColumns()


            OpenLayoutDef()
            ' Confirmation becomes pending only when rows came back and the definition names a
            ' success procedure. An empty result never asks.
            If Not newTable Is Nothing Then
                If newTable.Rows.Count > 0 Then
                    lbRecordCount.Caption = newTable.Rows.Count & " Records Loaded"
                    If CurrentDefv3.SuccessProcName.Length > 0 Then
                        v3SuccessParams = v3Params
                        v3NeedToRunSuccess = True
                        bcSucessSQL.Checked = True
                    End If
                Else
                    lbRecordCount.Caption = "No Records Loaded"
                End If
            Else
                lbRecordCount.Caption = "No Records Loaded"
            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in ShowReportV3", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ' The Finally hides the busy panel whatever the outcome, which also ends the wait
            ' started by ShowReport.
            ShowBusy(False)
        End Try
    End Sub
    Private Async Sub SetCriteria()
        Try
            Me.HideOpts()

            ' These parameters decide which editors to show. RunTheReport extracts its own set
            ' again before filling in values.
            v3Params = CurrentDefv3.ExtractReportParams(False)
            If CurrentDefv3.SuccessProcName.Length > 0 Then
                bcSucessSQL.Caption = "Confirmation Required"
            Else
                bcSucessSQL.Caption = "No Confirmation Required"
            End If
            ' Each parameter name decides which editor is shown and how it is captioned. An editor
            ' stays hidden unless some parameter needs it.
            For Each pm As ctxParam In v3Params
                Select Case pm.ParamName
                    Case "SD", "DS"
                        bedtpSD.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                        bedtpSD.Caption = pm.ParamCaption

                    ' One date parameter (DT) shows the finish date editor, which RunTheReport
                    ' reads unless bedtpSD.Tag names the parameter.
                    Case "FD", "DF", "DT"
                        bedtpFD.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                        bedtpFD.Caption = pm.ParamCaption

                    ' The first code parameter takes the first combo and any later one the second.
                    ' The name is recorded in the combo's Tag so RunTheReport can find the
                    ' matching combo.
                    Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "RT", "CO"
                        If becboOpt1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never Then
                            Await LoadReportCodesV3(pm, 0)
                            becboOpt1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                            becboOpt1.Tag = pm.ParamName
                            becboOpt1.Caption = pm.ParamCaption


                        Else
                            Await LoadReportCodesV3(pm, 1)
                            becboOpt2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                            becboOpt2.Tag = pm.ParamName
                            becboOpt2.Caption = pm.ParamCaption


                        End If

                    ' CI uses the same combo pairing. PP is also given a combo, but
                    ' LoadReportCodesV3 has no list for it, so that combo stays empty.
                    Case "CI", "PP"
                        If becboOpt1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never Then
                            Await LoadReportCodesV3(pm, 0)
                            becboOpt1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                            becboOpt1.Tag = pm.ParamName
                            becboOpt1.Caption = pm.ParamCaption


                        Else
                            Await LoadReportCodesV3(pm, 1)
                            becboOpt2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                            becboOpt2.Tag = pm.ParamName
                            becboOpt2.Caption = pm.ParamCaption


                        End If

                    ' SE values come from user settings at run time, so no editor is shown.
                    Case "SE"

                    ' With auto criteria, ID and UD get no editor, and RunTheReport takes RecId or
                    ' UserId instead.
                    Case "ID", "UD"
                        If MyAutoCriteria Is Nothing Then
                            beTxtOpt.Caption = "Enter ID"
                            beTxtOpt.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                            If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                                beTxtOpt.Caption = pm.ParamCaption
                            End If
                            beTxtOpt.Tag = pm.ParamName
                        End If
                    ' All text parameters share one text box, so the last one processed sets its
                    ' caption and Tag.
                    Case "NR", "NS", "ND"
                        beTxtOpt.Caption = "Enter Number"
                        beTxtOpt.Visibility = DevExpress.XtraBars.BarItemVisibility.Always

                        If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                            beTxtOpt.Caption = pm.ParamCaption
                        End If
                        beTxtOpt.Tag = pm.ParamName
                    Case Else
                        beTxtOpt.Caption = "Enter ID"
                        beTxtOpt.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                        If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                            beTxtOpt.Caption = pm.ParamCaption
                        End If
                        beTxtOpt.Tag = pm.ParamName

                End Select
            Next
            ' Auto criteria fill only the editors that some parameter made visible. RecId and
            ' UserId are stored for RunTheReport to use.
            If MyAutoCriteria IsNot Nothing Then
                With MyAutoCriteria
                    UserId = .UserId
                    RecId = .RecId
                    If bedtpSD.Visibility = DevExpress.XtraBars.BarItemVisibility.Always Then bedtpSD.EditValue = .StartDate
                    If bedtpFD.Visibility = DevExpress.XtraBars.BarItemVisibility.Always Then bedtpFD.EditValue = .FinishDate
                    If becboOpt1.Visibility = DevExpress.XtraBars.BarItemVisibility.Always Then
                        If cboOpt1.Items.Count > 0 Then
                            ' Items are matched by Value through late binding. With no match, the
                            ' first item chosen in LoadReportCodesV3 stays selected.
                            For Each itm As Object In cboOpt1.Items
                                If itm.Value = .CboOpt1 Then
                                    becboOpt1.EditValue = itm
                                    Exit For
                                End If

                            Next
                        End If
                    End If
                    If becboOpt2.Visibility = DevExpress.XtraBars.BarItemVisibility.Always Then
                        If cboOpt2.Items.Count > 0 Then
                            For Each itm As Object In cboOpt2.Items
                                If itm.Value = .CboOpt2 Then
                                    becboOpt2.EditValue = itm
                                    Exit For
                                End If

                            Next
                        End If
                    End If

                    If beTxtOpt.Visibility = DevExpress.XtraBars.BarItemVisibility.Always Then beTxtOpt.EditValue = .RepText
                End With
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & "In SetCriteria", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Async Function LoadReportCodesV3(ByVal pm As ctxParam, OptNr As Integer) As Task(Of Boolean)
        Try
            Dim MyAppCode As AppCode
            Dim MyRefReply As Boolean = False

            ' Each branch builds AppCode items from its source, adds them to combo 0 or 1 and
            ' selects the first. True is returned only when the source existed. An empty source
            ' makes Items(0) raise, so the handler then returns False.
            Select Case pm.ParamName
                Case "CN", "CD"
                    ' CodeType selects which code list is loaded.
                    Dim SettingArray As List(Of AppCode) = CentralApp.Manager.GetCodeList(CInt(pm.CodeType))

                    If SettingArray IsNot Nothing Then
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(SettingArray.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(SettingArray.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        MyRefReply = True
                    End If
                Case "SV", "SN"
                    If CentralApp.Manager.AppServices IsNot Nothing Then

                        Dim SettingArray As New List(Of AppCode)
                        Dim MyAppServ As ServiceItem
                        ' Services appear by name, with their id as Value.
                        For Each MyAppServ In CentralApp.Manager.AppServices
                            MyAppCode = New AppCode
                            MyAppCode.ctCode = MyAppServ.ctService
                            MyAppCode.Value = MyAppServ.ServiceId
                            SettingArray.Add(MyAppCode)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(SettingArray.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(SettingArray.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        MyRefReply = True
                    End If

                Case "ZN"
                    If CentralApp.Manager.AppZones IsNot Nothing Then
                        Dim SettingArray As New List(Of AppCode)
                        Dim MyAppZone As String
                        ' Each zone string serves as both the display text and the value.
                        For Each MyAppZone In CentralApp.Manager.AppZones
                            MyAppCode = New AppCode
                            MyAppCode.ctCode = MyAppZone
                            MyAppCode.Value = MyAppZone
                            SettingArray.Add(MyAppCode)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(SettingArray.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(SettingArray.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If

                        MyRefReply = True
                    End If

                Case "VE", "VR", "VN"

                    ' Vehicles are refreshed before the list is read, so each criteria build sees
                    ' the current vehicles.
                    Await CentralApp.RefeshVehicles()
                    If CentralApp.VehCF IsNot Nothing Then
                        Dim SettingArray As New List(Of AppCode)
                        Dim MyVeh As cboValuItem
                        For Each MyVeh In CentralApp.VehCF
                            MyAppCode = New AppCode
                            MyAppCode.ctCode = MyVeh.Text
                            MyAppCode.Value = MyVeh.Value
                            SettingArray.Add(MyAppCode)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(SettingArray.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(SettingArray.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        MyRefReply = True
                    End If
                Case "CO", "CI"
                    If InvSettings.Companies IsNot Nothing Then
                        Dim SettingArray As New List(Of AppCode)

                        ' Companies appear by name, with their id as Value.
                        For Each MyCompany As ctxCompany In InvSettings.Companies
                            MyAppCode = New AppCode
                            MyAppCode.ctCode = MyCompany.CompanyName
                            MyAppCode.Value = MyCompany.CompanyId
                            SettingArray.Add(MyAppCode)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(SettingArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(SettingArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        MyRefReply = True
                    End If
            End Select
            Return MyRefReply
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadReportCodesV3", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try


    End Function

End Class
