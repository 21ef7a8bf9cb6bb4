' Lets a user edit a mail-merge template, merge it against one table of a dataset, review the
' resulting emails and send them on a background worker. Templates are saved to disk by file
' extension and then uploaded. Loading a template either opens an existing file or offers to
' create and save a blank one. MergeToResults rebinds the template to the table named by
' CurrentDefv3 before merging, so v3DataSet and CurrentDefv3 must be set first. Sending runs in
' bw_DoWork on the shared bulk emailer, and bw_RunWorkerCompleted closes the wait form and reports
' the outcome from bulk.MessageCount.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Control
Imports ctxCore.Interfaces
Imports ctxDBS.pubCustomer
Imports nordaTec
Imports telriNex.Models
Imports dalneRio
Imports ctxCore.Models
Imports System.Collections.Concurrent

Partial Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents rtfTemplate As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents HomeRibbonPage1 As DevExpress.XtraRichEdit.UI.HomeRibbonPage
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabResults As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents InsertMergeFieldItem1 As DevExpress.XtraRichEdit.UI.InsertMergeFieldItem
    Friend WithEvents btnMergeToEmail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PopupMenu2 As DevExpress.XtraBars.PopupMenu
    Friend WithEvents bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents btnSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnImportTemplate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnSaveResults As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents rtfSub As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents tabEmail As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents rtfEmail As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents txtSubject As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnEmailSendSelected As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnEmailSendAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnEmailSendCurrent As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnEmailDeleteSelected As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnEmailDeleteCurrent As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage6 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup8 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents lstEmails As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents btnMergeToReview As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageCategory1 As DevExpress.XtraBars.Ribbon.RibbonPageCategory
    Friend WithEvents RibbonPageCategory2 As DevExpress.XtraBars.Ribbon.RibbonPageCategory
    Friend WithEvents btnDownloadTemplates As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bwTemplates As System.ComponentModel.BackgroundWorker
    Friend WithEvents progWait As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents btnSaveToSentItems As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lbOfficeAccount As DevExpress.XtraBars.BarStaticItem
#Region "Fields"
    ''' <summary>
    ''' ShowEmails creates this emailer through PrepareEmail when it is absent, bw_DoWork sends
    ''' through it, and bw_RunWorkerCompleted reads its MessageCount to choose the result message.
    ''' </summary>
    Dim bulk As BulkEmailer
    Dim WaitForm As frmWait
    Dim _UserId As Integer
    Dim ReviewMails As List(Of ctxMailMessage)
    Dim Cloud As ProjectCloudStorageAPI
    ''' <summary>
    ''' When True, LoadTheRTF returns at once, without loading a template or offering to create one.
    ''' </summary>
    Dim AnyFilesMissing As Boolean
    ''' <summary>
    ''' Its WorkingTableName selects which table of v3DataSet UpdateTemplate binds as the merge data
    ''' source.
    ''' </summary>
    Dim CurrentDefv3 As ctxReportDef
#End Region
    Property UserId As Integer
        Get
            Return _UserId
        End Get
        Set(ByVal value As Integer)
            _UserId = value
        End Set
    End Property
    Dim v3DataSet As DataSet
    Private Sub PrepareCloudStorage()
        Try
            ' The storage client is created on first use and reused on later calls.
            If Me.Cloud Is Nothing Then
                Me.Cloud = New ProjectCloudStorageAPI(CentralApp.ProjectName, CentralApp.GetAppHttpClient(), CentralApp.TemplatesPath)
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in PrepCloudStorage", vbApplicationModal, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fixed list of schedule types: Schedule is 0, Vehicle Diary is 1 and Vehicle Diary
    ''' (Runs) is 2. On error it shows a box and returns Nothing, so callers must allow for a
    ''' Nothing result.
    ''' </summary>
    Private Function RefreshScheduleTypes() As List(Of AppCode)
        Try
            Dim ac As New List(Of AppCode)
            Dim onec As New AppCode
            onec.ctCode = "Schedule"
            onec.Value = 0
            ac.Add(onec)
            onec = New AppCode
            onec.ctCode = "Vehicle Diary"
            onec.Value = 1
            ac.Add(onec)

            onec = New AppCode
            onec.ctCode = "Vehicle Diary (Runs)"
            onec.Value = 2
            ac.Add(onec)
            Return ac
        Catch ex As Exception
            ctErrorBox(ex.Message & "In  RefeshSchedtypes", vbApplicationModal, "valroLia Error")
            Return Nothing
        End Try
    End Function

    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles bw.DoWork
        Try
            Dim sendTask As Task(Of Integer)
            ' The argument passed to RunWorkerAsync is used only on the Microsoft 365 path; the
            ' other path always passes False.
            If bulk.UseMS365 Then
                sendTask = bulk.SendTheMails(CBool(e.Argument))
            Else
                sendTask = bulk.SendTheMails(False)
            End If
            ' Reading Result blocks this worker thread until the send task ends, so
            ' RunWorkerCompleted fires only after sending is done. A task failure is raised here
            ' and shown by the catch. The returned count is not used.
            Dim sentResult As Integer = sendTask.Result
        Catch ex As Exception
            ctErrorBox(ex.Message & " SendMails", vbApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        Try
            If WaitForm IsNot Nothing Then
                WaitForm.Close()
                WaitForm = Nothing
            End If
            ' A MessageCount of zero after sending is reported as success; any other value reports
            ' that not all mails were sent.
            If bulk.MessageCount = 0 Then
                ctMsgBox("Your emails were sent", vbApplicationModal, "valroLia")
            Else
                ctMsgBox("NOT all your emails were sent", vbApplicationModal, "valroLia")
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " SendMails", vbApplicationModal, "valroLia Error")
        Finally
            ' The cursor is restored in Finally, so it resets even when the result box throws.
            Me.Cursor = Me.DefaultCursor
        End Try
    End Sub

    Private Sub SaveTemplateFile(ByVal pth As String)
        Try

            ' Mid from Len-3 takes the last four characters, so "a.rtf" gives ".RTF" and "b.docx"
            ' gives "DOCX", while "c.doc" gives ".DOC" and falls to Case Else.
            Select Case UCase(Mid(pth, Len(pth) - 3))
                Case ".RTF"
                    rtfTemplate.SaveDocument(pth, DocumentFormat.Rtf)
                Case "DOCX"
                    rtfTemplate.SaveDocument(pth, DocumentFormat.OpenXml)
                Case Else
                    Exit Sub
            End Select
            ' The upload and caption update run only after one of the cases above saved the file.
            UploadTemplateFile(pth)
            lbReportName.Caption = pth

        Catch ex As Exception
            ctErrorBox(ex.Message & " in     SaveTemplateFile", vbApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub MergeToResults()
        Try
            ' The data source is bound first, so the merge runs against the current working table.
            UpdateTemplate()
            Dim mergeDoc As DevExpress.XtraRichEdit.API.Native.MailMergeOptions
            mergeDoc = rtfTemplate.Document.CreateMailMergeOptions
            ' In NewSection mode, each data record's copy of the template goes into its own
            ' section of rtfResults.
            mergeDoc.MergeMode = DevExpress.XtraRichEdit.API.Native.MergeMode.NewSection
            rtfTemplate.Document.MailMerge(mergeDoc, rtfResults.Document)
            XtraTabControl1.SelectedTabPage = Me.tabResults
            RibbonControl.SelectedPage = HomeRibbonPage1
        Catch ex As Exception
            ctErrorBox(ex.Message & "In  MergeToResults", vbApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub UpdateTemplate()
        Try
            ' If the named table is absent, the template keeps its previous data source and the
            ' merge-field item keeps its previous state.
            If Not v3DataSet.Tables(CurrentDefv3.WorkingTableName) Is Nothing Then
                rtfTemplate.Options.MailMerge.DataSource = v3DataSet.Tables(CurrentDefv3.WorkingTableName)
                InsertMergeFieldItem1.Enabled = True
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in  UpdateTemplate", vbApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub LoadTheRTF(ByVal pth As String)
        Try
            If AnyFilesMissing = True Then Exit Sub

            If Not IO.File.Exists(pth) Then

                ' Choosing Cancel leaves the editor content and the caption unchanged.
                If ctMsgBox("The template file doesn't exist ! Would you like to create it ?", vbOKCancel, "valroLia") = MsgBoxResult.Ok Then
                    rtfTemplate.CreateNewDocument(False)
                    ' SaveTemplateFile writes and uploads the blank document only for .rtf or
                    ' .docx paths, but the caption is set to the path either way.
                    SaveTemplateFile(pth)
                    lbReportName.Caption = pth
                Else
                    Exit Sub
                End If

            Else
                ' If the first load returns False, the same path is tried once more, and the
                ' result of that second try is not checked.
                If Not rtfTemplate.LoadDocument(pth) Then
                    rtfTemplate.LoadDocument(pth)
                End If
                Dim fil As New IO.FileInfo(pth)
                lbReportName.Caption = pth

            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & "In LoadTheRTF", vbApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub ShowEmails()
        Try
            ' -1 marks that no email is current until the list selection below picks one.
            CurrentReviewMailIndex = -1
            ManageEmailOptions(True)
            Me.lstEmails.Items.Clear()
            ' With no review mails, the subject and body are cleared and the email options are
            ' switched off again after being switched on above.
            If ReviewMails.Count < 1 Then

                txtSubject.Text = ""
                rtfEmail.ResetText()
                ManageEmailOptions(False)
            End If
            ' An existing emailer is reused, but its previous Mails are dropped.
            If Me.bulk Is Nothing Then
                PrepareEmail()
            Else
                bulk.Mails = Nothing
            End If
            For Each ml As ctxMailMessage In ReviewMails
                ' Entries are added in ReviewMails order, so a list index matches the position of
                ' the same mail in ReviewMails.
                lstEmails.Items.Add(String.Format("{0}({1})", ml.DisplayName, ml.Address))
            Next

            ' Selecting the first entry makes it the mail shown for review.
            lstEmails.SelectedIndex = 0
            Me.XtraTabControl1.SelectedTabPage = Me.tabEmail
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ShowEmails", vbApplicationModal, "valroLia Error")
        End Try

    End Sub
End Class
