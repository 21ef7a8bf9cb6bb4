' Turns rows of the working table v3TempData into invoice line objects sorted by invoice group,
' then numbers the invoices held in Ins and assigns them to a batch for each company. It also
' records each company's generated batch in LastBatches for the batch picker, and drives printing
' and the options menu from report definitions. The print buttons' Tag properties carry the report
' lists from LoadInvoicePrintMenus to PrintInvoices, so menus must be loaded before printing.
' SetInvBatchAndNo must run before AddGennedToBatches, which reads the Batch values it writes.
#Region "Imports"

Imports System.ComponentModel

Imports ctxCore.Models
Imports ctxCore

Imports DevExpress.XtraEditors.Repository

Imports dalneRio.DBData
Imports dalneRio.Models

Imports ctxReportingCore.Base.Models
Imports ctxReportingCore.Base
Imports ctxReportingCore.Base.Classes

Imports DevExpress.XtraEditors
#End Region 'Imports


Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "      Form Variables"

#End Region '      Form Variables

#Region "      Release 3 Build Invoices"
    ''' <summary>
    ''' Maps one DataRow to a new InvoiceLine. Columns wrapped in Columns.Contains are optional,
    ''' while the rest are read directly. A DBNull value becomes 0 for numbers, "" for text, Now for
    ''' dates and 1 for Quantity. Any exception shows an error box and returns Nothing.
    ''' </summary>
    Private Function BuildLineFromDataRow(ByRef rw As DataRow) As InvoiceLine
        Try
            Dim L As InvoiceLine = Nothing
            ' A Nothing row yields Nothing, which BuildTheLines skips.
            If rw Is Nothing Then Return L
            L = New InvoiceLine

            With rw
                If .Table.Columns.Contains("InvoiceKey") Then
                    If IsDBNull(.Item("InvoiceKey")) = False Then L.InvoiceKey = .Item("InvoiceKey") Else L.InvoiceKey = 0
                End If
                If .Table.Columns.Contains("UserId") Then
                    If IsDBNull(.Item("UserId")) = False Then L.UserId = .Item("UserId") Else L.UserId = 0
                End If
                If .Table.Columns.Contains("LineId") Then
                    If IsDBNull(.Item("LineId")) = False Then L.LineId = .Item("LineId") Else L.LineId = 0
                End If
                If .Table.Columns.Contains("InvoiceNumber") Then
                    If IsDBNull(.Item("InvoiceNumber")) = False Then L.InvoiceNumber = .Item("InvoiceNumber") Else L.InvoiceNumber = 0
                End If
                If .Table.Columns.Contains("LastEdit") Then
                    If IsDBNull(.Item("LastEdit")) = False Then L.LastEdit = .Item("LastEdit") Else L.LastEdit = Now
                End If
                If .Table.Columns.Contains("ctStatus") Then
                    If IsDBNull(.Item("ctStatus")) = False Then L.ctStatus = .Item("ctStatus") Else L.ctStatus = 0
                End If
                ' These columns have no Contains check, so the row's table must carry them. If one
                ' is missing, the lookup throws and the catch turns the whole row into Nothing.
                If IsDBNull(.Item("Details")) = False Then L.Details = .Item("Details") Else L.Details = ""
                If IsDBNull(.Item("AccRef")) = False Then L.AccRef = .Item("AccRef") Else L.AccRef = ""
                If IsDBNull(.Item("Net")) = False Then L.Net = .Item("Net") Else L.Net = 0
                If IsDBNull(.Item("VAT")) = False Then L.VAT = .Item("VAT") Else L.VAT = 0
                If IsDBNull(.Item("Gross")) = False Then L.Gross = .Item("Gross") Else L.Gross = 0
                If IsDBNull(.Item("Nominal")) = False Then L.Nominal = .Item("Nominal") Else L.Nominal = ""
                If IsDBNull(.Item("Department")) = False Then L.Department = .Item("Department") Else L.Department = ""
                If IsDBNull(.Item("Objective")) = False Then L.Objective = .Item("Objective") Else L.Objective = ""
                If IsDBNull(.Item("Subjective")) = False Then L.Subjective = .Item("Subjective") Else L.Subjective = ""
                If IsDBNull(.Item("VATRate")) = False Then L.VATRate = .Item("VATRate") Else L.VATRate = 0
                If IsDBNull(.Item("VATDesc")) = False Then L.VATDesc = .Item("VATDesc") Else L.VATDesc = ""
                If IsDBNull(.Item("ExternalLink1")) = False Then L.ExternalLink1 = .Item("ExternalLink1") Else L.ExternalLink1 = 0
                If IsDBNull(.Item("ExternalLink2")) = False Then L.ExternalLink2 = .Item("ExternalLink2") Else L.ExternalLink2 = 0
                If IsDBNull(.Item("ExternalLink3")) = False Then L.ExternalLink3 = .Item("ExternalLink3") Else L.ExternalLink3 = 0
                If IsDBNull(.Item("CompanyId")) = False Then L.CompanyId = .Item("CompanyId") Else L.CompanyId = 0
                If IsDBNull(.Item("LineDate")) = False Then L.LineDate = .Item("LineDate") Else L.LineDate = Now
                If .Table.Columns.Contains("ctLineType") Then
                    If IsDBNull(.Item("ctLineType")) = False Then L.ctLineType = .Item("ctLineType") Else L.ctLineType = ""
                End If
                If .Table.Columns.Contains("LineType") Then
                    If IsDBNull(.Item("LineType")) = False Then L.LineType = .Item("LineType") Else L.LineType = 0
                End If
                If .Table.Columns.Contains("Quantity") Then
                    ' Quantity defaults to 1 rather than 0 when the value is null.
                    If IsDBNull(.Item("Quantity")) = False Then L.Quantity = .Item("Quantity") Else L.Quantity = 1
                End If
                ' ItemStatus writes the same ctStatus field as the ctStatus column. Because it is
                ' read later it wins when both columns exist, and a null ItemStatus resets
                ' ctStatus to 0.
                If .Table.Columns.Contains("ItemStatus") Then
                    If IsDBNull(.Item("ItemStatus")) = False Then L.ctStatus = .Item("ItemStatus") Else L.ctStatus = 0
                End If
                If .Table.Columns.Contains("CustName") Then
                    If IsDBNull(.Item("CustName")) = False Then L.CustName = .Item("CustName") Else L.CustName = ""
                End If
                ' UserName is only a fallback and fills CustName just when CustName came out
                ' empty.
                If .Table.Columns.Contains("UserName") Then
                    If IsDBNull(.Item("UserName")) = False Then
                        If L.CustName.Length < 1 Then
                            L.CustName = .Item("UserName")
                        End If
                    End If
                End If
                ' OrderNumber and CustomerOrderNumber get no default on null, so they keep
                ' whatever value a new InvoiceLine starts with.
                If .Table.Columns.Contains("OrderNumber") Then
                    If IsDBNull(.Item("OrderNumber")) = False Then L.OrderNumber = .Item("OrderNumber")
                End If
                If .Table.Columns.Contains("CustomerOrderNumber") Then
                    If IsDBNull(.Item("CustomerOrderNumber")) = False Then L.CustomerOrderNumber = .Item("CustomerOrderNumber")
                End If
                ' InvoiceGroup falls back to AccRef when the column is absent, null or empty. For
                ' example, a group of "" with AccRef "ABC01" gives "ABC01", so ungrouped lines
                ' sort and group by account reference.
                If .Table.Columns.Contains("InvoiceGroup") Then
                    If IsDBNull(.Item("InvoiceGroup")) = False Then
                        L.InvoiceGroup = .Item("InvoiceGroup")
                        If L.InvoiceGroup.Length < 1 Then L.InvoiceGroup = L.AccRef
                    Else
                        L.InvoiceGroup = L.AccRef
                    End If
                Else
                    L.InvoiceGroup = L.AccRef
                End If
                ' Every line built here is flagged as new.
                L.ThisIsNew = True
            End With

            Return L
        Catch ex As Exception
            ctErrorBox(ex.Message & " in BuildLineFromData", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds every row of v3TempData. All branches of the LineId test call the same builder, so
    ''' LineId does not change the outcome. Rows that fail are dropped, and the result is sorted by
    ''' InvoiceGroup. On an exception the caller gets Nothing rather than a partial list.
    ''' </summary>
    Private Function BuildTheLines() As InvoiceLines
        Try

            Dim L As Integer
            Dim Lines As New InvoiceLines
            Dim AddLine As InvoiceLine

            For L = 0 To v3TempData.Rows.Count - 1
                If v3TempData.Columns.Contains("LineId") = True Then
                    If IsDBNull(v3TempData.Rows(L)("LineId")) Then
                        AddLine = BuildLineFromDataRow(v3TempData.Rows(L))
                    Else
                        If v3TempData.Rows(L)("LineId") > 0 Then
                            AddLine = BuildLineFromDataRow(v3TempData.Rows(L))
                        Else
                            AddLine = BuildLineFromDataRow(v3TempData.Rows(L))
                        End If
                    End If
                Else
                    AddLine = BuildLineFromDataRow(v3TempData.Rows(L))
                End If
                If AddLine IsNot Nothing Then Lines.Lines.Add(AddLine)
            Next

            ' LINQ OrderBy is stable, so lines sharing a group keep their table order.
            Lines.Lines = Lines.Lines.OrderBy(Function(x) x.InvoiceGroup).ToList


            Return Lines
        Catch ex As Exception
            ctErrorBox(ex.Message & " in  BuildTheLines", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the user setting for SettNo, or "" after showing an error.
    ''' </summary>
    Private Function GetSettingValV3(SettNo As Integer) As String
        Try

            Return CentralApp.Manager.GetUserSettingValue(SettNo)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetSettingVal", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Numbers every invoice in Ins that belongs to company c and places it in one batch. The batch
    ''' is BatchCounter + 1 unless PostToExistingBatch names an existing one. Invoices with
    ''' InvoiceType 0 draw from InvCounter, and all others draw from CredCounter. Example: with
    ''' BatchCounter 7, InvCounter 100 and CredCounter 20, two type-0 invoices and one credit get
    ''' 101, 102 and 21, all in batch 8, and BatchCounter ends at 8.
    ''' </summary>
    Private Sub SetInvBatchAndNo(ByRef c As ctxCompany)
        Try

            'first find the batch number for this run
            Dim batch = c.BatchCounter + 1
            Dim nb As Boolean = False
            ' -1 means a new batch is created for this run.
            If PostToExistingBatch <> -1 Then
                batch = PostToExistingBatch

            End If
            ' The order of Ins decides which invoice receives which number.
            For Each i In Ins
                If i.CompanyId = c.CompanyId Then
                    If i.InvoiceType = 0 Then
                        c.InvCounter += 1
                        i.InvoiceNumber = c.InvCounter
                    Else
                        c.CredCounter += 1
                        i.InvoiceNumber = c.CredCounter
                    End If
                    i.Batch = batch
                    i.BatchDate = Now
                    ' nb is set only for a new batch and only when at least one invoice matched. A
                    ' company with no invoices therefore keeps its BatchCounter.
                    If PostToExistingBatch = -1 Then nb = True : c.Score = 1
                End If
            Next
            ' Posting to an existing batch leaves BatchCounter unchanged.
            If nb = True Then
                c.BatchCounter = batch
            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in SetInvBatchAndNo", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    ''' <summary>
    ''' For each configured company, counts that company's invoices in Ins and takes the Batch of
    ''' the last match. After SetInvBatchAndNo all of a company's invoices share one batch. Returns
    ''' False when Ins is Nothing or an error occurs.
    ''' </summary>
    Private Function AddGennedToBatches() As Boolean
        Try
            If Ins Is Nothing Then Return False

            Dim c As Integer = 0
            Dim item As New cboBatchItem
            Dim n As Integer = 0
            For Each cs In InvSettings.Companies
                c = 0
                n = 0
                For Each i In Ins
                    If i.CompanyId = cs.CompanyId Then
                        c += 1
                        n = i.Batch
                    End If
                Next
                ' Companies with no invoices in this run add no entry.
                If c > 0 Then
                    item = New cboBatchItem
                    item.CompanyId = cs.CompanyId
                    item.Batch = n
                    item.Counter = c
                    item.DateCreated = Now
                    ' For example, batch 8 with 3 invoices gives "Batch 8 - ", then today's date
                    ' as day/month/year, then " 3 Invoices".
                    item.Text = "Batch " & item.Batch & " - " & item.DateCreated.ToString("dd/MM/yyyy") & " " & item.Counter & " Invoices"
                    If LastBatches Is Nothing Then LastBatches = New List(Of cboBatchItem)
                    ' Inserting at index 0 puts the newest batches first.
                    LastBatches.Insert(0, item)

                End If
            Next
            Return True
        Catch ex As Exception
            ctErrorBox(ex.Message & " in AddGennedToBatches", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try
    End Function

#End Region '      Release 3 Build Invoices

#Region "      Form Print Functions"
    ''' <summary>
    ''' Chooses the report list and record id, then runs the first report in automatic mode. For a
    ''' batch the id is the selected combo item's Batch, and for a single invoice it is
    ''' ActiveInvoice.InvoiceKey. The AutoCriteria object is how the id reaches the report writer
    ''' form.
    ''' </summary>
    Private Sub PrintInvoices(IsBatch As Boolean)
        Try
            Dim RepList As List(Of ctxCore.Models.ctxReportMenuItem) = Nothing

            'For the purposes of this we need to fake up an autocriteria object
            Dim ac = New AutoCriteria
            If IsBatch = True Then
                'need the current selected batch number from the batch combo
                Dim bItem As cboBatchItem = becboBatches.EditValue
                ' The Tag values are the lists stored by LoadInvoicePrintMenus.
                RepList = btnPrintBatch.Tag
                ac.RecId = bItem.Batch

            Else

                'since v3 there are 2 separate print options, this is the single invoice
                RepList = btnPrintInv.Tag
                ac.RecId = ActiveInvoice.InvoiceKey

            End If

            Using pform As New frmWriteRib
                ac.ThisReportIndex = 0
                pform.AutoMode = True
                ' Only RepList(0) is used, so the Tag must hold a non-empty list. Any other
                ' reports in the list are ignored.
                pform.WriteLetterV3Async(RepList(0), True, ac)

            End Using


        Catch ex As Exception
            ctErrorBox(ex.Message & " in PrintInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


    ''' <summary>
    ''' Fetches the Letters-type reports for the "Invoice" and "InvoiceBatch" record types and
    ''' stores each list in its button's Tag for PrintInvoices. A Nothing or empty list clears the
    ''' Tag and disables the button.
    ''' </summary>
    Private Sub LoadInvoicePrintMenus()
        Try
            Dim Reps As List(Of ctxReportMenuItem) = Nothing
            Reps = CentralApp.CentralReports.GetRecordReportsReports("Invoice", ctxReportingOptions.ctxReportTypes.Letters)
            If Reps IsNot Nothing Then
                If Reps.Count > 0 Then
                    btnPrintInv.Tag = Reps
                    btnPrintInv.Enabled = True
                Else
                    btnPrintInv.Tag = Nothing
                    btnPrintInv.Enabled = False
                End If
            Else
                btnPrintInv.Tag = Nothing
                btnPrintInv.Enabled = False
            End If
            Reps = Nothing

            Reps = CentralApp.CentralReports.GetRecordReportsReports("InvoiceBatch", ctxReportingOptions.ctxReportTypes.Letters)
            If Reps IsNot Nothing Then
                If Reps.Count > 0 Then
                    ' Unlike the single-invoice button, the batch button's Enabled state is left
                    ' as it was when reports are found.
                    btnPrintBatch.Tag = Reps

                Else
                    btnPrintBatch.Tag = Nothing
                    btnPrintBatch.Enabled = False
                End If
            Else
                btnPrintBatch.Tag = Nothing
                btnPrintBatch.Enabled = False
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadInvoicePrintMenus", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

#End Region '      Form Print Functions


#Region "      Version 3 Options Option"

    ''' <summary>
    ''' Loads the Build Invoices menu definition. The form closes when the definition is missing or
    ''' empty. The first entry becomes v3Reps, and each report that is not a subreport is added to
    ''' cboOptMenu with the report definition in the item's Tag. The first option is then selected
    ''' and made current before SetCriteria runs.
    ''' </summary>
    Private Sub LoadV3Menu()
        Try
            cboOptMenu.BeginUpdate()
            Dim reps As List(Of ctxReportMenuItem) = Nothing

            reps = CentralApp.CentralReports.BuildInvoicesMenu
            If reps Is Nothing Then
                ctMsgBox("The Build Invoices definition doesn't exist - contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                ' Close is followed by Return, so nothing below runs on a closed form. The Finally
                ' block still ends the combo update.
                Me.Close()
                Return
            Else
                If reps.Count < 1 Then
                    ctMsgBox("The Build Invoices definition doesn't exist - contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                    Me.Close()
                    Return
                End If
            End If
            v3Reps = reps(0)
            cboOptMenu.Items.Clear()

            If v3Reps.Reports IsNot Nothing Then
                For Each rep In v3Reps.Reports
                    If rep.IsSubReport = False Then
                        Dim item As New cboValuItem
                        item.Text = rep.ReportName
                        item.Value = rep.ReportName
                        item.Tag = rep
                        cboOptMenu.Items.Add(item)
                    End If
                Next
                ' Expects at least one report that is not a subreport. Otherwise Items(0) throws
                ' into the handler below.
                beSelectOption.EditValue = cboOptMenu.Items(0)
                ' The item's Tag holds the report object stored above, which becomes the current
                ' definition.
                CurrentDefv3 = cboOptMenu.Items(0).Tag
                SetCriteria()
            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadV3Menu", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ' Placed in Finally so the combo always leaves update mode, even after an early Return
            ' or an error.
            cboOptMenu.EndUpdate()
        End Try
    End Sub


#End Region '      Version 3 Options Option

End Class
