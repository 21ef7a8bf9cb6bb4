' Drives the accounting export from the invoice grid for two connections: galretiaQB and sg. The
' order of steps is disconnect, check customers, add the missing customers, then post the
' invoices. Each handler needs a non-empty Ins and a connected object before it does anything
' else. The invoice list Ins and the connection objects are shared fields. ManageQBButtons and
' ManageSageButtons get a stage number after a step succeeds, and btnQBAddCustomers and
' btnAddCustomersSage are enabled only when customers are still missing.
Imports System.Xml.Serialization
Imports DevExpress.DataProcessing
Imports galretiaDBS
Imports nordaTec
Imports dalneRio
Imports DevExpress.Utils
Imports DevExpress.Utils.Cache
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Security
Imports Intuit.Ipp.QueryFilter
Imports Intuit.Ipp.Data
Imports DevExpress.Utils.CodedUISupport
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "QuickBooks Calls"


    Private Async Sub btnDisconnectQB_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnDisconnectQB.ItemClick
        Try
            ' Both the "no object" and "not connected" cases reset the buttons to stage 0, so the
            ' UI cannot stay in a connected state after a stale connection.
            If galretiaQB Is Nothing Then
                ctMsgBox("You are not logged on to your accounts")
                ManageQBButtons(0)
                Exit Sub
            End If
            If galretiaQB.Connected = False Then
                ctMsgBox("You are not logged on to your accounts")
                ManageQBButtons(0)
                Exit Sub
            End If
            ' The Finally block calls ShowBusy(False) on every exit, including the early Exit Sub
            ' paths above.
            ShowBusy(True)
            Dim reply As Boolean = Await galretiaQB.Disconnect()
            ' The connection object is dropped only when Disconnect reports success. On False it
            ' is kept, but the buttons still go back to stage 0.
            If reply = True Then
                galretiaQB = Nothing
            End If
            ManageQBButtons(0)
        Catch ex As Exception
            MsgBox(ex.Message & " in DisconnectQBClick")
        Finally
            ShowBusy(False)
        End Try

    End Sub

    Private Async Sub btnQBCheckCustomers_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnQBCheckCustomers.ItemClick
        Try
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If

            If galretiaQB Is Nothing Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If
            If galretiaQB.Connected = False Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If
            ' When no rows are selected, the user can select every grid row or cancel the whole
            ' check.
            If GridView1.SelectedRowsCount < 1 Then
                Dim Result As Integer = ctMsgBox("You haven't selected any invoices do you wish to select all of them ?", MsgBoxStyle.YesNo)
                If Not Result = MsgBoxResult.Yes Then
                    Exit Sub
                End If
                GridView1.SelectAll()
            End If

            ShowBusy(True)
            ' CheckInvoices receives a copy of the full Ins list, not only the selected rows. A
            ' count above zero stops the handler here, with the add-customers button enabled, so
            ' the linking loop below runs only when every customer is known.
            Dim UnknownCustomers As Integer = galretiaQB.CheckInvoices(Ins.ToList)
            If UnknownCustomers > 0 Then
                btnQBAddCustomers.Enabled = True
                DisplayAlert($"{UnknownCustomers} Customers to add")
                GridView1.RefreshData()
                Exit Sub
            End If

            ' This loop is not filtered by selection. It skips locked invoices and invoices from
            ' other companies, then stores the link for customers marked with SyncStatus 2 that
            ' have a LinkedRef. Setting SyncStatus to 1 afterwards stops a customer shared by
            ' several invoices from being updated again in the same pass.
            For Each Inv In Ins
                If Inv.ctStatus >= Constants.cStatus50Locked Then Continue For
                If (Inv.CompanyId <> galretiaQB.ActiveCompanyId) Then Continue For
                If Inv.Customer.SyncStatus = 2 Then
                    If String.IsNullOrEmpty(Inv.Customer.LinkedRef) Then Continue For
                    ' Each link is awaited before the next one starts, so the database updates run
                    ' one at a time.
                    Await UpdateCustomerLinkRef(Inv.AccRef, Inv.Customer.LinkedRef)
                    Inv.Customer.SyncStatus = 1
                End If
            Next
            DisplayAlert("All customers have accounts", True)
            ManageQBButtons(2)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in QBCheckCustClick")
        Finally
            ShowBusy(False)
        End Try
    End Sub

    Private Async Sub btnQBAddCustomers_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnQBAddCustomers.ItemClick
        Try
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If

            If galretiaQB Is Nothing Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If
            If galretiaQB.Connected = False Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If


            ' AddNewCustomers drops the created customers from CustomersToAdd, so a copy is kept.
            Dim Queued As List(Of Customer) = galretiaQB.CustomersToAdd?.ToList()
            galretiaQB.AddNewCustomers()
            ' A Nothing copy means no customers were queued, so nothing needs linking. Customers
            ' that were not given a LinkedRef are skipped.
            If Queued Is Nothing Then
            Else
                For Each Cust In Queued
                    If String.IsNullOrEmpty(Cust.LinkedRef) Then Continue For
                    Await UpdateCustomerLinkRef(Cust.AccRef, Cust.LinkedRef)
                Next
            End If
            If galretiaQB.ErrorList IsNot Nothing Then
                If galretiaQB.ErrorList.Count > 0 Then
                    Dim Err As String = "The following errors occured " & vbNewLine
                    For Each Item In galretiaQB.ErrorList
                        Err = Err & vbNewLine & Item
                    Next
                    ' The error list is cleared after it is read, so the same errors are not shown
                    ' again on the next call.
                    galretiaQB.ErrorList = Nothing
                    ctMsgBox(Err)
                End If
            End If
            ' Customers are checked again after the add. If some are still unknown, the add button
            ' stays available for another attempt. Otherwise the buttons move on to stage 2.
            If galretiaQB.CheckInvoices(Ins.ToList) > 0 Then
                btnQBAddCustomers.Enabled = True
                GridView1.RefreshData()
            Else
                GridView1.RefreshData()
                ManageQBButtons(2)
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in QBAddCustClick")
        End Try

    End Sub

    Private Async Sub btnQBPostInvoices_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnQBPostInvoices.ItemClick
        Try
            ShowBusy(True)
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If

            If galretiaQB Is Nothing Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If
            If galretiaQB.Connected = False Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If
            Dim CanManageButtons As Boolean
            ' CanManageButtons becomes True only when at least one invoice is below Posted. It is
            ' reset to False if posting reports any errors, so the buttons advance to stage 4 only
            ' after a clean run.
            If Ins.Where(Function(s) s.InvoiceStatus < InvoiceStatuses.Posted).Count = 0 Then
                ctMsgBox("There are no invoices that haven't been marked as posted")
                Exit Sub
            Else
                CanManageButtons = True
            End If
            ' The posting date is taken from the editor before the loop, so every invoice in this
            ' run gets the same date.
            galretiaQB.PostingDate = bePostingDate.EditValue
            ' Only selected, unlocked invoices of the active company with InvoiceStatus below 3
            ' are posted. For example, with 5 invoices of which 3 are selected and 1 of those is
            ' locked, 2 are posted.
            For Each Inv In Ins
                If Not Inv.isSelected Then Continue For
                If Inv.ctStatus >= Constants.cStatus50Locked Then Continue For
                If Inv.InvoiceStatus >= 3 Then Continue For
                If (Inv.CompanyId <> galretiaQB.ActiveCompanyId) Then Continue For
                ' Credit notes (type 2 and above) are posted as credit memos, the rest as invoices.
                If Inv.InvoiceType >= 2 Then
                    Inv.InvoiceRef = galretiaQB.PostOneCreditMemo(Inv)
                Else
                    Inv.InvoiceRef = galretiaQB.PostOneInvoice(Inv)
                End If
                ' An empty reference means the post failed, so the stored invoice is left
                ' unchanged. The error is expected to show up in ErrorList.
                If String.IsNullOrEmpty(Inv.InvoiceRef) Then Continue For
                Await UpdateCompletedInvoice(Inv.InvoiceKey, Inv.InvoiceRef, Inv.InvoiceStatus)
            Next
            If galretiaQB.ErrorList IsNot Nothing Then
                If galretiaQB.ErrorList.Count > 0 Then
                    Dim Err As String = "The following errors occured " & vbNewLine
                    For Each Item In galretiaQB.ErrorList
                        Err = Err & vbNewLine & Item
                    Next
                    CanManageButtons = False
                    galretiaQB.ErrorList = Nothing
                    ctMsgBox(Err)
                End If
            End If
            If CanManageButtons = True Then
                ManageQBButtons(4)
            End If
            GridView1.RefreshData()
        Catch ex As Exception
            ctErrorBox(ex.Message & " in QBPostClick")
        Finally
            ShowBusy(False)
        End Try
    End Sub


#End Region

    Private Async Sub btnCheckCustomersSage_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnCheckCustomersSage.ItemClick
        Try
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If

            If sg Is Nothing Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If
            If sg.Connected = False Then
                ctMsgBox("You are not logged on to your accounts")
                Exit Sub
            End If
            If GridView1.SelectedRowsCount < 1 Then
                Dim Result As Integer = ctMsgBox("You haven't selected any invoices do you wish to select all of them ?", MsgBoxStyle.YesNo)
                If Not Result = MsgBoxResult.Yes Then
                    Exit Sub
                End If
                GridView1.SelectAll()
            End If

            ShowBusy(True)
            ' Unlike the QuickBooks check, the Ins collection itself is passed here, not a copy.
            Dim UnknownCustomers As Integer = sg.CheckInvoices(Ins)
            If UnknownCustomers > 0 Then
                DisplayAlert($"{UnknownCustomers} Customers to add")
                btnAddCustomersSage.Enabled = True
                GridView1.RefreshData()
                Exit Sub
            End If

            For Each Inv In Ins
                ' Invoices from other companies, invoices without a customer and customers that
                ' already have a LinkedRef are skipped. This keeps existing links from being
                ' overwritten.
                If Inv.CompanyId <> sg.ActiveCompanyId OrElse Inv.Customer Is Nothing Then Continue For
                If Not String.IsNullOrEmpty(Inv.Customer.LinkedRef) Then Continue For
                ' The account reference is written as the link in the database only when
                ' UseLinkRef is set. The in-memory customer is linked to AccRef and marked
                ' SyncStatus 1 in either case.
                If UseLinkRef Then
                    Await UpdateCustomerLinkRef(Inv.AccRef, Inv.AccRef)
                End If
                Inv.Customer.LinkedRef = Inv.AccRef
                Inv.Customer.SyncStatus = 1
            Next
            DisplayAlert("All customers have accounts", True)
            ManageSageButtons(2)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in CheckCustomers")
        Finally
            ShowBusy(False)
        End Try
    End Sub

End Class
