' Part of a ribbon form that merges report output into emails, manages the rich-text template
' behind the merge, and turns parameter codes into text for document variables. The two merge
' buttons check that a report definition with at least one report is loaded, then call
' RunTheReport with a mode number. Mails waiting for review sit in ReviewMails, shown one at a
' time in lstEmails. CurrentReviewMailIndex marks the mail whose subject and body are in the
' editors, so edits are written back before another mail is shown, sent or deleted. Sending turns
' the chosen mails into MailMessage objects in bulk.Mails, then hands the batch to the bw
' background worker.
Imports ctxBase
Imports Standard.Components
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Imports ctxCore.Models
Imports ctxCore.CtxModels.ctxConstants

Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Services
Imports DevExpress.XtraRichEdit.API.Native
Imports Standard.Models
Imports telriNex.Models



Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraSplashScreen

Imports System.Drawing.Printing
Imports System.Net.Mail
Imports System.Runtime.Serialization.Formatters.Binary

Imports System.IO
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.Exception
Imports Intuit.Ipp.QueryFilter
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.Controls

Partial Public Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Report menu item driving the merge; both merge buttons refuse to run unless its Reports list
    ''' exists and holds at least one entry.
    ''' </summary>
    Public v3Reps As ctxCore.Models.ctxReportMenuItem
    ''' <summary>
    ''' Record id returned as text when a document variable asks for the "ID" code.
    ''' </summary>
    Public RecId As Integer
    ''' <summary>
    ''' Sub-report definitions searched by working table name in GetSubReportPathFromDef.
    ''' </summary>
    Private SubReportDefs As List(Of ctxCore.Models.ctxReportDef)
    ''' <summary>
    ''' Template paths recorded for synchronising, created on first use and kept free of duplicates
    ''' by UploadTemplateFile.
    ''' </summary>
    Private FilesToSync As List(Of String)
    Private Sub btnMergeToEmail_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnMergeToEmail.ItemClick
        Try
            ' Runs before the report-definition checks, so it still runs when the merge is then
            ' refused. Only the Finally block below turns the busy indicator off, and it also runs
            ' on each Exit Sub.
            SortAndRunSuccessSQL()
            ShowBusy(True)
            If v3Reps Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports")
                Exit Sub
            End If
            If v3Reps.Reports Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports")
                Exit Sub
            End If
            If v3Reps.Reports.Count < 1 Then
                ctMsgBox("You must load a report definition to run the reports")
                Exit Sub
            End If
            ' Mode 2 is used by the direct-to-email merge; the review merge further down passes 3.
            RunTheReport(2)


        Catch ex As Exception
            ctErrorBox(ex.Message & " in MergeDirectToEmailClick")

        Finally
            Call ShowBusy(False)
        End Try
    End Sub
    Private Sub UploadTemplateFile(pth As String)
        Try

            ' The setting is upper-cased before comparing, so "yes", "Yes" and "YES" all enable
            ' syncing; any other value leaves the list untouched.
            Dim v As String = UCase(CentralApp.Manager.GetUserSettingValue(ctxUserSettingTypes.CtxSyncFilesToWeb))
            If v = "YES" Then
                ' With no project name the path is silently not recorded. btnSave_ItemClick makes
                ' the same check itself so it can warn the user.
                If String.IsNullOrEmpty(CentralApp.ProjectName) Then
                    Exit Sub
                End If
                If FilesToSync Is Nothing Then
                    FilesToSync = New List(Of String)
                End If
                ' Linear scan for an exact, case-sensitive match; a path already queued is not
                ' added a second time.
                If FilesToSync.Count > 0 Then
                    For Each f As String In FilesToSync
                        If f = pth Then
                            Exit Sub
                        End If
                    Next
                End If
                FilesToSync.Add(pth)
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in UploadTemplateFile")
        End Try
    End Sub
    Private Sub btnSave_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnSave.ItemClick
        Try
            ' An empty or missing current file name sends the user through Save As instead. After
            ' an import that name is cleared, so the first save of an imported template always
            ' prompts for a location.
            If Not System.IO.File.Exists(rtfTemplate.Options.DocumentSaveOptions.CurrentFileName) Then
                btnSaveTemplateAs.PerformClick()
            Else
                rtfTemplate.SaveDocument()
                Dim v As String = UCase(CentralApp.Manager.GetUserSettingValue(ctxUserSettingTypes.CtxSyncFilesToWeb))
                If v = "YES" Then
                    If String.IsNullOrEmpty(CentralApp.ProjectName) Then
                        ctMsgBox("Your CTX is not configured to allow you to synchronise your template files - contact ixrolor for advice")
                        Exit Sub
                    End If
                    ' Recorded only after SaveDocument has finished, so the queued path refers to
                    ' the file just written.
                    UploadTemplateFile(rtfTemplate.Options.DocumentSaveOptions.CurrentFileName)
                End If

            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in SaveTemplate")
        End Try
    End Sub
    Private Sub btnImportTemplate_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnImportTemplate.ItemClick
        Try

            rtfTemplate.LoadDocument()
            ' The loaded path is kept as DefaultFileName, and CurrentFileName is cleared. btnSave
            ' therefore cannot overwrite the imported file without going through Save As.
            rtfTemplate.Options.DocumentSaveOptions.DefaultFileName = rtfTemplate.Options.DocumentSaveOptions.CurrentFileName
            rtfTemplate.Options.DocumentSaveOptions.CurrentFileName = ""
        Catch ex As Exception
            ctErrorBox(ex.Message & "Import")
        End Try
    End Sub

    Private Sub btnSaveResults_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnSaveResults.ItemClick
        Try
            ' Save As is offered only when the results document has content. An empty result does
            ' nothing and raises no message.
            If rtfResults.Document IsNot Nothing Then
                If rtfResults.Document.Length > 0 Then
                    rtfResults.SaveDocumentAs()
                End If
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " In SaveResults")

        End Try
    End Sub

    Private Function GetSubReportPathFromDef(DataTableName As String) As String
        Try
            ' Matches on WorkingTableName with plain string equality, and the first match wins if
            ' several definitions share a table name. If SubReportDefs is Nothing the query
            ' throws, and the Catch turns that into "".
            Dim s = From k In SubReportDefs Where k.WorkingTableName = DataTableName
            If s.Count < 1 Then
                Return ""
            Else
                Dim r = s.First
                If r Is Nothing Then
                    Return ""
                Else
                    ' For example, with TheReportsFolder "C:\Reps" and ReportFileName "Inv.repx"
                    ' this returns "C:\Reps\Inv.repx"; no separator is stripped from either part.
                    Return TheReportsFolder & "\" & r.ReportFileName
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function GetParamValueForDocVar(p As String, fmt As String) As String
        Try
            ' Every "@" is removed, so "@SD" and "SD" resolve the same way.
            p = Replace(p, "@", "")
            Dim v As String = ""
            Select Case p
                ' Start date from bedtpSD. "DS" is an alias, and a blank fmt falls back to
                ' day/month/year with slashes. Only the date part of the edit value is formatted.
                Case "SD", "DS"
                    If fmt = "" Then
                        fmt = "dd/MM/yyyy"
                    End If
                    v = CDate(bedtpSD.EditValue.Date).ToString(fmt)
                ' Same as the start date, but read from bedtpFD, with "DF" as the alias.
                Case "FD", "DF"
                    If fmt = "" Then
                        fmt = "dd/MM/yyyy"
                    End If
                    v = CDate(bedtpFD.EditValue.Date).ToString(fmt)
                Case "DT"
                    If fmt = "" Then
                        fmt = "dd/MM/yyyy"
                    End If
                    ' "DT" uses whichever date editor has "DT" in its Tag, checking the start
                    ' editor first. The full edit value is formatted without .Date, so a fmt with
                    ' time fields shows the time as well.
                    If bedtpSD.Tag = p Then
                        v = CDate(bedtpSD.EditValue).ToString(fmt)
                    Else
                        v = CDate(bedtpFD.EditValue).ToString(fmt)
                    End If
                ' These codes read an AppCode from the option combo whose Tag equals the code, and
                ' fall back to becboOpt2 when becboOpt1's Tag differs. "CN" returns the code's
                ' ctIndex; every other code in this group returns ctCode.
                Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "CO", "RT"
                    Dim a As telriNex.Models.AppCode
                    If becboOpt1.Tag = p Then
                        a = becboOpt1.EditValue
                        If p = "CN" Then
                            v = a.ctIndex
                            Return v
                        End If
                    Else
                        a = becboOpt2.EditValue
                        If p = "CN" Then
                            v = a.ctIndex
                            Return v
                        End If
                    End If

                    v = a.ctCode
                Case "SE"
                    ' Here fmt is used as the setting key passed to GetSettingValV3, not as a
                    ' format string.
                    v = GetSettingValV3(fmt)
                Case "ID"
                    v = RecId
                ' "PP" assigns nothing, so it resolves to the empty string.
                Case "PP"

                Case "UD"
                    v = UserId

                Case Else
                    ' Any unrecognised code takes the free-text option's value. Any exception, for
                    ' example a Nothing combo value, makes the whole function return "".
                    v = beTxtOpt.EditValue
            End Select
            Return v
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Private Sub lstEmails_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstEmails.SelectedIndexChanged
        Try
            Dim m As ctxMailMessage
            If ReviewMails Is Nothing Then
                Exit Sub
            End If
            If ReviewMails.Count < 1 Then
                Exit Sub
            End If
            If lstEmails.Items.Count < 1 Then
                Exit Sub
            End If
            ' Writes the editor contents back into the mail shown until now, before loading the
            ' newly selected one. A value of -1 means no mail has been shown yet.
            If CurrentReviewMailIndex <> -1 Then
                m = ReviewMails(CurrentReviewMailIndex)
                m.Subject = txtSubject.Text
                m.Body = rtfEmail.RtfText
            End If

            ' Assumes list position i and ReviewMails(i) are the same mail; the send and delete
            ' handlers rely on the same pairing.
            m = ReviewMails(lstEmails.SelectedIndex)
            CurrentReviewMailIndex = lstEmails.SelectedIndex
            txtSubject.Text = m.Subject
            ' The editor is reset before the new RTF is assigned, so nothing from the previous
            ' mail carries over.
            rtfEmail.ResetText()
            rtfEmail.RtfText = m.Body
            rtfEmail.Refresh()
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SelectedEmailChange")

        End Try
    End Sub
    Private Sub btnMergeToReview_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnMergeToReview.ItemClick
        Try
            SortAndRunSuccessSQL()
            ShowBusy(True)
            If v3Reps Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports")
                Exit Sub
            End If
            If v3Reps.Reports Is Nothing Then
                ctMsgBox("You must load a report definition to run the reports")
                Exit Sub
            End If
            If v3Reps.Reports.Count < 1 Then
                ctMsgBox("You must load a report definition to run the reports")
                Exit Sub
            End If

            ' Mode 3 is used by the review merge, which fills the review list rather than sending
            ' straight away.
            RunTheReport(3)


        Catch ex As Exception
            ctErrorBox(ex.Message & " in MergeDirectToEmailClick")

        Finally
            Call ShowBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' All MailMessage objects are built here, before the background send starts. lst is taken
    ''' ByVal, so callers may discard ReviewMails right after the call. An exception part way
    ''' through aborts the whole batch before anything is queued for sending.
    ''' </summary>
    Private Async Sub BuildAndSendTheEmails(lst As List(Of ctxMailMessage))
        Try
            If lst Is Nothing Then
                Beep()
                Exit Sub
            End If
            If lst.Count < 1 Then
                Beep()
                Exit Sub
            End If
            If bulk Is Nothing Then
                ' As an Async Sub this returns to its caller at this Await, so callers carry on
                ' while bulk is being prepared. A result of 0 from PrepareEmail abandons the send.
                If Await PrepareEmail() = 0 Then Exit Sub
            Else
                ' An existing bulk object is reused, and its mail list is cleared so a previous
                ' batch is not sent again.
                bulk.Mails = Nothing
            End If

            Dim us As New System.Net.Mail.MailAddress(CentralApp.Manager.GetUserSettingValue(ctxUserSettingTypes.EmailAddress))

            For Each m As ctxMailMessage In lst
                Dim tto As MailMessage = New MailMessage()

                Dim mto As MailAddress
                ' A recipient address the MailAddress constructor refuses skips that message
                ' only; it is not queued and stays unsent.
                Try
                    If Not String.IsNullOrEmpty(m.DisplayName) Then
                        mto = New MailAddress(m.Address, m.DisplayName)
                    Else
                        mto = New MailAddress(m.Address)
                    End If
                Catch ex As FormatException
                    Continue For
                End Try
                tto.To.Add(mto)

                tto.Subject = m.Subject
                ' rtfSub is a shared scratch editor: each body is loaded into it in turn and
                ' exported into its own MailMessage.
                rtfSub.ResetText()
                rtfSub.RtfText = m.Body
                ' Messages built for Microsoft 365 use the 365 exporter only. The other path also
                ' adds a plain-text alternate view taken from the editor's text.
                If bulk.UseMS365 Then
                    Dim exporter As New RichEditMailMessageExporter365(rtfSub, tto)
                    exporter.Export()
                Else

                    Dim exporter As New RichEditMailMessageExporter(rtfSub, tto)
                    exporter.Export()
                    Dim av As AlternateView = AlternateView.CreateAlternateViewFromString(rtfSub.Text, Nothing, "text/plain")
                    tto.AlternateViews.Add(av)
                End If
                If bulk.Mails Is Nothing Then
                    bulk.Mails = New List(Of System.Net.Mail.MailMessage)
                End If
                bulk.Mails.Add(tto)
                ' Sent is set when the message is queued, before the background worker has sent
                ' anything. A later send failure does not reset it.
                m.Sent = True
            Next
            rtfSub.ResetText()

            ' If every recipient address was rejected, nothing is queued and the user is told that
            ' no emails were sent.
            If bulk.MessageCount > 0 Then
                WaitForm = New frmWait()
                WaitForm.Owner = Me
                WaitForm.Show()
                ' The Down state of the save-to-sent-items button is read here and passed as the
                ' worker's argument. Changing the button afterwards does not affect this batch.
                bw.RunWorkerAsync(btnSaveToSentItems.Down)
            Else
                ctMsgBox("No emails were selected or sent")

                Exit Sub
            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in BuildAndSendTheEmails")

        End Try
    End Sub


    Private Sub btnEmailSendAll_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnEmailSendAll.ItemClick
        Try
            If ReviewMails Is Nothing Then
                Beep()
                Exit Sub
            End If
            If ReviewMails.Count < 1 Then
                Beep()
                Exit Sub

            End If
            ' Edits in the editors are saved into the current mail first, so the batch sends what
            ' is on screen.
            If CurrentReviewMailIndex <> -1 Then
                ReviewMails(CurrentReviewMailIndex).Subject = txtSubject.Text
                ReviewMails(CurrentReviewMailIndex).Body = rtfEmail.RtfText
            End If
            Dim hasSent = False
            For i = 0 To ReviewMails.Count - 1
                If ReviewMails(i).Sent Then
                    hasSent = True
                    Exit For
                End If
            Next
            ' One confirmation covers the whole list when any mail already has Sent set. Answering
            ' anything but Yes cancels the send.
            If hasSent Then
                Dim a As Integer = ctMsgBox("Some of the emails have already been sent are you sure you want to resend them ?", MsgBoxStyle.YesNo)
                If a <> vbYes Then
                    Exit Sub
                End If
            End If
            BuildAndSendTheEmails(ReviewMails)
            ' Safe to drop the list here: the call holds its own reference to it.
            ' The review options are then closed.
            ReviewMails = Nothing
            ManageEmailOptions(False)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ReviewSendAll")

        End Try
    End Sub

    Private Sub btnEmailSendCurrent_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnEmailSendCurrent.ItemClick
        Try
            If lstEmails.SelectedItem Is Nothing Then
                Beep()
                Exit Sub
            End If
            If ReviewMails Is Nothing Then
                Beep()
                Exit Sub
            End If
            If ReviewMails.Count < 1 Then
                Beep()
                Exit Sub

            End If
            ' The confirmation names the recipient's DisplayName, which may be empty.
            If ReviewMails(lstEmails.SelectedIndex).Sent Then
                Dim m = $"The email to {ReviewMails(lstEmails.SelectedIndex).DisplayName} has already been sent are you sure you want to resend it ?"
                Dim a As Integer = ctMsgBox(m, MsgBoxStyle.YesNo)
                If a <> vbYes Then
                    Exit Sub
                End If
            End If
            Dim lst As New List(Of ctxMailMessage)
            ' The editors show the selected mail, so their contents are copied to it before
            ' sending. Unlike Send All, ReviewMails is kept, so the rest stay open for review.
            ReviewMails(lstEmails.SelectedIndex).Subject = txtSubject.Text
            ReviewMails(lstEmails.SelectedIndex).Body = rtfEmail.RtfText
            lst.Add(ReviewMails(lstEmails.SelectedIndex))
            BuildAndSendTheEmails(lst)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ReviewSendAll")

        End Try
    End Sub

    Private Sub btnEmailSendSelected_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnEmailSendSelected.ItemClick
        Try
            If lstEmails.CheckedItems Is Nothing Then
                Beep()
                Exit Sub
            End If
            If lstEmails.CheckedItems.Count < 1 Then
                Beep()
                Exit Sub
            End If
            If ReviewMails Is Nothing Then
                Beep()
                Exit Sub
            End If
            If ReviewMails.Count < 1 Then
                Beep()
                Exit Sub

            End If

            If CurrentReviewMailIndex <> -1 Then
                ReviewMails(CurrentReviewMailIndex).Subject = txtSubject.Text
                ReviewMails(CurrentReviewMailIndex).Body = rtfEmail.RtfText
            End If

            Dim hasSent = False
            For i = 0 To lstEmails.ItemCount - 1
                ' Only checked items count when looking for mails already sent.
                If lstEmails.Items(i).CheckState = CheckState.Checked AndAlso ReviewMails(i).Sent Then
                    hasSent = True
                    Exit For
                End If
            Next
            If hasSent Then
                Dim a As Integer = ctMsgBox("Some of the emails have already been sent are you sure you want to resend them ?", MsgBoxStyle.YesNo)
                If a <> vbYes Then
                    Exit Sub
                End If
            End If
            Dim lst As New List(Of ctxMailMessage)
            ' Gathers checked mails by list position. This relies on lstEmails and ReviewMails
            ' having the same order and length.
            For i = 0 To lstEmails.ItemCount - 1
                If lstEmails.Items(i).CheckState = CheckState.Checked Then
                    lst.Add(ReviewMails(i))
                End If
            Next
            BuildAndSendTheEmails(lst)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ReviewSendSelected")

        End Try
    End Sub

    Private Sub btnEmailDeleteSelected_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnEmailDeleteSelected.ItemClick
        Try
            If lstEmails.CheckedItems Is Nothing Then
                Beep()
                Exit Sub
            End If
            If lstEmails.CheckedItems.Count < 1 Then
                Beep()
                Exit Sub
            End If
            If ReviewMails Is Nothing Then
                Beep()
                Exit Sub
            End If
            If ReviewMails.Count < 1 Then
                Beep()
                Exit Sub

            End If
            ' Runs from the last item to the first, so each removal leaves the indexes of the
            ' items still to be visited unchanged.
            For i = lstEmails.ItemCount - 1 To 0 Step -1
                If lstEmails.Items(i).CheckState = CheckState.Checked Then
                    ' Remove takes out the first item in the list equal to ReviewMails(i).
                    ReviewMails.Remove(ReviewMails(i))
                End If
            Next
            ShowEmails()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ReviewDeleteSelected")

        End Try
    End Sub

    Private Sub btnEmailDeleteCurrent_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnEmailDeleteCurrent.ItemClick
        Try
            If lstEmails.SelectedItem Is Nothing Then
                Beep()
                Exit Sub
            End If
            If ReviewMails Is Nothing Then
                Beep()
                Exit Sub
            End If
            If ReviewMails.Count < 1 Then
                Beep()
                Exit Sub

            End If
            ' Removes by the selected list position, which again assumes the list and ReviewMails
            ' are in the same order.
            ReviewMails.RemoveAt(lstEmails.SelectedIndex)
            ShowEmails()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ReviewDeleteSelected")

        End Try
    End Sub

    Private Sub rtfResults_DocumentLoaded(sender As Object, e As EventArgs) Handles rtfResults.DocumentLoaded

    End Sub

    Private Sub rtfTemplate_DocumentLoaded(sender As Object, e As EventArgs) Handles rtfTemplate.DocumentLoaded

    End Sub

    ''' <summary>
    ''' The handler is subscribed but has no body, so the event arguments are left exactly as the
    ''' control raised them.
    ''' </summary>
    Private Sub rtfTemplate_UnhandledException(sender As Object, e As RichEditUnhandledExceptionEventArgs) Handles rtfTemplate.UnhandledException

    End Sub

    ''' <summary>
    ''' Subscribed with an empty body as well, so an invalid-format load is not reported here.
    ''' </summary>
    Private Sub rtfTemplate_InvalidFormatException(sender As Object, e As RichEditInvalidFormatExceptionEventArgs) Handles rtfTemplate.InvalidFormatException

    End Sub

End Class
