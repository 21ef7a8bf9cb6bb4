' Fills document variables in two rich-edit controls from tables in the form's dataset, downloads
' missing report templates in the background, loads a template when the combo selection changes,
' and records a confirmed report run in the database. Both CalculateDocumentVariable handlers work
' the same way. A variable named after a dataset table becomes a mail-merged subreport built from
' the template that GetSubReportPathFromDef returns. TOTAL, RECORDCOUNT, FIRSTVALUE, LASTVALUE and
' @-prefixed names return single values. The download starts from Shown or the download button
' through bwTemplates: DoWork fetches and then counts what is still absent, and RunWorkerCompleted
' reports the outcome and refills the template combo.
Imports DevExpress.BonusSkins
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon.ViewInfo
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.TextEditController
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.XtraRichEdit.Export
Imports DevExpress.XtraRichEdit.Fields
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraRichEdit.Model.History
Imports DevExpress.XtraSpellChecker.Parser
Imports Intuit.Ipp.Core.Configuration
Imports ctxCore.Models.Services
Imports ctxCore.Models.Repositories.Secured.Compliance
Imports ctxCore.Models.Repositories.Secured.Customers
Imports ctxCore.Models.Repositories
Imports System.IO

Partial Public Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Shared by every branch of both variable handlers and replaced on each calculation, so it
    ''' only ever holds the last filter applied.
    ''' </summary>
    Dim dv As DataView
    ''' <summary>
    ''' When this is non-null after the worker finishes, each entry is listed in the completion
    ''' message and the field is then reset to Nothing.
    ''' </summary>
    Dim missingFiles As List(Of String)

    ''' <summary>
    ''' Arguments follow one layout: Arguments(0) is the value to match and Arguments(1) the column
    ''' to match it in. Arguments(2) is the break option in the table branch and the table name in
    ''' the others. Arguments(3) is the column to read. The merged output goes into a fresh
    ''' RichEditControl on each call, so separate subreports never share a target document.
    ''' </summary>
    Private Sub rtfSub_CalculateDocumentVariable(sender As Object, e As CalculateDocumentVariableEventArgs) Handles rtfSub.CalculateDocumentVariable
        Try
            ' Looking up a table by name gives Nothing when the dataset has no such table, which
            ' sends the variable to the scalar branches below.
            If Me.v3DataSet.Tables(e.VariableName) IsNot Nothing Then

                Dim newRTF As DevExpress.XtraRichEdit.RichEditControl
                newRTF = New DevExpress.XtraRichEdit.RichEditControl()

                ' Accepted options are BEFORE, AFTER and BOTH in any case. A missing third
                ' argument or any other text means no page break.
                Dim breakInfo As String = "NONE"
                If e.Arguments.Count > 2 Then
                    breakInfo = UCase(e.Arguments(2).Value)
                End If

                dv = New DataView
                dv.Table = Me.v3DataSet.Tables(e.VariableName)
                ' The filter is built as "column = value", e.g. column CustID and value 42 give
                ' "CustID = 42", so a text value must arrive already quoted to compare as a
                ' string.
                dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                ' With no matching rows the field renders as empty text and no template file is
                ' opened.
                If dv.ToTable.Rows.Count < 1 Then
                    e.Value = ""
                    e.Handled = True
                    Return
                End If

                ' from jan 24 we need to get an updated subreport for 2 years time
                ' we will try and find it from the Def file

                Dim SubReportFullPath As String = GetSubReportPathFromDef(e.VariableName)

                ' The template is loaded into a document server with no UI. The options that
                ' follow merge every filtered row, one record per new paragraph.
                Dim server As New RichEditDocumentServer()
                server.LoadDocument(SubReportFullPath)

                Dim mailMergeOptions As MailMergeOptions = server.CreateMailMergeOptions()
                mailMergeOptions.MergeMode = MergeMode.NewParagraph
                mailMergeOptions.DataSource = dv.ToTable
                mailMergeOptions.FirstRecordIndex = 0
                ' The index is zero-based and inclusive, e.g. 3 filtered rows merge records 0
                ' through 2.
                mailMergeOptions.LastRecordIndex = dv.ToTable.Rows.Count - 1

                ' The merge writes into newRTF's document, so the server can be disposed straight
                ' after.
                server.Document.MailMerge(mailMergeOptions, newRTF.Document)
                server.Dispose()

                If breakInfo = "BEFORE" Or breakInfo = "BOTH" Then
                    ' Setting the break on the first paragraph makes the whole subreport start on
                    ' a new page.
                    newRTF.Document.Paragraphs(0).PageBreakBefore = True
                End If

                If breakInfo = "AFTER" Or breakInfo = "BOTH" Then
                    ' A section appended at the end pushes whatever follows the field past a
                    ' section break.
                    newRTF.Document.AppendSection()
                End If

                ' Returning a Document rather than text inserts its full content in place of the
                ' field.
                e.Value = newRTF.Document
                e.Handled = True
                Return

            Else
                ' TOTAL sums column Arguments(3) over the rows of table Arguments(2) that match
                ' the filter.
                If e.VariableName.ToUpper = "TOTAL" Then
                    Dim ReadTable As String = e.Arguments(2).Value

                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    If dv.ToTable.Rows.Count < 1 Then
                        ' With no rows the total is the text "0" rather than a number.
                        e.Value = "0"
                        e.Handled = True
                        Return
                    End If

                    ' Each cell is converted to Double as it is added, e.g. cells 10.5 and 4 give
                    ' 14.5. A cell that cannot convert raises an exception, which the Catch
                    ' reports.
                    Dim grandTotal As Double = 0
                    For Each row As DataRow In dv.ToTable.Rows
                        grandTotal += row.Item(e.Arguments(3).Value)
                    Next row

                    e.Value = grandTotal
                    e.Handled = True
                    Return
                End If

                If e.VariableName.ToUpper = "RECORDCOUNT" Then
                    Dim ReadTable As String = e.Arguments(2).Value

                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    ' The count is 0 when nothing matches, so this branch needs no empty check.
                    e.Value = dv.ToTable.Rows.Count
                    e.Handled = True
                    Return
                End If

                If e.VariableName.ToUpper = "FIRSTVALUE" Then
                    Dim ReadTable As String = e.Arguments(2).Value

                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    ' With no Sort set on the view, the first row is the first match in the
                    ' table's own row order.
                    If Not dv.ToTable Is Nothing AndAlso dv.ToTable.Rows.Count > 0 Then
                        e.Value = dv.ToTable.Rows(0).Item(e.Arguments(3).Value)
                        e.Handled = True
                    Else
                        e.Value = ""
                        e.Handled = True
                    End If
                    Return
                End If

                If e.VariableName.ToUpper = "LASTVALUE" Then
                    Dim ReadTable As String = e.Arguments(2).Value

                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    If Not dv.ToTable Is Nothing AndAlso dv.ToTable.Rows.Count > 0 Then
                        ' The last match in table order, e.g. with 3 matching rows the row at
                        ' index 2.
                        e.Value = dv.ToTable.Rows(dv.ToTable.Rows.Count - 1).Item(e.Arguments(3).Value)
                        e.Handled = True
                    Else
                        e.Value = ""
                        e.Handled = True
                    End If
                    Return
                End If

                ' Names starting with @ are resolved by GetParamValueForDocVar from the
                ' upper-cased name and the first argument, or an empty string when there are no
                ' arguments. A name that matches no branch leaves Handled False, so the control's
                ' default handling applies.
                If Mid(e.VariableName.ToUpper, 1, 1) = "@" Then
                    If e.Arguments.Count > 0 Then
                        e.Value = GetParamValueForDocVar(e.VariableName.ToUpper, e.Arguments(0).Value)
                    Else
                        e.Value = GetParamValueForDocVar(e.VariableName.ToUpper, "")
                    End If
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            ' Whatever Value and Handled held before the exception stay as they were.
            ctErrorBox(ex.Message & " in CalculateChildSubReport", vbApplicationModal, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Same layout and branches as rtfSub_CalculateDocumentVariable. Here the merge target is
    ''' rtfSub's document, which is reused, so each call overwrites what the previous subreport left
    ''' there.
    ''' </summary>
    Private Sub rtfResults_CalculateDocumentVariable(sender As Object, e As CalculateDocumentVariableEventArgs) Handles rtfResults.CalculateDocumentVariable
        Try
            If Me.v3DataSet.Tables(e.VariableName) IsNot Nothing Then

                Dim breakInfo As String = "NONE"
                If e.Arguments.Count > 2 Then
                    breakInfo = UCase(e.Arguments(2).Value)
                End If

                dv = New DataView
                dv.Table = Me.v3DataSet.Tables(e.VariableName)
                dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                If dv.ToTable.Rows.Count < 1 Then
                    e.Value = ""
                    e.Handled = True
                    Return
                End If

                Dim SubReportFullPath As String = GetSubReportPathFromDef(e.VariableName)

                Dim server As New RichEditDocumentServer()

                server.LoadDocument(SubReportFullPath)

                Dim mailMergeOptions As MailMergeOptions = server.CreateMailMergeOptions()

                mailMergeOptions.MergeMode = MergeMode.NewParagraph
                mailMergeOptions.DataSource = dv.ToTable
                mailMergeOptions.FirstRecordIndex = 0
                mailMergeOptions.LastRecordIndex = dv.ToTable.Rows.Count - 1

                server.Document.MailMerge(mailMergeOptions, rtfSub.Document)
                server.Dispose()

                If breakInfo = "BEFORE" Or breakInfo = "BOTH" Then
                    rtfSub.Document.Paragraphs(0).PageBreakBefore = True
                End If

                If breakInfo = "AFTER" Or breakInfo = "BOTH" Then
                    rtfSub.Document.AppendSection()
                End If

                ' Keeps the subreport's own formatting instead of letting it take on the
                ' formatting at the field's position.
                e.PreserveInsertedContentFormatting = True
                e.Value = rtfSub.Document
                e.Handled = True
                Return

            Else

                ' Sums Arguments(3) over the matching rows of table Arguments(2), as in the rtfSub
                ' handler.
                If e.VariableName.ToUpper = "TOTAL" Then
                    Dim ReadTable As String = e.Arguments(2).Value

                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    If dv.ToTable.Rows.Count < 1 Then
                        e.Value = "0"
                        e.Handled = True
                        Return
                    End If

                    Dim grandTotal As Double = 0
                    For Each row As DataRow In dv.ToTable.Rows
                        grandTotal += row.Item(e.Arguments(3).Value)
                    Next row

                    e.Value = grandTotal
                    e.Handled = True
                    Return
                End If

                ' Counts the matching rows of table Arguments(2); 0 when nothing matches.
                If e.VariableName.ToUpper = "RECORDCOUNT" Then
                    Dim ReadTable As String = e.Arguments(2).Value

                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    e.Value = dv.ToTable.Rows.Count
                    e.Handled = True
                    Return
                End If

                ' Returns column Arguments(3) of the first matching row, or empty text when there
                ' is none.
                If e.VariableName.ToUpper = "FIRSTVALUE" Then
                    Dim ReadTable As String = e.Arguments(2).Value

                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    If Not dv.ToTable Is Nothing AndAlso dv.ToTable.Rows.Count > 0 Then
                        e.Value = dv.ToTable.Rows(0).Item(e.Arguments(3).Value)
                        e.Handled = True
                    Else
                        e.Value = ""
                        e.Handled = True
                    End If
                    Return
                End If

                ' Returns column Arguments(3) of the last matching row, or empty text when there
                ' is none.
                If e.VariableName.ToUpper = "LASTVALUE" Then
                    Dim ReadTable As String = e.Arguments(2).Value


                    dv = New DataView
                    dv.Table = Me.v3DataSet.Tables(ReadTable)
                    dv.RowFilter = e.Arguments(1).Value & " = " & e.Arguments(0).Value

                    If Not dv.ToTable Is Nothing AndAlso dv.ToTable.Rows.Count > 0 Then
                        e.Value = dv.ToTable.Rows(dv.ToTable.Rows.Count - 1).Item(e.Arguments(3).Value)
                        e.Handled = True
                    Else
                        e.Value = ""
                        e.Handled = True
                    End If
                    Return
                End If

                ' Same @-parameter resolution as in the rtfSub handler.
                If Mid(e.VariableName.ToUpper, 1, 1) = "@" Then
                    If e.Arguments.Count > 0 Then
                        e.Value = GetParamValueForDocVar(e.VariableName.ToUpper, e.Arguments(0).Value)
                    Else
                        e.Value = GetParamValueForDocVar(e.VariableName.ToUpper, "")
                    End If
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in CalculateSubReport", vbApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub rtfResults_UnhandledException(sender As Object, e As RichEditUnhandledExceptionEventArgs) Handles rtfResults.UnhandledException
        ' Errors the control does not handle itself are shown as a message rather than ending the
        ' application.
        ctMsgBox(e.Exception.Message, vbApplicationModal, "valroLia")
    End Sub
    Private Sub lbReportName_ItemClick(sender As Object, e As ItemClickEventArgs) Handles lbReportName.ItemClick
    End Sub

    ''' <summary>
    ''' The work is done in two passes. The first fetches what is needed: names containing .RTF or
    ''' .DOCX are files and are downloaded only when absent, while every other name is a folder and
    ''' is downloaded on every run. The second pass decides success by checking what now exists.
    ''' </summary>
    Private Sub bwTemplates_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwTemplates.DoWork
        Try
            Dim FullPath As String = ""
            Dim IsFile As Boolean = True

            For Each ctr In v3Reps.Reports
                FullPath = TheReportsFolder & "\" & ctr.ReportFileName
                IsFile = False
                ' This is a case-insensitive substring test, so an extension anywhere in the name
                ' counts, e.g. "Sales.rtf.old" is treated as a file.
                If InStr(UCase(FullPath), ".RTF") > 0 Then IsFile = True
                If InStr(UCase(FullPath), ".DOCX") > 0 Then IsFile = True

                If IsFile Then
                    If Not File.Exists(FullPath) Then
                        ' Blocking on Result is acceptable only because this runs on the
                        ' worker thread. The returned path is ignored, and the second pass
                        ' below decides success.
                        Dim downloadResult As String = DownloadSpecificFile(FullPath).Result
                    End If
                Else
                    Dim downloadResult As String = DownloadSpecificDirectory(TheReportsFolder, ctr.ReportFileName).Result
                End If
            Next

            ' Nothing is trusted from the download calls; an item counts as missing only if it
            ' still does not exist on disk now.
            Dim missingCount As Integer = 0
            For Each ctr In v3Reps.Reports
                FullPath = TheReportsFolder & "\" & ctr.ReportFileName
                IsFile = False

                If InStr(UCase(FullPath), ".RTF") > 0 Then IsFile = True
                If InStr(UCase(FullPath), ".DOCX") > 0 Then IsFile = True

                If IsFile Then
                    If Not File.Exists(FullPath) Then missingCount += 1
                Else
                    If Not Directory.Exists(FullPath) Then missingCount += 1
                End If
            Next

            ' This only clears the flag; a nonzero count leaves it at its current value.
            If missingCount = 0 Then AnyFilesMissing = False

            ' The result is the number of items still missing, or -1 after an exception; the
            ' completion handler treats both alike as nonzero.
            e.Result = missingCount

        Catch ex As Exception
            MsgBox(ex.Message & " DownLoadTemplatesDoWork")
            e.Result = -1
        End Try
    End Sub

    Private Sub bwTemplates_RunWorkerCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs) Handles bwTemplates.RunWorkerCompleted
        Try

            ' Runs on the UI thread once DoWork ends, and first hides the busy indicator that was
            ' shown before the worker started.
            Me.ShowBusy(False)

            ' Any nonzero result means failure, whether a positive missing count or -1 from an
            ' exception.
            If e.Result <> 0 Then
                If missingFiles IsNot Nothing Then
                    Dim msg As String = "The following files were not found and could not be downloaded" & Chr(13) & Chr(10)
                    For Each ctr In missingFiles
                        msg = msg & ctr & Chr(13) & Chr(10)
                    Next

                    ctMsgBox(msg, vbApplicationModal, "valroLia")
                    missingFiles = Nothing
                Else
                    ctMsgBox("Something went wrong downloading your files - contact ixrolor for advice", vbApplicationModal, "valroLia")
                End If
            Else

                ctMsgBox("Your report templates have been downloaded", vbApplicationModal, "valroLia")
            End If

            ' The template list is rebuilt whatever the outcome, with the current definition's
            ' report file name passed in.
            FillTemplateCombo(CurrentDefv3.ReportFileName)
        Catch ex As Exception
            MsgBox(ex.Message & " in DownLoadTemplatesCompleted")
        End Try
    End Sub

    Private Sub frmWriteRib_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        Try

            ' The prompt appears only when templates were flagged missing. Cancel leaves the flag
            ' and the files as they are.
            If AnyFilesMissing Then
                If ctMsgBox("Some of your report templates are missing - would you like to download them now ?", MsgBoxStyle.OkCancel, "valroLia") =
               MsgBoxResult.Ok Then

                    Dim di As DirectoryInfo
                    ' The templates folder is created if it is absent. Its full path becomes the
                    ' worker's argument.
                    If Not Directory.Exists(CentralApp.TemplatesPath) Then
                        di = Directory.CreateDirectory(CentralApp.TemplatesPath)
                    Else
                        di = New DirectoryInfo(CentralApp.TemplatesPath)
                    End If

                    ShowBusy(True)
                    bwTemplates.RunWorkerAsync(di.FullName)

                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " in ctxWrite_Shown")
        End Try
    End Sub

    Private Sub btnDownloadTemplates_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnDownloadTemplates.ItemClick
        Try
            ' The download frmWriteRib_Shown offers, into the templates folder (created if missing).
            ShowBusy(True)
            ' RunWorkerAsync throws if the worker is still busy from an earlier start, and the
            ' Catch then shows that message.
            bwTemplates.RunWorkerAsync(Directory.CreateDirectory(CentralApp.TemplatesPath).FullName)
        Catch ex As Exception
            MsgBox(ex.Message & " in DownloadTemplatesClick")
        End Try
    End Sub

    Private Sub becboTemplates_EditValueChanged(sender As Object, e As EventArgs) Handles becboTemplates.EditValueChanged
        Try
            ' The selected item's Text becomes the window title, and its Tag is both the caption
            ' and the report file passed to LoadTheRTF.
            Dim Tname As cboValuItem = becboTemplates.EditValue
            If Tname IsNot Nothing Then
                Me.Text = Tname.Text
                lbReportName.Caption = Tname.Tag
                LoadTheRTF(Tname.Tag)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & "In SelecReportChange")
        End Try
    End Sub
    ''' <summary>
    ''' Asks the user to confirm a successful run and, if they agree, awaits the success procedure
    ''' against the current definition and its parameters. Because this is an Async Sub, callers
    ''' cannot await it, and exceptions after the await surface in this Catch. Each path clears
    ''' v3NeedToRunSuccess and unticks bcSucessSQL, so the confirmation is never asked twice for the
    ''' same run.
    ''' </summary>
    Private Async Sub SortAndRunSuccessSQL()

        Try

            If v3NeedToRunSuccess Then

                If ctMsgBox("Can you confirm that this report has been run or printed successfully, so that CTX can update the database accordingly ? - NOTE THIS CANNOT BE UNDONE",
                             vbYesNo, "valroLia") = vbYes Then

                    Dim CtxReportX As New ctxReportingCore.ctxReporting(CentralApp.MyDataFactory.ConStr)
                    Dim RandNum As Boolean = Await CtxReportX.RunCtxSuccessProc(CurrentDefv3, v3SuccessParams)

                    ' Reported errors take precedence: only the first is shown, and the False
                    ' result message appears only when there were none.
                    If CtxReportX.ctErrorCount > 0 Then
                        ctMsgBox(CtxReportX.MyErrors(0) & " in SortAndRunSuccess", vbApplicationModal, "valroLia")
                    Else
                        If Not RandNum Then ctMsgBox("Your confirmation failed for some reason - contact ixrolor for advice", vbApplicationModal, "valroLia")
                    End If

                    v3NeedToRunSuccess = False
                    v3SuccessParams = Nothing
                    bcSucessSQL.Checked = False
                Else
                    ' Declining discards the pending parameters, the same as a completed
                    ' confirmation.
                    v3NeedToRunSuccess = False
                    v3SuccessParams = Nothing
                    bcSucessSQL.Checked = False
                End If
            Else
                v3NeedToRunSuccess = False
                bcSucessSQL.Checked = False
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SortSuccessSQL", vbApplicationModal, "valroLia Error")
        End Try

    End Sub

End Class
