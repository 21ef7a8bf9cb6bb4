' Provides the ribbon, tab and toolbar event handlers of a report-writing form, which works on a
' list of report definitions (v3Reps), the selected definition (CurrentDefv3), a rich-text
' template editor (rtfTemplate) and the data set it merges from (v3DataSet). Choosing a report in
' cboReports updates the form caption, template combo, sub reports and criteria, while Load Data
' and Run Report both go through RunTheReport with different arguments. Ribbon pages and tab pages
' are kept in step by two handlers that each set the other control. Template saving and
' MoveToSubFolder rewrite the definition's ReportFileName and persist every definition via
' SaveReportDefs. SortAndRunSuccessSQL runs before each report change and again when the form
' closes.
Partial Public Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Close raises FormClosing, so the handler at the end of this file still runs
    ''' SortAndRunSuccessSQL for the selected report.
    ''' </summary>
    Private Sub btnClose_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnClose.ItemClick
        Me.Close()
    End Sub
#Region "Ribbon Form variables"
    Private DefcboIndex As Integer = 0
    Private TheReportsFolder As String = ""
    Private MyAutoCriteria As AutoCriteria = Nothing
    Public AutoMode As Boolean = False
    ''' <summary>
    ''' While this is True, cboReports selection changes are ignored, so whatever sets it can change
    ''' the combo without loading a report.
    ''' </summary>
    Private isLoading As Boolean = False
    ''' <summary>
    ''' Selects which branch cboReports_SelectedIndexChanged takes: with definition objects in the
    ''' combo items' Tag, or with a plain report path.
    ''' </summary>
    Private isV3 As Boolean = False
    Private v3Params As List(Of ctxCore.Models.ctxParam) = Nothing
    Private v3SuccessParams As List(Of ctxCore.Models.ctxParam) = Nothing
    Private v3NeedToRunSuccess As Boolean = False
    Private UseExistingDataView As Integer = 0
    Private ReportIndex As Integer = 0
    ''' <summary>
    ''' The definition file's path; its directory is treated as the main report folder when saving
    ''' templates and moving them into sub folders.
    ''' </summary>
    Private ReportDefPath As String = ""
    ''' <summary>
    ''' Set by MoveToSubFolder and used as the first directory of the Save As dialog when it isn't
    ''' empty.
    ''' </summary>
    Private ReportSubFolder As String = ""
    Private SuccessSQL As String = ""
    Private UserEmailAddress As String = ""
    Private BuildingEmailList As Boolean = False

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetMeUP()
    End Sub

#Region "Report  and Template  Selection"
    Private CurrentReviewMailIndex As Integer = -1

    Private Sub cboReports_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboReports.SelectedIndexChanged

        Try
            If isLoading Then Exit Sub
            Dim cb As DevExpress.XtraEditors.ComboBoxEdit = CType(sender, DevExpress.XtraEditors.ComboBoxEdit)
            ' Runs before ReportIndex and CurrentDefv3 are replaced, so it still works with the
            ' report that was selected before this change.
            SortAndRunSuccessSQL()
            If isV3 Then
                ReportIndex = cb.SelectedIndex
                ' The item's Tag carries the report definition object, read here through late
                ' binding.
                CurrentDefv3 = cb.EditValue.Tag
                Me.Text = cb.Text
                Me.Text = becboReports.EditValue.Text
                ' ReportFileName may hold a file name or, after MoveToSubFolder or Save As into a
                ' sub folder, just the sub folder's name.
                FillTemplateCombo(CurrentDefv3.ReportFileName)
                SubReportDefs = v3Reps.GetMySubReports(CurrentDefv3.ReportName)
                ' Only the first template is loaded; if the report has none, the editor keeps
                ' whatever document it already had.
                If cboTemplates.Items.Count > 0 Then
                    Dim cbT As cboValuItem = cboTemplates.Items(0)
                    LoadTheRTF(cbT.Tag)
                End If
                SetCriteria()

            Else
                ' In this branch the item's Tag holds the report path, which is shown in the
                ' ribbon label instead of loading templates.
                ReportIndex = cb.SelectedIndex
                Dim cbT As cboValuItem = cb.SelectedItem
                Me.Text = cbT.Text
                lbReportPath.Caption = cbT.Tag
                SetCriteria()
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & "In SelecReportChange", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try


    End Sub

#End Region

#Region "Data only reports"
    Private Sub btnRunReport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnRunReport.ItemClick
        Try
            ' Three separate checks cover a missing definition list, a null report list and an
            ' empty one; each stops before ShowBusy is set.
            If v3Reps Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports.Count < 1 Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            ShowBusy(True)
            ' Both this handler and btnLoadData go through RunTheReport, passing 1 here and 0
            ' there.
            RunTheReport(1)
        Catch ex As Exception
            ctErrorBox(ex.Message & " in RunReportClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ' Finally also runs on the early Exit Sub paths, so ShowBusy(False) is called even
            ' when ShowBusy(True) never was.
            ShowBusy(False)
        End Try

    End Sub

#End Region

#Region "Load Data"
    ''' <summary>
    ''' Unlike Run Report, this goes straight to RunTheReport without checking that definitions are
    ''' loaded.
    ''' </summary>
    Private Sub btnLoadData_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnLoadData.ItemClick
        Try
            ShowBusy(True)

            RunTheReport(0)
        Catch ex As Exception
            ctErrorBox(ex.Message & "In LoadData", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try

    End Sub

#End Region
#Region "Switch Tabs with ribbon page changes"
    ''' <summary>
    ''' Maps the selected ribbon page to a tab; setting the tab can raise
    ''' XtraTabControl1_SelectedPageChanged, which selects a ribbon page in turn, pairing
    ''' HomeRibbonPage1 with tabResults, RibbonPage6 with tabEmail and RibbonPage1 with tabTemplate.
    ''' </summary>
    Private Sub RibbonControl_SelectedPageChanged(sender As Object, e As EventArgs) Handles RibbonControl.SelectedPageChanged
        Try
            If RibbonControl.SelectedPage Is Nothing Then Exit Sub

            ' Pages outside any category always lead to the results tab, whatever their name.
            If RibbonControl.SelectedPage.Category Is Nothing Then
                XtraTabControl1.SelectedTabPage = tabResults
                Exit Sub
            End If

            Select Case RibbonControl.SelectedPage.Name
                Case "", "HomeRibbonPage1"
                    XtraTabControl1.SelectedTabPage = tabResults
                Case "RibbonPage6"
                    XtraTabControl1.SelectedTabPage = tabEmail
                ' Any other categorised page is taken to belong to the template editing pages.
                Case Else
                    XtraTabControl1.SelectedTabPage = tabTemplate
            End Select
        Catch ex As Exception
            ctErrorBox(ex.Message & "In ChangeRibbonPage", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub


    ''' <summary>
    ''' Shows the template page category only while the template tab is active, so its pages can't
    ''' be picked from the other tabs.
    ''' </summary>
    Private Sub ManageRibbonView(ByVal TemplateMode As Boolean)
        Try
            RibbonPageCategory1.Visible = TemplateMode
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ManageRibbonView", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles XtraTabControl1.SelectedPageChanged
        Try
            ' The tab page is cast to Control only to read its Name; an unknown tab selects the
            ' home page but leaves the category's visibility unchanged.
            Select Case CType(e.Page, Control).Name
                Case "tabResults"
                    ManageRibbonView(False)
                    RibbonControl.SelectedPage = HomeRibbonPage1
                Case "tabTemplate"
                    ManageRibbonView(True)
                    RibbonControl.SelectedPage = RibbonPage1
                Case "tabEmail"
                    ManageRibbonView(False)
                    RibbonControl.SelectedPage = RibbonPage6
                Case Else
                    RibbonControl.SelectedPage = HomeRibbonPage1
            End Select
        Catch ex As Exception
            ctErrorBox(ex.Message & "In ChangeTab", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub


#End Region


    Private Sub btnMakeMulti_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnMakeMulti.ItemClick
        PrepareMulti()
    End Sub

    ''' <summary>
    ''' Moves the current report's template from the main report folder into pth and points the
    ''' definition at that folder, e.g. with ReportDefPath "C:\Reps\defs.xml" and ReportFileName
    ''' "Letter.rtf", the file "C:\Reps\Letter.rtf" moves to pth.
    ''' </summary>
    Private Sub MoveToSubFolder(ByVal pth As String)
        Try
            Dim fp As String = My.Computer.FileSystem.GetFileInfo(ReportDefPath).DirectoryName & "\" & CurrentDefv3.ReportFileName
            If IO.File.Exists(fp) Then
                If IO.Directory.Exists(pth) Then
                    ' Copy then delete, so the original is only removed once the copy is found in
                    ' place; IO.File.Copy throws if the target already exists, which skips every
                    ' step below.
                    IO.File.Copy(fp, pth & "\" & My.Computer.FileSystem.GetFileInfo(fp).Name)
                    If IO.File.Exists(pth & "\" & My.Computer.FileSystem.GetFileInfo(fp).Name) Then
                        IO.File.Delete(fp)
                    End If
                End If
            End If
            ' This runs even when the file or folder was missing, so the definition is renamed to
            ' the folder's last segment in any case, e.g. "C:\Reps\Invoices" gives "Invoices".
            CurrentDefv3.ReportFileName = My.Computer.FileSystem.GetDirectoryInfo(pth).Name
            ReportSubFolder = pth
            ' Every definition with the same ReportId gets the new name, an edit time and the
            ' current user, and SaveReportDefs then writes the whole list.
            For Each r As ctxCore.Models.ctxReportDef In v3Reps.Reports
                If r.ReportId = CurrentDefv3.ReportId Then
                    r.ReportFileName = CurrentDefv3.ReportFileName
                    r.LastEdit = Now
                    r.ctStaff = CentralApp.Manager.AppUser.UserName
                End If
            Next

            SaveReportDefs()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in MoveToSubFolder", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub btnSaveTemplateAs_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnSaveTemplateAs.ItemClick
        Try
            If rtfTemplate.Document Is Nothing Then
                ctMsgBox(" You must load or create a template to save it", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            ' Opens the dialog in the report's sub folder if one is known, otherwise next to the
            ' definition file.
            If ReportSubFolder.Length > 0 Then
                sdTemplate.InitialDirectory = ReportSubFolder
            Else
                sdTemplate.InitialDirectory = My.Computer.FileSystem.GetFileInfo(ReportDefPath).DirectoryName
            End If
            sdTemplate.FileName = ""
            If IO.File.Exists(rtfTemplate.Options.DocumentSaveOptions.CurrentFileName) Then

                ' Mid is 1-based, so starting at Length - 3 returns the last four characters, e.g.
                ' "C:\T\a.rtf" (length 10) gives ".rtf" for filter 1 and "a.docx" gives "DOCX" for
                ' filter 2.
                Select Case UCase(Mid(rtfTemplate.Options.DocumentSaveOptions.CurrentFileName, rtfTemplate.Options.DocumentSaveOptions.CurrentFileName.Length - 3))
                    Case ".RTF"
                        sdTemplate.FilterIndex = 1
                    Case "DOCX"
                        sdTemplate.FilterIndex = 2
                    Case Else
                        sdTemplate.FilterIndex = 3
                End Select
            Else
                ' With no existing file the filter index is set to 0.
                sdTemplate.FilterIndex = 0
            End If

            If sdTemplate.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' A template counts as outside the report folder only when neither its own folder
                ' nor that folder's parent is the definition's folder; such saves leave the
                ' definition untouched.
                If My.Computer.FileSystem.GetFileInfo(sdTemplate.FileName).Directory.FullName <> My.Computer.FileSystem.GetFileInfo(ReportDefPath).Directory.FullName Then
                    If IO.Directory.GetParent(My.Computer.FileSystem.GetFileInfo(sdTemplate.FileName).Directory.FullName).FullName <> My.Computer.FileSystem.GetFileInfo(ReportDefPath).Directory.FullName Then
                        'This template is saved outside of the report sub folder
                        SaveTemplateFile(sdTemplate.FileName)
                        RefreshTemplateCombo(sdTemplate.FileName)
                        Exit Sub
                    End If
                End If
                'This template is saved in the main report folder
                SaveTemplateFile(sdTemplate.FileName)
                ' An empty name is normalised to "None" so the single comparison below handles
                ' both.
                If CurrentDefv3.ReportFileName = "" Then
                    CurrentDefv3.ReportFileName = "None"
                End If
                ' Only a definition without a template is linked to the saved file; one that
                ' already names a file or folder keeps it.
                If UCase(CurrentDefv3.ReportFileName) <> "NONE" Then
                    Exit Sub
                End If

                Dim dif As IO.DirectoryInfo = My.Computer.FileSystem.GetFileInfo(sdTemplate.FileName).Directory
                ' Saved directly in the main folder, the definition stores the file name; saved in
                ' an immediate sub folder, it stores the folder name and the matching definitions
                ' in the list are updated too.
                If My.Computer.FileSystem.GetFileInfo(ReportDefPath).Directory.FullName = dif.FullName Then
                    CurrentDefv3.ReportFileName = My.Computer.FileSystem.GetFileInfo(sdTemplate.FileName).Name
                Else
                    CurrentDefv3.ReportFileName = dif.Name

                    For Each r As ctxCore.Models.ctxReportDef In v3Reps.Reports
                        If r.ReportId = CurrentDefv3.ReportId Then
                            r.ReportFileName = CurrentDefv3.ReportFileName
                            r.LastEdit = Now
                            r.ctStaff = CentralApp.Manager.AppUser.UserName
                        End If
                    Next

                End If
                SaveReportDefs()
                RefreshTemplateCombo(sdTemplate.FileName)
                Exit Sub
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SaveAsClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub
#Region "Record Navigation"
    ''' <summary>
    ''' ActiveRecord is zero-based while the caption is one-based; the guards stop on no merged
    ''' view, no definitions, no merge source, a missing or empty working table, or when already at
    ''' the last row.
    ''' </summary>
    Private Sub btnNextRecord_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnNextRecord.ItemClick
        Try
            If rtfTemplate.Options.MailMerge.ViewMergedData = False Then Exit Sub
            If v3Reps Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports.Count < 1 Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If rtfTemplate.Options.MailMerge.DataSource Is Nothing Then
                ctMsgBox("You must load the data to view the records", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            If v3DataSet.Tables(CurrentDefv3.WorkingTableName) Is Nothing Then Exit Sub
            If v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count < 1 Then Exit Sub
            ' With 5 rows the last index is 4, so at ActiveRecord 4 this exits without moving.
            If rtfTemplate.Options.MailMerge.ActiveRecord >= v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count - 1 Then Exit Sub
            rtfTemplate.Options.MailMerge.ActiveRecord += 1
            ' The + binds tighter than &, so the record number is added before being joined to the
            ' text, e.g. ActiveRecord 2 shows "Record: 3".
            lbCurrentRecord.Caption = "Record: " & rtfTemplate.Options.MailMerge.ActiveRecord + 1


        Catch ex As Exception
            ctErrorBox(ex.Message & "In BtnNextRecord", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub btnPreviousRecord_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnPreviousRecord.ItemClick
        Try
            If rtfTemplate.Options.MailMerge.ViewMergedData = False Then Exit Sub
            If v3Reps Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports.Count < 1 Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If rtfTemplate.Options.MailMerge.DataSource Is Nothing Then
                ctMsgBox("You must load the data to view the records", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            If v3DataSet.Tables(CurrentDefv3.WorkingTableName) Is Nothing Then Exit Sub
            If v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count < 1 Then Exit Sub
            ' Stops at the first record; with ActiveRecord 0 nothing changes.
            If rtfTemplate.Options.MailMerge.ActiveRecord <= 0 Then Exit Sub
            rtfTemplate.Options.MailMerge.ActiveRecord -= 1
            lbCurrentRecord.Caption = "Record: " & rtfTemplate.Options.MailMerge.ActiveRecord + 1


        Catch ex As Exception
            ctErrorBox(ex.Message & "In BtnPrviousRecord", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub ToggleViewMergedDataItem1_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ToggleViewMergedDataItem1.CheckedChanged
        Try
            ' Refreshes the caption from the editor's current record whenever the merged view is
            ' toggled.
            lbCurrentRecord.Caption = "Record: " & rtfTemplate.Options.MailMerge.ActiveRecord + 1

        Catch ex As Exception
            ctErrorBox(ex.Message & "In ToggleViewMergedData", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub btnFirstRecord_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnFirstRecord.ItemClick
        Try
            If rtfTemplate.Options.MailMerge.ViewMergedData = False Then Exit Sub
            If v3Reps Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports.Count < 1 Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If rtfTemplate.Options.MailMerge.DataSource Is Nothing Then
                ctMsgBox("You must load the data to view the records", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            If v3DataSet.Tables(CurrentDefv3.WorkingTableName) Is Nothing Then Exit Sub
            If v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count < 1 Then Exit Sub
            ' At record 0 the handler exits without reassigning or refreshing the caption.
            If rtfTemplate.Options.MailMerge.ActiveRecord <= 0 Then Exit Sub
            rtfTemplate.Options.MailMerge.ActiveRecord = 0
            lbCurrentRecord.Caption = "Record: " & rtfTemplate.Options.MailMerge.ActiveRecord + 1


        Catch ex As Exception
            ctErrorBox(ex.Message & "In BtnFirstRecord", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other three navigation handlers, this one has no ViewMergedData check, so it
    ''' moves the record even while merged data isn't shown.
    ''' </summary>
    Private Sub btnLastRecord_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnLastRecord.ItemClick
        Try

            If v3Reps Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If v3Reps.Reports.Count < 1 Then
                ctMsgBox("You must load a report definition to run the reports", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If rtfTemplate.Options.MailMerge.DataSource Is Nothing Then
                ctMsgBox("You must load the data to view the records", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            If v3DataSet.Tables(CurrentDefv3.WorkingTableName) Is Nothing Then Exit Sub
            If v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count < 1 Then Exit Sub
            If rtfTemplate.Options.MailMerge.ActiveRecord >= v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count - 1 Then Exit Sub
            ' Jumps to the last zero-based index, e.g. 5 rows sets ActiveRecord 4 and the caption
            ' "Record: 5".
            rtfTemplate.Options.MailMerge.ActiveRecord = v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count - 1
            lbCurrentRecord.Caption = "Record: " & rtfTemplate.Options.MailMerge.ActiveRecord + 1


        Catch ex As Exception
            ctErrorBox(ex.Message & "In BtnLastRecord", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub
#End Region

    Private Sub btnAddTodaysDate_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAddTodaysDate.ItemClick
        Try
            ' Inserts a Word DATE field at the caret, which shows the current date in
            ' day/month/year form when the field is updated.
            rtfTemplate.Document.Fields.Create(rtfTemplate.Document.CaretPosition, "DATE \@ ""dd/MM/yyyy""")
        Catch ex As Exception
            ctErrorBox(ex.Message & "In InsertTodaysDate", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub btnAddCreateDate_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAddCreateDate.ItemClick
        Try
            ' A CREATEDATE field shows the document's creation date in the same day/month/year
            ' form.
            rtfTemplate.Document.Fields.Create(rtfTemplate.Document.CaretPosition, "CREATEDATE \@ ""dd/MM/yyyy""")
        Catch ex As Exception
            ctErrorBox(ex.Message & "In InsertTodaysDate", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
#Region "Sync Files and RepDefs"

#Region "Sync to the server"
    Private BreakList As List(Of Integer) = Nothing

#End Region

#End Region

    Private Sub frmWriteRib_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Runs the same call made before each report switch, this time for the report selected
        ' when the form closes.
        SortAndRunSuccessSQL()
    End Sub
End Class
