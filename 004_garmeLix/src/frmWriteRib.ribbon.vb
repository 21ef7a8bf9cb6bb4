' Downloads files from cloud storage and builds a mail-merged email for each data row, with the
' methods sharing state on the form. DownloadSpecificFile does not show an error when the cloud
' reports a file as not found. Instead it adds the name to missingFiles and sets AnyFilesMissing.
' PrepareEmail sets up the shared bulk emailer for either MS365 or SMTP from user settings.
' MergeToEmail calls PrepareEmail only while bulk is still Nothing, and otherwise just clears the
' messages queued last time. It then merges one template record per row, builds a MailMessage with
' HTML and plain-text bodies, and starts the background worker once at least one message is
' queued.
Imports System.Net.Mail
Imports System.Threading.Tasks
Imports DevExpress.Office.Utils
Imports DevExpress.XtraPrinting
Imports galretiaCore.GalretiaModels
Imports galretiaReportingCore

Partial Public Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Returns pth whenever no exception is thrown, even when the cloud download reports failure.
    ''' It returns "" only on an exception. The folder downloaded is chosen by nme, not by pth.
    ''' </summary>
    Private Async Function DownloadSpecificDirectory(pth As String, nme As String) As Task(Of String)
        Dim myReturn As String

        Try
            PrepareCloudStorage()
            ' When the download fails, only the first recorded cloud error is shown.
            If Await Cloud.DownloadFolderFiles(nme) = False Then
                ctMsgBox(Cloud.MyErrors(0), MsgBoxStyle.ApplicationModal, "valroLia")
            End If
            myReturn = pth
        Catch ex As Exception
            MsgBox($"{ex.Message } in DownloadSpecificFile")
            myReturn = ""
        End Try

        Return myReturn
    End Function
    ''' <summary>
    ''' Only the file-name part of pth is requested, so "C:\data\a.pdf" asks the cloud for "a.pdf".
    ''' The method returns pth unless an exception is thrown.
    ''' </summary>
    Private Async Function DownloadSpecificFile(pth As String) As Task(Of String)
        Dim myReturn As String
        Try

            Dim myItem = New IO.FileInfo(pth)

            PrepareCloudStorage()

            If Await Cloud.DownloadSpecificFile(myItem.Name) = False Then
                ' A "File not found" result is collected rather than shown, so a run of downloads
                ' can continue and report every missing name afterwards. The missingFiles list is
                ' created the first time it is needed.
                If Cloud.InfoMessage = "File not found" Then
                    AnyFilesMissing = True
                    If missingFiles Is Nothing Then missingFiles = New List(Of String)
                    missingFiles.Add(myItem.Name)
                    Cloud.MyErrors = Nothing
                Else
                    ctMsgBox(Cloud.MyErrors(0), MsgBoxStyle.ApplicationModal, "valroLia")
                    Cloud.MyErrors = Nothing
                End If
            End If
            ' Clears any errors still counted so that they do not carry over into the next cloud
            ' call.
            If Cloud.ctErrorCount > 0 Then Cloud.MyErrors = Nothing


            myReturn = pth

        Catch ex As Exception
            MsgBox($"{ex.Message } In DownloadSpecificFile")
            myReturn = ""
        End Try
        Return myReturn
    End Function

    ''' <summary>
    ''' Returns 2 when set up for MS365 and 1 for SMTP. It returns 0 when the Office connection
    ''' fails or an exception is thrown, since myReply starts at 0. After an exception, bulk is set
    ''' back to Nothing so the next merge builds it again.
    ''' </summary>
    Private Async Function PrepareEmail() As Task(Of Integer)
        Dim myReply As Integer
        Try
            Dim mt As String = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.emailType)

            ' The setting is compared without regard to case. Any value other than MS365 is used
            ' as the SMTP host name.
            Select Case UCase(mt)

                Case "MS365"
                    If Await CentralApp.ConfigOfficeMan Then
                        bulk = New BulkEmailer(CentralApp.OfficeMan)
                        bulk.CopyToAddress = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.copyAddress)
                        bulk.DefFromAddress = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.fromAddress)
                        bulk.ReplyToName = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.ReplyTo)
                        ' The shared mailbox is used only when the setting reads "yes", in any
                        ' letter case.
                        If CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.saveSharedMail).ToLower = "yes" Then bulk.SharedMailbox = True
                        bulk.UseMS365 = True
                        btnSaveToSentItems.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                        btnSaveToSentItems.Down = True
                        myReply = 2
                    Else
                        ctMsgBox("Something went wrong with your office connection", MsgBoxStyle.ApplicationModal, "valroLia")
                        myReply = 0
                    End If


                Case Else 'SMTP
                    bulk = New BulkEmailer
                    bulk.EmailHost = mt
                    bulk.EmailPort = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.emailPort)
                    bulk.DefFromAddress = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.fromAddress)
                    bulk.CopyToAddress = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.copyAddress)
                    bulk.EmailUserName = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.emailAccount)
                    ' The stored key setting is decrypted to produce the SMTP password.
                    Dim key As String = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.emailKey)
                    Dim enc As New galretiaEncryptor
                    bulk.EmailPassword = enc.DecryptString(key)

                    ' For SMTP, save-to-sent-items is hidden and switched off, so the worker later
                    ' receives False.
                    btnSaveToSentItems.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                    btnSaveToSentItems.Down = False
                    myReply = 1
            End Select

        Catch ex As Exception
            bulk = Nothing
            MsgBox($"{ex.Message } in PrepareEmail")
        End Try
        Return myReply
    End Function

    Private Async Sub MergeToEmail()

        Try

            ManageEmailOptions(False)
            ' Nothing is merged or sent when the working table is absent from the dataset.
            If v3DataSet.Tables(CurrentDefv3.WorkingTableName) Is Nothing Then Exit Sub

            UpdateTemplate()

            Dim fromAddress As New MailAddress(CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.fromAddress))
            Dim reportName As String = CurrentDefv3.ReportName
            ' bulk is reused across calls. Only its Mails list is cleared, so messages from an
            ' earlier run are not sent again.
            If bulk Is Nothing Then
                If Await PrepareEmail() = 0 Then Exit Sub
            Else
                bulk.Mails = Nothing
            End If

            If bulk.UseMS365 Then
                lbOfficeAccount.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                Dim s = Await CentralApp.OfficeMan.GetUsersName
                ' An empty user name means no MS365 session, and the merge stops before any
                ' message is built.
                If Not String.IsNullOrWhiteSpace(s) Then lbOfficeAccount.Caption = s Else ctMsgBox("You are not currently connected to your MS365 account", MsgBoxStyle.ApplicationModal, "valroLia") : Exit Sub

            End If

            For i As Integer = 0 To v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count - 1
                Dim row As DataRow = v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows(i)
                If IsDBNull(row("Email")) Then Continue For
                If Len(row("Email")) <= 4 Then Continue For

                ' A non-null Subject column overrides the subject for this row only. reportName is
                ' reset on every row, so one row's subject never carries over to the next.
                If row.Table.Columns.Contains("Subject") AndAlso Not IsDBNull(row("Subject")) Then
                    reportName = CStr(row("Subject"))
                Else
                    reportName = CurrentDefv3.ReportName
                End If

                ' Merge data
                Dim myoptions As DevExpress.XtraRichEdit.API.Native.MailMergeOptions
                myoptions = rtfTemplate.Document.CreateMailMergeOptions
                myoptions.MergeMode = DevExpress.XtraRichEdit.API.Native.MergeMode.NewSection
                ' Setting both indexes to i merges only the current row, giving one document per
                ' recipient.
                myoptions.FirstRecordIndex = i
                myoptions.LastRecordIndex = i
                rtfTemplate.Document.MailMerge(myoptions, rtfResults.Document)

                Dim mailMessage As New MailMessage
                mailMessage.From = fromAddress
                Dim toAddress As MailAddress
                ' An address the MailAddress constructor refuses skips this row only.
                Try
                    If row.Table.Columns.Contains("EmailName") Then
                        If Not IsDBNull(row("EmailName")) Then
                            toAddress = New MailAddress(CStr(row("Email")), CStr(row("EmailName")))
                        Else
                            toAddress = New MailAddress(CStr(row("Email")))
                        End If
                    Else
                        toAddress = New MailAddress(CStr(row("Email")))
                    End If
                Catch ex As FormatException
                    Continue For
                End Try
                ' The address passed the MailAddress constructor here, so this row's message is
                ' always built.
                mailMessage.To.Add(toAddress)
                mailMessage.Subject = reportName

                ' Set mail message body in HTML
                ' An HTML body must be set before any attachments are added.
                Dim exporter As RichEditMailMessageExporter = New RichEditMailMessageExporter(rtfResults, mailMessage)
                exporter.Export()

                ' Set mail message body in plain text
                Dim plainView As AlternateView = AlternateView.CreateAlternateViewFromString(rtfResults.Text, Nothing, System.Net.Mime.MediaTypeNames.Text.Plain)
                mailMessage.AlternateViews.Add(plainView)

                If bulk.Mails Is Nothing Then bulk.Mails = New List(Of MailMessage)
                bulk.Mails.Add(mailMessage)
            Next

            ' The background worker starts only when at least one message was queued. Otherwise
            ' the user is told that nothing was sent.
            If bulk.MessageCount > 0 Then
                WaitForm = New frmWait
                Me.Cursor = Cursors.AppStarting
                WaitForm.Owner = Me
                WaitForm.Show()

                ' The save-to-sent-items button state is passed to the worker as its argument.
                bw.RunWorkerAsync(argument:=btnSaveToSentItems.Down)
            Else
                ctMsgBox("No emails where sent", MsgBoxStyle.ApplicationModal, "valroLia")
            End If

        Catch ex As Exception
            MsgBox($"{ex.Message } in MergeToEmail")
        End Try
    End Sub


End Class
