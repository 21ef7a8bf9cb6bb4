' Support routines for the letter-writing ribbon form. They load report definitions, work out
' where each report's template lives (a single .rtf/.docx file or a folder of template files),
' fill the template dropdown and editor, and set up the option, email and busy controls.
' WriteLetterV3Async is the entry point: it stores the menu and template paths and sets default
' dates, then calls LoadV3Menu. LoadV3Menu runs CheckFilesExist, which sets the shared
' AnyFilesMissing flag, and then FillTemplateCombo; in auto mode the report runs only if that flag
' is clear. The routines share form-level state such as TheReportsFolder, ReportSubFolder,
' CurrentDefv3, v3Reps and isLoading, and most of them catch their own exceptions and show a
' message box instead of rethrowing.
Imports System.IO
Imports System.Runtime.InteropServices.ComTypes
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports ctxCore
Imports ctxCore.CtxModels
Imports ctxCore.CtxModels.ctxConstants
Imports ctxDBS.ctxDBS
Imports ctxReportingCore.ctxReportingCore
Imports dalneRio.dalneRio
Imports DevExpress.Office.Utils
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraDocumentViewer
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit.Utils
Imports Intuit.Ipp.Data
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Support Routines"
    ''' <summary>
    ''' Reads a comma-separated value whose second field is a setting number, possibly marked with
    ''' "?". For example "Start,12?" becomes "12", which is numeric, so setting 12 is looked up. A
    ''' value with no comma, or a non-numeric second field, gives an empty string.
    ''' </summary>
    Private Function GetSettingVal(ByVal vl As String) As String
        Try
Start:
            Dim str() As String
            str = Split(vl, ",")
            If str.Length > 1 Then
                If IsNumeric(Replace(str(1), "?", "")) Then
                    GetSettingVal = CentralApp.Manager.GetUserSettingValue(Replace(str(1), "?", ""))
                Else
                    GetSettingVal = ""
                End If
            Else
                GetSettingVal = ""
            End If
GetOut:
            Exit Function
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in GetSettingVal", MsgBoxStyle.ApplicationModal, "valroLia Error")
            GetSettingVal = ""
        End Try
    End Function
    ''' <summary>
    ''' Looks up the setting by number with no parsing. Any failure shows an error box and returns
    ''' an empty string.
    ''' </summary>
    Private Function GetSettingValV3(ByVal SettNo As Integer) As String
        Try
Start:
            GetSettingValV3 = CentralApp.Manager.GetUserSettingValue(SettNo)
GetOut:
            Exit Function
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in GetSettingVal", MsgBoxStyle.ApplicationModal, "valroLia Error")
            GetSettingValV3 = ""
        End Try

    End Function
    ''' <summary>
    ''' Two modes, chosen by ReportSubFolder. When it is set, the dropdown is rebuilt from every
    ''' file in that folder, and the entry whose full path equals CurrentF is selected, falling back
    ''' to the first entry. Otherwise the single file CurrentF is added, but only if the list is
    ''' empty.
    ''' </summary>
    Private Sub RefreshTemplateCombo(ByVal CurrentF As String)
        'Routine used to refresh the report file name dropdown.
        Try
            If ReportSubFolder.Length > 0 Then
                Dim x As cboValuItem
                cboTemplates.Items.Clear()
                becboTemplates.EditValue = Nothing
                Dim mydir As DirectoryInfo
                mydir = New DirectoryInfo(ReportSubFolder)
                Dim fi As FileInfo
                Dim mfiles() As FileInfo = mydir.GetFiles("*.*")
                For Each fi In mfiles
                    x = New cboValuItem
                    x.Text = fi.Name
                    x.Tag = fi.FullName
                    cboTemplates.Items.Add(x)
                Next
                ' An empty CurrentF leaves nothing selected in folder mode, because EditValue was
                ' cleared above.
                If CurrentF.Length > 0 Then
                    If cboTemplates.Items.Count > 0 Then
                        For Each itmb As cboValuItem In cboTemplates.Items
                            If itmb.Tag = CurrentF Then
                                becboTemplates.EditValue = itmb

                            End If
                        Next
                        If becboTemplates.EditValue Is Nothing Then
                            becboTemplates.EditValue = cboTemplates.Items(0)
                        End If
                    End If
                End If
            Else
                If cboTemplates.Items.Count < 1 Then
                    Dim it As New cboValuItem
                    it.Text = My.Computer.FileSystem.GetFileInfo(CurrentF).Name
                    it.Tag = My.Computer.FileSystem.GetFileInfo(CurrentF).FullName
                    cboTemplates.Items.Add(it)
                    If becboTemplates.EditValue Is Nothing Then
                        becboTemplates.EditValue = cboTemplates.Items(0)
                    End If

                End If
            End If
            ' The dropdown is only switched on here, never off, so a caller that needs it disabled
            ' for a single entry must do that itself.
            If cboTemplates.Items.Count > 1 Then
                becboTemplates.Enabled = True
            End If
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in RefreshTemplateCombo", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Turns a single-file report into a folder-based one. For example, ReportFileName "Letter.rtf"
    ''' gives mpth "Letter". The file is copied to ReportDefPath\Letter\Letter.rtf, the original is
    ''' deleted, and the definition's ReportFileName becomes "Letter".
    ''' </summary>
    Private Sub PrepareMulti()
        Try
Main:
            Dim mpth As String = ""
            Dim mp As String = ReportDefPath
            Dim mf As String = mp & "\" & CurrentDefv3.ReportFileName
            ' Replace removes every occurrence of the extension text from the name, not only the
            ' trailing one.
            mpth = Replace(CurrentDefv3.ReportFileName, My.Computer.FileSystem.GetFileInfo(mf).Extension, "")
            ' An empty file name is normalised to "None", which ends the routine without saving.
            If CurrentDefv3.ReportFileName = "" Then
                CurrentDefv3.ReportFileName = "None"
            End If
            If UCase(CurrentDefv3.ReportFileName) = "NONE" Then
                Exit Sub
            Else
                CurrentDefv3.ReportFileName = mpth
We_have_a_file:
                If Not Directory.Exists(mp & " \ " & mpth) Then
                    Directory.CreateDirectory(mp & "\" & mpth)
                End If

                ' File.Copy without overwrite throws if the target already exists. The handler
                ' below then catches it, so the original is not deleted and the definitions are
                ' not saved.
                File.Copy(mf, mp & "\" & mpth & "\" & My.Computer.FileSystem.GetFileInfo(mf).Name)

                ' The source is deleted only after the copy is confirmed on disk, so a failed copy
                ' keeps the original template.
                If File.Exists(mp & "\" & mpth & "\" & My.Computer.FileSystem.GetFileInfo(mf).Name) Then
                    File.Delete(mf)
                End If
                ' Rebuilding the combo from the new folder name switches the form to folder mode
                ' and sets ReportSubFolder.
                FillTemplateCombo(CurrentDefv3.ReportFileName)
                ' Updates the matching entry in the loaded report list so the change is included
                ' when SaveReportDefs writes the definitions out.
                For Each rpt In v3Reps.Reports
                    If rpt.ReportId = CurrentDefv3.ReportId Then
                        rpt.ReportFileName = CurrentDefv3.ReportFileName
                        rpt.LastEdit = Now
                        rpt.ctStaff = CentralApp.Manager.AppUser.UserName
                        Exit For
                    End If
                Next


            End If
            Call SaveReportDefs()
        Catch ex As Exception
            Call ctErrorBox(ex.Message & "In ConvertToMultiple", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Resolves a report's template location and fills the dropdown. There are four cases: a name
    ''' containing .rtf or .docx is one fixed file; a name containing a backslash is an existing
    ''' folder path whose files are listed; a plain name is a folder under TheReportsFolder, created
    ''' if missing; and "None" gives a blank document.
    ''' </summary>
    Private Sub FillTemplateCombo(ByVal pth As String)
        'Routine used to refresh the report file name dropdown.
Start:
        Dim s As cboValuItem
        Try
            Dim myDF As String = ""
            Dim myDD As String = ""
            cboTemplates.Items.Clear()
            becboTemplates.EditValue = Nothing
            ' ReportSubFolder is cleared first, so it ends up set only by the folder cases.
            ' RefreshTemplateCombo relies on it to choose its mode.
            ReportSubFolder = ""

            If pth Is Nothing Then pth = "None"
            If pth = "" Then pth = "None"
            'Has to be a docx or an rtf file
            If InStr(UCase(pth), ".RTF") > 0 Then
                s = New cboValuItem
                s.Text = pth
                s.Tag = TheReportsFolder & "\" & pth
                cboTemplates.Items.Add(s)
                becboTemplates.EditValue = cboTemplates.Items(0)
                becboTemplates.Enabled = False
                btnMakeMulti.Enabled = True
                ' When the template file does not exist yet, a new document is started and its
                ' default save name is pointed at the expected path, so a later save creates the
                ' file there.
                If Not File.Exists(TheReportsFolder & "\" & pth) Then
                    rtfTemplate.CreateNewDocument()
                    rtfTemplate.Options.DocumentSaveOptions.DefaultFileName = TheReportsFolder & "\" & pth
                End If
                Exit Sub
            End If
            'We need to force docx too
            If InStr(UCase(pth), ".DOCX") > 0 Then
                s = New cboValuItem
                s.Text = pth
                s.Tag = TheReportsFolder & "\" & pth
                cboTemplates.Items.Add(s)
                becboTemplates.EditValue = cboTemplates.Items(0)
                becboTemplates.Enabled = False
                btnMakeMulti.Enabled = True
                If Not File.Exists(TheReportsFolder & "\" & pth) Then
                    rtfTemplate.CreateNewDocument()
                    rtfTemplate.Options.DocumentSaveOptions.DefaultFileName = TheReportsFolder & "\" & pth
                End If
                Exit Sub
            End If
            'To get here we need a folder of the same name as the report name and put new subreport files in there.
            If InStr(pth, "\") > 0 Then
                ' A leading backslash is joined without an extra separator. Otherwise one is
                ' inserted, and FileInfo.FullName normalises the result into the folder path that
                ' is listed.
                If Mid(pth, 1, 1) = "\" Then
                    myDD = New FileInfo(TheReportsFolder & pth).FullName
                    myDF = TheReportsFolder & pth
                Else
                    myDD = New FileInfo(TheReportsFolder & "\" & pth).FullName
                    myDF = TheReportsFolder & "\" & pth

                End If
                Dim mydir As DirectoryInfo
                mydir = New DirectoryInfo(myDD)
                Dim fi As FileInfo
                Dim mfiles() As FileInfo = mydir.GetFiles("*.*")
                For Each fi In mfiles
                    s = New cboValuItem
                    s.Text = fi.Name
                    s.Tag = fi.FullName
                    ' ReportSubFolder is taken from the first file's directory, so an empty folder
                    ' leaves it blank.
                    If ReportSubFolder = "" Then
                        ReportSubFolder = fi.DirectoryName
                    End If
                    cboTemplates.Items.Add(s)
                Next
                If cboTemplates.Items.Count > 0 Then
                    For Each itmb As cboValuItem In cboTemplates.Items
                        ' Selects the entry whose full path equals the un-normalised myDF, falling
                        ' back to the first entry. The selected entry is then loaded into the
                        ' editor.
                        If itmb.Tag = myDF Then
                            becboTemplates.EditValue = itmb

                        End If
                    Next
                    If becboTemplates.EditValue Is Nothing Then
                        becboTemplates.EditValue = cboTemplates.Items(0)
                    End If
                    s = becboTemplates.EditValue
                    LoadTheRTF(s.Tag)
                    btnMakeMulti.Enabled = False
                    becboTemplates.Enabled = True
                End If
                Exit Sub
            End If
            ' A plain name such as "Invoice" maps to the folder TheReportsFolder\Invoice. A newly
            ' created folder is empty, so the editor starts with a new document.
            If UCase(pth) <> "NONE" Then
                If Not Directory.Exists(TheReportsFolder & "\" & pth) Then
                    Directory.CreateDirectory(TheReportsFolder & "\" & pth)
                    ReportSubFolder = TheReportsFolder & "\" & pth
                    rtfTemplate.CreateNewDocument()
                    cboTemplates.Enabled = False
                Else
                    ReportSubFolder = TheReportsFolder & "\" & pth
                End If
                Dim mydir As DirectoryInfo
                mydir = New DirectoryInfo(TheReportsFolder & "\" & pth)
                Dim fi As FileInfo
                Dim mfiles() As FileInfo = mydir.GetFiles("*.*")
                ' Files found in the folder make the report multi-template. The selector is
                ' enabled, conversion is disabled, and the first file is selected but not loaded
                ' here.
                If mfiles.Length > 0 Then
                    For Each fi In mfiles
                        s = New cboValuItem
                        s.Text = fi.Name
                        s.Tag = fi.FullName
                        cboTemplates.Items.Add(s)
                    Next
                    btnMakeMulti.Enabled = False
                    becboTemplates.Enabled = True
                    If cboTemplates.Items.Count > 0 Then
                        becboTemplates.EditValue = cboTemplates.Items(0)
                    End If
                Else
                    rtfTemplate.CreateNewDocument()
                    cboTemplates.Enabled = False
                End If
            Else
                rtfTemplate.CreateNewDocument()
                becboTemplates.Enabled = False
            End If
GetOut:
            Exit Sub
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in FillTemplateCombo", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Hides every criteria editor and clears its choices and text, so the criteria setup can show
    ''' only the ones a report needs.
    ''' </summary>
    Private Sub HideOpts()
        Try
Start:
            bedtpFD.Visibility = BarItemVisibility.Never
            bedtpSD.Visibility = BarItemVisibility.Never
            becboOpt1.Visibility = BarItemVisibility.Never
            cboOpt1.Items.Clear()
            becboOpt2.Visibility = BarItemVisibility.Never
            cboOpt2.Items.Clear()
            beTxtOpt.Visibility = BarItemVisibility.Never
            beTxtOpt.EditValue = ""
GetOut:
            Exit Sub
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in HideOpts", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when every definition's template is present: a file for .rtf/.docx names,
    ''' a folder otherwise. It returns False when any is missing, and also on error.
    ''' </summary>
    Private Function AreThereFilesMissing(ByVal rps As List(Of ctxCore.Models.ctxReportDef)) As Boolean
        Try
Start:
            Dim ThePath As String = ""
            Dim IsFile As Boolean = True
            Dim IsGood As Boolean = True
            For Each rep As ctxCore.Models.ctxReportDef In rps
                ThePath = TheReportsFolder & "\" & rep.ReportFileName
                IsFile = False
                If InStr(UCase(ThePath), ".RTF") > 0 Then
                    IsFile = True
                End If
                If InStr(UCase(ThePath), ".DOCX") > 0 Then
                    IsFile = True
                End If

                If IsFile Then
                    If Not File.Exists(ThePath) Then IsGood = False
                Else
                    If Not Directory.Exists(ThePath) Then IsGood = False
                End If
            Next
            AreThereFilesMissing = IsGood
GetOut:
            Exit Function
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in CheckForMissingFiles", MsgBoxStyle.ApplicationModal, "valroLia Error")
            AreThereFilesMissing = False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when a template is missing, stopping at the first one found. It also returns
    ''' False when no project name is set or on error.
    ''' </summary>
    Private Function CheckFilesExist(ByVal rps As List(Of ctxCore.Models.ctxReportDef)) As Boolean
        Try
Start:
            If String.IsNullOrEmpty(CentralApp.ProjectName) Then
                CheckFilesExist = False
                GoTo GetOutNow
            End If
            Dim ThePath As String = ""
            Dim IsFile As Boolean = True
            For Each rep As ctxCore.Models.ctxReportDef In rps
                ThePath = TheReportsFolder & "\" & rep.ReportFileName
                IsFile = False
                If InStr(UCase(ThePath), ".RTF") > 0 Then
                    IsFile = True
                End If
                If InStr(UCase(ThePath), ".DOCX") > 0 Then
                    IsFile = True
                End If

                If IsFile Then
                    If Not File.Exists(ThePath) Then
                        ' AnyFilesMissing is only ever set to True here. When nothing is missing,
                        ' the result is the flag's earlier value, so a True from an earlier call
                        ' carries forward.
                        AnyFilesMissing = True
                        CheckFilesExist = AnyFilesMissing
                        GoTo GetOutNow
                    End If

                Else
                    If Not Directory.Exists(ThePath) Then
                        AnyFilesMissing = True
                        CheckFilesExist = AnyFilesMissing
                        GoTo GetOutNow
                    End If
                End If
            Next
            CheckFilesExist = AnyFilesMissing
GetOutNow:
        Catch ex As Exception
            MsgBox(ex.Message & " in CheckFilesExist")
            CheckFilesExist = False
        End Try
    End Function
    ''' <summary>
    ''' Fills the report dropdown with the non-sub-reports and makes the first one current. It then
    ''' loads its template folder or file, criteria, first template and sub-report definitions.
    ''' isLoading stays True until Finally, and EndUpdate there always runs.
    ''' </summary>
    Private Sub LoadV3Menu()
        'Routine used to load the report selection dropdown
        Try
Start:
            isLoading = True
            cboReports.BeginUpdate()
            cboReports.Items.Clear()

            If v3Reps.Reports IsNot Nothing Then
                ' The result is discarded. The call matters for setting AnyFilesMissing, which
                ' WriteLetterV3Async checks before an automatic run.
                CheckFilesExist(v3Reps.Reports)
                For Each dr As ctxCore.Models.ctxReportDef In v3Reps.Reports
                    If Not dr.IsSubReport Then
                        Dim it As New cboValuItem
                        it.Text = dr.ReportName
                        it.Tag = dr
                        cboReports.Items.Add(it)
                    End If
                Next
                ' If every definition is a sub-report, Items(0) throws, and the handler shows an
                ' error box.
                becboReports.EditValue = cboReports.Items(0)
                CurrentDefv3 = becboReports.EditValue.Tag
                Me.Text = becboReports.EditValue.Text
                FillTemplateCombo(CurrentDefv3.ReportFileName)
                ReportIndex = 0
                SetCriteria()
                Dim myi As cboValuItem = Nothing
                ' Loads the first template entry into the editor, whichever entry
                ' FillTemplateCombo selected.
                If cboTemplates.Items.Count > 0 Then
                    myi = cboTemplates.Items(0)
                    LoadTheRTF(myi.Tag)
                    SubReportDefs = v3Reps.GetMySubReports(CurrentDefv3.ReportName)
                End If
            Else
                Me.Text = "No Reports Loaded"
                ReportIndex = 0
            End If
GetOut:
            Exit Sub
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadV3Menu", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            cboReports.EndUpdate()
            isLoading = False
        End Try
    End Sub


    ''' <summary>
    ''' Runs its steps on the caller's thread. With MakeModal, ShowDialog blocks until the form
    ''' closes. When au is supplied, its record, user, dates and email replace the form's values. In
    ''' AutoMode the report runs before the form is shown, but only if LoadV3Menu found no missing
    ''' templates.
    ''' </summary>
    Public Sub WriteLetterV3Async(ByVal repMnu As ctxCore.Models.ctxReportMenuItem, ByVal MakeModal As Boolean, Optional au As AutoCriteria = Nothing)
        'Routine used to set up new letter
Start:
        Try
            isV3 = True
            isLoading = True 'Flag the initialization process as Loading
            v3Reps = repMnu
            ' Definitions and templates are both resolved from the application's templates path.
            TheReportsFolder = CentralApp.TemplatesPath
            ReportDefPath = CentralApp.TemplatesPath
            bedtpFD.EditValue = Now.Date
            ' The start date is the first day of the previous month. Year and month come from the
            ' same shifted date, so in January it gives December of the prior year.
            bedtpSD.EditValue = New Date(DateAdd(DateInterval.Month, -1, Now.Date).Year, DateAdd(DateInterval.Month, -1, Now.Date).Month, 1)
            HideOpts()

            ' Must run before the auto-run checks below, because it selects CurrentDefv3 and sets
            ' AnyFilesMissing.
            LoadV3Menu()
            If au Is Nothing Then
                If AutoMode Then
                    ' With no criteria supplied, auto criteria are built from the form's current
                    ' record, user and email fields.
                    MyAutoCriteria = New AutoCriteria
                    MyAutoCriteria.RecId = RecId
                    MyAutoCriteria.UserId = UserId
                    MyAutoCriteria.EmailAddress = UserEmailAddress

                    If Not AnyFilesMissing Then
                        RunTheReport(1)
                    End If
                End If
            Else
                RecId = au.RecId
                UserId = au.UserId
                bedtpFD.EditValue = au.FinishDate
                bedtpSD.EditValue = au.StartDate
                MyAutoCriteria = au
                UserEmailAddress = au.EmailAddress
                beTxtOpt.Visibility = BarItemVisibility.Never
                If AutoMode Then
                    If Not AnyFilesMissing Then
                        RunTheReport(1)
                    End If
                End If
            End If
            ' A Nothing email address throws on Length here, and the handler catches it before the
            ' form is shown.
            If UserEmailAddress.Length > 0 Then
                btnEmailLetter.Visibility = BarItemVisibility.Always
            Else
                btnEmailLetter.Visibility = BarItemVisibility.Never
            End If
            XtraTabControl1.SelectedTabPage = tabResults
            If MakeModal Then
                Me.ShowDialog()
            Else
                Me.Show()
            End If
GetOut:
            Exit Sub

        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in WriteLetter", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the form for manual editing with no template folder. The edit button is clicked before
    ''' ShowDialog in the modal case, because ShowDialog does not return until the form closes. In
    ''' the modeless case it is clicked after Show. Exceptions are swallowed without a message.
    ''' </summary>
    Public Sub ShowNewLetter(ByVal MakeModal As Boolean)
        'Routine used to set up new letter
        Try
Start:
            AutoMode = False
            TheReportsFolder = ""
            bedtpFD.EditValue = Now.Date
            bedtpSD.EditValue = New Date(DateAdd(DateInterval.Month, -1, Now.Date).Year, DateAdd(DateInterval.Month, -1, Now.Date).Month, 1)
            If MakeModal = True Then
                btnEdit.PerformClick()
                Me.ShowDialog()
            Else
                Me.Show()
                btnEdit.PerformClick()
            End If
GetOut:
            Exit Sub

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Switches all email list, editor, subject, delete and send controls together, so they always
    ''' share one enabled state.
    ''' </summary>
    Private Sub ManageEmailOptions(ByVal enable As Boolean)
        'Used to show or hide the email controls
        Try
Start:
            lstEmails.Enabled = enable
            rtfEmail.Enabled = enable
            txtSubject.Enabled = enable
            btnEmailDeleteCurrent.Enabled = enable
            btnEmailDeleteSelected.Enabled = enable
            btnEmailSendAll.Enabled = enable
            btnEmailSendSelected.Enabled = enable
            btnEmailSendCurrent.Enabled = enable

GetOut:
            Exit Sub
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in ManageEmailOptions", MsgBoxStyle.ApplicationModal, "valroLia Error")

        End Try
    End Sub
    ''' <summary>
    ''' The progress bar and tab control are both docked to fill the form, so the z-order decides
    ''' which one the user sees.
    ''' </summary>
    Private Sub ShowBusy(ByVal ShowIt As Boolean)
        'Used to show or hide the progress bar and move it to the top
        Try
Start:
            If ShowIt Then
                progWait.Visible = True
                progWait.BringToFront()
                XtraTabControl1.SendToBack()
            Else
                progWait.Visible = False
                progWait.SendToBack()
                XtraTabControl1.BringToFront()
            End If
GetOut:
            Exit Sub
        Catch ex As Exception
            Call ctErrorBox(ex.Message, MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' One-time form setup. The busy indicator covers the form while controls are configured, and
    ''' Finally removes it even when setup fails.
    ''' </summary>
    Private Sub SetMeUP()
        Try
Start:
            XtraTabControl1.Dock = DockStyle.Fill
            progWait.Dock = DockStyle.Fill
            ShowBusy(True)

            ' Template download stays enabled only when the DiagMode user setting equals "YES",
            ' compared case-insensitively.
            If UCase(CentralApp.Manager.GetUserSettingValue(ctxConstants.ctxUserSettingTypes.DiagMode)) <> "YES" Then
                btnDownloadTemplates.Enabled = False
            End If

            ManageEmailOptions(False)
            btnEdit.Visibility = BarItemVisibility.Never
            btnMergeToReview.Enabled = True
            ' Both merge actions need email to be enabled for the application. Review merging is
            ' re-enabled first, so only this check turns it off.
            If Not CentralApp.EmailEnabled Then
                btnMergeToReview.Enabled = False
                btnMergeToEmail.Enabled = False

            End If
            XtraTabControl1.SelectedTabPage = tabResults
GetOut:
            Exit Sub

        Catch ex As Exception
            Call ctErrorBox(ex.Message & "In SetMeUP", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try

    End Sub

#End Region


End Class
