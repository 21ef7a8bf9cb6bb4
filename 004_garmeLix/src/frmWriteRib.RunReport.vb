' Runs a stored report definition and routes its rows to one of several outputs on this rich-edit
' ribbon form. RunTheReport fills each parameter from the ribbon's date, combo and text editors
' according to its short parameter name. It then runs the main definition plus any sub-report
' definitions and keeps copies of their tables in v3DataSet. Depending on the mode it was asked
' for, it refreshes the template or calls one of three merge routines, and arms the
' success-procedure state for the merge modes. MergeToEmailReview reads that dataset row by row
' and merges the template one record at a time into a list of messages for review.
Imports ctxCore
Imports ctxCore.CtxModels
Imports ctxCore.Models
Imports telriNex.Models
Imports ctxReportingCore
Imports System.Data.SqlClient
Imports DevExpress.XtraBars
Imports DevExpress.XtraRichEdit.Layout
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit
Imports C = ctxCore.CtxModels.ctxConstants
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.Exception
Imports Intuit.Ipp.Security
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports telriNex

Partial Public Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Builds one message per row that has a usable address and collects them in ReviewMails to be
    ''' shown rather than sent; as an Async Sub it cannot be awaited by callers, and any error ends
    ''' in a message box.
    ''' </summary>
    Async Private Sub MergeToEmailReview()
        Try

            ManageEmailOptions(False)
            ' Leaves quietly when no run has produced the working table, since RunTheReport only
            ' creates v3DataSet after a non-null result.
            If v3DataSet.Tables(CurrentDefv3.WorkingTableName) Is Nothing Then Exit Sub
            Dim result As Integer

            UpdateTemplate()
            Dim rowEmail As DataRow
            Dim EmailOptions As MailMergeOptions
            Dim UserEmailAddress As String = CentralApp.Manager.GetUserSettingValue(C.ctxUserSettingTypes.UserSenderAddress)
            ' The report name is the default subject; a row's non-null Subject column replaces it,
            ' and because Subj is never reset that subject carries over to later rows whose
            ' Subject is null.
            Dim Subj As String = CurrentDefv3.ReportName
            ' Cleared here and only created when the first message is added, so Nothing afterwards
            ' means no row qualified.
            ReviewMails = Nothing
            ' Without a bulk object, PrepareEmail is awaited, and a result of 2 reveals the Office
            ' account label and fills it with the account name when one comes back; otherwise the
            ' bulk's earlier mail list is dropped.
            If bulk Is Nothing Then
                result = Await PrepareEmail()
                If result = 2 Then
                    lbOfficeAccount.Visibility = BarItemVisibility.Always
                    Dim accountN As String = Await CentralApp.OfficeMan.GetUsersName
                    If Not String.IsNullOrWhiteSpace(accountN) Then
                        lbOfficeAccount.Caption = accountN
                    End If
                End If
            Else
                bulk.Mails = Nothing

            End If


            For iRow = 0 To v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows.Count - 1
                rowEmail = v3DataSet.Tables(CurrentDefv3.WorkingTableName).Rows(iRow)

                If Not IsDBNull(rowEmail("Email")) AndAlso Len(rowEmail("Email")) > 4 Then
                    If rowEmail.Table.Columns.Contains("Subject") Then
                        If Not IsDBNull(rowEmail("Subject")) Then
                            Subj = rowEmail("Subject")
                        End If
                    End If


                    ' First and last record index are both iRow, so each merge covers only the
                    ' current row's record.
                    EmailOptions = rtfTemplate.Document.CreateMailMergeOptions
                    EmailOptions.MergeMode = MergeMode.NewSection
                    EmailOptions.FirstRecordIndex = iRow
                    EmailOptions.LastRecordIndex = iRow

                    ' The merged output lands in rtfResults, whose RTF text becomes the message
                    ' body below.
                    rtfTemplate.Document.MailMerge(EmailOptions, rtfResults.Document)
                    Dim msg As ctxMailMessage = New ctxMailMessage
                    msg.From = UserEmailAddress
                    ' The address is set in every branch; the display name is added only when an
                    ' EmailName column exists and holds a value.
                    If rowEmail.Table.Columns.Contains("EmailName") Then
                        If Not IsDBNull(rowEmail("EmailName")) Then
                            msg.Address = rowEmail("Email")
                            msg.DisplayName = rowEmail("EmailName")
                        Else
                            msg.Address = rowEmail("Email")
                        End If
                    Else
                        msg.Address = rowEmail("Email")
                    End If
                    msg.Subject = Subj
                    msg.Body = rtfResults.RtfText
                    If ReviewMails Is Nothing Then ReviewMails = New List(Of ctxMailMessage)
                    ReviewMails.Add(msg)

                End If


            Next
            ' A list that was never created and an empty list both lead to the same notice;
            ' ShowEmails runs only with at least one message.
            If ReviewMails Is Nothing Then
                ctMsgBox("No emails where created", MsgBoxStyle.ApplicationModal, "valroLia")
            Else
                If ReviewMails.Count > 0 Then
                    ShowEmails()
                Else
                    ctMsgBox("No emails where created", MsgBoxStyle.ApplicationModal, "valroLia")
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message & " in MergeToEmail")
        End Try

    End Sub

    ''' <summary>
    ''' ForResults picks the output: 0 refreshes the template, 1 merges to results, 2 merges to
    ''' email, 3 builds review emails; any other value only loads the data.
    ''' </summary>
    Private Async Sub RunTheReport(ForResults As Integer)
        Try
            rtfResults.ResetText()
            If v3Reps Is Nothing Then Exit Sub
            If v3Reps.Reports.Count < 1 Then Exit Sub
            ' Success state and the previous dataset are cleared before anything runs, so an
            ' aborted or empty run leaves no stale rows and no armed success procedure.
            v3NeedToRunSuccess = False
            v3SuccessParams = Nothing
            bcSucessSQL.Checked = False

            v3DataSet = Nothing
            For Each par As ctxParam In v3Params
                Select Case par.ParamName
                    Case "SD", "DS"
                        ' Start and finish dates pass only the date part, so any time in the
                        ' editors is dropped.
                        par.ParamValue = bedtpSD.EditValue.Date
                    Case "FD", "DF"
                        par.ParamValue = bedtpFD.EditValue.Date
                    Case "DT"
                        Dim dateTouse As Date
                        ' DT takes the full value, time included, from the date editor whose Tag
                        ' matches the name, otherwise from the finish-date editor.
                        If bedtpSD.Tag = par.ParamName Then
                            dateTouse = bedtpSD.EditValue
                        Else
                            dateTouse = bedtpFD.EditValue
                        End If
                        par.ParamValue = dateTouse
                    ' The first option combo is used when its Tag matches the parameter name,
                    ' otherwise the second; CN takes the item's ctIndex, and the others convert by
                    ' ParamType, so a type outside the listed ones leaves ParamValue unchanged.
                    Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "RT"
                        Dim appCodeObject As AppCode
                        If becboOpt1.Tag = par.ParamName Then
                            appCodeObject = becboOpt1.EditValue
                            If par.ParamName = "CN" Then
                                par.ParamValue = appCodeObject.ctIndex
                                Continue For
                            End If
                        Else
                            appCodeObject = becboOpt2.EditValue
                            If par.ParamName = "CN" Then
                                par.ParamValue = appCodeObject.ctIndex
                                Continue For
                            End If
                        End If
                        Select Case par.ParamType
                            Case "bigint", "int"
                                par.ParamValue = CInt(appCodeObject.Value)
                            Case "varchar(50)"
                                par.ParamValue = appCodeObject.ctCode


                        End Select

                    Case "CO"
                        Dim appCodeObject As AppCode
                        If becboOpt1.Tag = par.ParamName Then
                            appCodeObject = becboOpt1.EditValue
                        Else
                            appCodeObject = becboOpt2.EditValue
                        End If
                        par.ParamValue = appCodeObject.ctCode
                    Case "CI"
                        Dim appCodeObject As AppCode
                        If becboOpt1.Tag = par.ParamName Then
                            appCodeObject = becboOpt1.EditValue
                        Else
                            appCodeObject = becboOpt2.EditValue
                        End If
                        par.ParamValue = CInt(appCodeObject.Value)
                    Case "SE"
                        par.ParamValue = GetSettingValV3(par.CodeType)
                    Case "ID"
                        ' With no auto criteria the ID must be typed and numeric, or the run stops
                        ' before any query; with criteria the stored RecId is used and the text
                        ' box is hidden.
                        If MyAutoCriteria Is Nothing Then
                            If IsNumeric(beTxtOpt.EditValue) Then
                                RecId = CInt(beTxtOpt.EditValue)
                            Else
                                ctMsgBox("You must enter a valid ID to view this report", MsgBoxStyle.ApplicationModal, "valroLia")
                                RecId = 0
                                Exit Sub
                            End If

                            par.ParamValue = RecId
                        Else
                            par.ParamValue = RecId
                            beTxtOpt.Visibility = BarItemVisibility.Never

                        End If


                    ' ND is passed as a Double and NR/NS as Integers; a non-numeric entry aborts
                    ' the run.
                    Case "NR", "NS", "ND"
                        If IsNumeric(beTxtOpt.EditValue) Then
                            If par.ParamName = "ND" Then
                                par.ParamValue = CDbl(beTxtOpt.EditValue)
                            Else
                                par.ParamValue = CInt(beTxtOpt.EditValue)
                            End If
                        Else
                            ctMsgBox("You must enter a number to view this report", MsgBoxStyle.ApplicationModal, "valroLia")
                            par.ParamValue = 0
                            Exit Sub
                        End If
                    Case "PP"

                    Case "UD"
                        ' As for ID, the typed value is used unless criteria passed in hid the box.
                        If MyAutoCriteria Is Nothing Then
                            par.ParamValue = beTxtOpt.EditValue
                        Else
                            par.ParamValue = UserId
                        End If
                    ' Any unlisted parameter name takes the text box value as entered.
                    Case Else
                        par.ParamValue = beTxtOpt.EditValue

                End Select
            Next
            ' Only the first reported error is shown, and processing continues with whatever table
            ' came back.
            Dim ctxRep As New ctxReporting(CentralApp.MyDataFactory.ConStr)
            Dim resultTable As DataTable = Await ctxRep.RunCtxReport(CurrentDefv3, v3Params)
            If ctxRep.ctErrorCount > 0 Then
                ctMsgBox(ctxRep.MyErrors(0), MsgBoxStyle.ApplicationModal, "valroLia")
            End If

            If resultTable Is Nothing = False Then
                v3DataSet = New DataSet
                ' Tables are added as copies because a DataTable can belong to only one DataSet;
                ' sub-report tables follow the main one in order, run with the same parameters,
                ' and null results are skipped.
                v3DataSet.Tables.Add(resultTable.Copy)
                Dim recordsLoaded As Integer = resultTable.Rows.Count
                If Not SubReportDefs Is Nothing Then
                    For Each defsub In SubReportDefs
                        Dim result As DataTable = Await ctxRep.RunCtxReport(defsub, v3Params)
                        If result IsNot Nothing Then
                            v3DataSet.Tables.Add(result.Copy)
                        End If

                    Next


                End If
                ' The count comes from the main table only, e.g. 12 rows give "12 Records Loaded"
                ' whatever the sub-reports return.
                If recordsLoaded > 0 Then
                    lbRecordCount.Caption = CStr(recordsLoaded) & " Records Loaded"
                    Select Case ForResults
                        Case 0
                            UpdateTemplate()
                        Case 1
                            MergeToResults()
                            ' The success procedure is armed only when its name is non-empty,
                            ' keeping the parameters used so it can run later and ticking the
                            ' ribbon check.
                            If CurrentDefv3.SuccessProcName.Length > 0 Then
                                v3SuccessParams = v3Params
                                v3NeedToRunSuccess = True
                                bcSucessSQL.Checked = True
                            End If
                        Case 2
                            MergeToEmail()
                            If CurrentDefv3.SuccessProcName.Length > 0 Then
                                v3SuccessParams = v3Params
                                v3NeedToRunSuccess = True
                                bcSucessSQL.Checked = True
                            End If
                        Case 3
                            ' MergeToEmailReview is an Async Sub, so the success state below is
                            ' set once it first yields, not after its messages are built.
                            MergeToEmailReview()
                            If CurrentDefv3.SuccessProcName.Length > 0 Then
                                v3SuccessParams = v3Params
                                v3NeedToRunSuccess = True
                                bcSucessSQL.Checked = True
                            End If
                    End Select
                Else
                    ' A null result and an empty result show the same captions.
                    lbCurrentRecord.Caption = "No Current Record"
                    lbRecordCount.Caption = "No Records Loaded"
                End If
            Else
                lbCurrentRecord.Caption = "No Current Record"
                lbRecordCount.Caption = "No Records Loaded"
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in  RunTheReport", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

End Class
