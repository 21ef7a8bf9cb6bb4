' Saves the form's active invoice and batch counts, and reloads a saved batch with its invoices,
' lines and customers. SaveActiveInvoice stamps the user, time and order numbers, stores totals,
' and draws a number on first save. It then saves the header, calls UpdateLinesWithKeys and saves
' the lines. A new invoice is appended to Ins, and the batch counter shown in becboBatches and
' LastBatches is refreshed. LoadExistingBatch replaces Ins from two stored procedures, then calls
' LoadCustomers and AddCustomerToInvoices.
Imports garmeLix.InvoiceRules
Imports ctxCore.Models
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports System.Threading.Tasks

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Async Function SaveActiveInvoice() As Task
        Dim isNewInvoice As Boolean = False
        Try
            Me.ActiveInvoice.ctStaff = CentralApp.Manager.AppUser.UserName
            Me.ActiveInvoice.LastEdit = Now
            Me.ActiveInvoice.CustomerOrderNumber = Me.txtCustOrderNo.Text
            Me.ActiveInvoice.OrderNumber = Me.txtOrderNo.Text
            ' our invoice class has calculated fields 
            ' which need to be saved on the record for
            ' ease of reporting Invoice Totals... Tax etc
            Me.ActiveInvoice.SetMyTotals()
            ' A key below 1 marks an invoice not yet stored, so only a first save draws a number,
            ' and credit notes draw from their own counter.
            If Me.ActiveInvoice.InvoiceKey < 1 Then
                isNewInvoice = True
                If Me.ActiveInvoice.InvoiceType <> InvoiceTypes.TaxInvoice Then
                    Me.ActiveInvoice.InvoiceNumber = Await GetNewInvoiceNo(ActiveInvoice.CompanyId, True)
                Else
                    Me.ActiveInvoice.InvoiceNumber = Await GetNewInvoiceNo(ActiveInvoice.CompanyId, False)
                End If
            End If

            ' The save methods run only after WorkingInvoice points at the active invoice, and the
            ' lines are saved only after the header save and UpdateLinesWithKeys.
            Me.WorkingInvoice = Me.ActiveInvoice
            Await Me.SaveInvoice()

            Me.WorkingInvoice.UpdateLinesWithKeys()

            Await Me.SaveInvoiceLines()

            ' Only a first save changes the batch count, so re-saving an existing invoice leaves
            ' Ins and the counters alone.
            If isNewInvoice = True Then
                If Me.InManualBatchMode = True Then

                    Me.btnNewBatch.Enabled = True
                    Me.InManualBatchMode = False
                End If
                ' Ins is created here when no batch has been loaded yet, so the first invoice of a
                ' manual batch starts a fresh list.
                If Me.Ins Is Nothing Then
                    Me.Ins = New BindingList(Of Invoice)
                End If

                Me.Ins.Add(Me.WorkingInvoice)
                ' The counter is the size of Ins after the add, so a batch holding two invoices
                ' reads 3 after a new save, giving text like "Batch 12 - dd/MM/yyyy 3 Invoices".
                Dim BatchCount = CInt(Me.Ins.Count.ToString)
                Dim batchItem = DirectCast(Me.becboBatches.EditValue, cboBatchItem)
                batchItem.Counter = BatchCount
                batchItem.Text = "Batch " & batchItem.Batch & " - " & batchItem.DateCreated.ToString("dd/MM/yyyy") & " " & batchItem.Counter & " Invoices"

                ' Only the first LastBatches entry whose Batch matches the saved invoice is
                ' updated.
                For Each bi In Me.LastBatches
                    If bi.Batch = Me.WorkingInvoice.Batch Then
                        bi.Counter = CInt(BatchCount.ToString)
                        bi.Text = "Batch " & bi.Batch & " - " & bi.DateCreated.ToString("dd/MM/yyyy") & " " & bi.Counter & " Invoices"
                        Exit For
                    End If
                Next

            End If
        Catch ex As Exception
            ' Errors are shown and not rethrown, so callers carry on as if the save finished.
            ctErrorBox(ex.Message & " in SaveActiveInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try


    End Function
    Private Async Function LoadExistingBatch() As Task
        Try
            Dim params As New List(Of SimpleParam)
            ' A wrong EditValue type or a missing batch throws here, and the Catch below reports
            ' it.
            Dim batchItem = DirectCast(Me.becboBatches.EditValue, cboBatchItem)

            ' The same two-parameter list, company id and batch, feeds both procedures.
            Dim pCd As New SimpleParam()
            pCd.ParamName = "@Cd"
            pCd.ParamType = "bigint"
            pCd.ParamValue = batchItem.CompanyId
            params.Add(pCd)
            Dim pBatch As New SimpleParam()
            pBatch.ParamName = "@Bc"
            pBatch.ParamType = "bigint"
            pBatch.ParamValue = batchItem.Batch
            params.Add(pBatch)

            Me.v3TempData = Await CentralApp.MyDataFactory.GetDataTableFromProcAsync("galretiaSys_Accounts.LoadCompanyBatchInvoiceLines", "Lines", params)
            ' On a database error the errors are shown and cleared so later calls start clean, and
            ' Ins keeps its previous contents.
            If CentralApp.MyDataFactory.ErrorCount > 0 Then
                ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                CentralApp.MyDataFactory.ClearErrors()
                Exit Function
            End If

            Dim dt As DataTable = Await CentralApp.MyDataFactory.GetDataTableFromProcAsync("galretiaSys_Accounts.LoadCompanyBatchInvoices", "invs", params)
            If CentralApp.MyDataFactory.ErrorCount > 0 Then
                ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                CentralApp.MyDataFactory.ClearErrors()
                Exit Function
            End If

            Dim BatchLines As InvoiceLines = Nothing
            ' BuildTheLines is called only when the lines query returned rows; otherwise invoices
            ' keep whatever lines BuildInvoiceFromDataRow gave them.
            If Me.v3TempData IsNot Nothing AndAlso Me.v3TempData.Rows.Count > 0 Then
                BatchLines = Me.BuildTheLines
            End If

            ' When the batch has no invoice rows, Ins is not replaced and keeps its previous list.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Me.Ins = New BindingList(Of Invoice)
                For row = 0 To dt.Rows.Count - 1
                    Dim w = Me.BuildInvoiceFromDataRow(dt.Rows(row))
                    If BatchLines IsNot Nothing Then
                        ' Lines are matched to their invoice by InvoiceKey, so an invoice with no
                        ' matching lines gets an empty list.
                        w.Lines = New BindingList(Of InvoiceLine)(BatchLines.Lines.Where(Function(l) (l.InvoiceKey = w.InvoiceKey)).ToList)
                    End If

                    Me.Ins.Add(w)

                Next


            End If

            ' Customers are loaded and attached even when the batch held no invoices.
            Await Me.LoadCustomers()
            Me.AddCustomerToInvoices()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadExistingBatch", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Function

    Private Async Function LoadCustomers() As Task
        Try
            ' Customers are reloaded when none are held or when the held list is not the full set.
            If Customers Is Nothing OrElse IsAllCustomers = False Then
                Await LoadAllCusts()
                If Customers IsNot Nothing Then
                    Me.lbCustCount.Caption = Customers.Count & " Customers"
                Else
                    Me.lbCustCount.Caption = "No Customers Loaded"
                End If
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " LoadCustomers", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Function


End Class
