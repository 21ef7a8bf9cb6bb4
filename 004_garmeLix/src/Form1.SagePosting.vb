' Sends the invoice list held in Ins to an accounting connection and records the results in the
' database. Adding customers calls sg.AddNewCustomers, then takes the count from sg.CheckInvoices,
' which the message reports as customers still to add. Only when that count is not above zero does
' it write each unlinked customer's link reference through UpdateCustomerLinkRef, which also
' updates the in-memory Customers list. Posting hands each selected, unposted, unlocked invoice of
' the active company to sg.PostOneInvoice and records successful ones through
' UpdateCompletedInvoice. Both handlers gather sg.ErrorList into one message and clear it;
' GetNewInvoiceNo raises and saves a company counter.
#Region "Imports"

Imports System.Timers
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.InteropServices.ObjectiveC
Imports System.Net.Mail
Imports telriNex.Contacts
Imports Microsoft.Data.SqlClient
Imports System.Runtime
Imports System.Data.Common
Imports ctxCore.Models
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.DataService
Imports dalneRio
Imports System.Text.Json
Imports Intuit.Ipp.OAuth2PlatformClient
Imports System.Drawing.Design
Imports Intuit.Ipp.QueryFilter
Imports dalneRio.FileStore
Imports ctxCore.LinkRecords
Imports System.Reflection.Emit
Imports telriNex.PhoneNumbers
Imports ctxDBS
Imports Microsoft.SqlServer.Server
Imports Microsoft.VisualBasic.FileIO

Imports Intuit.Ipp.Core
Imports ctxReportingCore
Imports dalneRio.FileStore.FileBase

#End Region


Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Async Sub btnAddCustomersSage_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAddCustomersSage.ItemClick

        Try
            ' An empty or missing invoice list only beeps, but a missing or disconnected sg gets a
            ' message, so the user knows to log on first.
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If
            If sg Is Nothing Then
                ctMsgBox("You are not logged on to your accounts", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If sg.Connected = False Then
                ctMsgBox("You are not logged on to your accounts", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            Dim res = sg.AddNewCustomers()

            ' Errors are joined one per line and cleared before the box is shown, so the next
            ' click starts with an empty list.
            If Not sg.ErrorList Is Nothing Then
                If sg.ErrorList.Count > 0 Then
                    Dim msg As String = "The following errors occured " & vbCrLf

                    For Each ss As String In sg.ErrorList
                        msg += vbCrLf & ss
                    Next
                    sg.ClearErrors()
                    ctErrorBox(msg, MsgBoxStyle.ApplicationModal, "valroLia Error")

                End If

            End If
            ' A positive count keeps the button enabled so the user can retry; for example, 3
            ' shows "There are still 3 customers to add" and skips all link updates.
            res = sg.CheckInvoices(Ins)
            If res > 0 Then
                Dim msg As String = String.Format("There are still {0} customers to add", res)
                DisplayAlert(msg, False)
                btnAddCustomersSage.Enabled = True
                GridView1.RefreshData()
            Else

                ' Only customers of the active company with no LinkedRef are linked, using their
                ' own AccRef as the link. Each database write is awaited in turn, so updates run
                ' one after another.
                For Each Inv In Ins
                    If Inv.CompanyId = sg.ActiveCompanyId AndAlso Inv.Customer IsNot Nothing Then
                        If String.IsNullOrEmpty(Inv.Customer.LinkedRef) Then
                            Await UpdateCustomerLinkRef(Inv.AccRef, Inv.AccRef)
                            ' Sets the invoice's customer too, since UpdateCustomerLinkRef only
                            ' updates the separate Customers list.
                            Inv.Customer.LinkedRef = Inv.AccRef
                            Inv.Customer.SyncStatus = 1
                        End If
                    End If

                Next
                GridView1.RefreshData()
                ManageSageButtons(2, "")

                DisplayAlert("All customers added", True)
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in AddCustomersClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the link reference, time and current user through a stored procedure. Database errors
    ''' are shown and cleared rather than thrown, so callers carry on either way.
    ''' </summary>
    Private Async Function UpdateCustomerLinkRef(acRef As String, link As String) As Task
        Try
            Dim sParams As New List(Of SimpleParam)

            Dim param As New SimpleParam
            param.ParamName = "@Ref"
            param.ParamType = "varchar(50)"
            param.ParamValue = acRef
            sParams.Add(param)

            param = New SimpleParam
            param.ParamName = "@Link"
            param.ParamType = "VarChar(50)"
            param.ParamValue = link
            sParams.Add(param)

            param = New SimpleParam
            param.ParamName = "@Last"
            param.ParamType = "DateTime"
            ' Now is local machine time, not UTC.
            param.ParamValue = Now
            sParams.Add(param)

            param = New SimpleParam
            param.ParamName = "@Stf"
            param.ParamType = "varchar(50)"
            param.ParamValue = CentralApp.Manager.AppUser.UserName
            sParams.Add(param)

            Dim res = Await CentralApp.MyDataFactory.ctxRunStoredProcAsync("galretiaSys_Accounts.UpdateCustomerLinkRef", sParams)
            If CentralApp.MyDataFactory.ErrorCount > 0 Then
                ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                CentralApp.MyDataFactory.ClearErrors()
            End If
            ' Updates the first customer in the cached list whose AccRef matches, so the grid
            ' agrees with the database without a reload; later duplicates are left alone.
            If Not Customers Is Nothing Then
                For Each ccc As Customer In Customers
                    If ccc.AccRef = acRef Then
                        ccc.LinkedRef = link
                        ccc.SyncStatus = 1
                        Exit For
                    End If

                Next
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in UpdateCustomerLinkRef", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Function
    ''' <summary>
    ''' Records a posted invoice's key, its reference, status, time and user. The Integer key widens
    ''' into the bigint parameter without loss.
    ''' </summary>
    Private Async Function UpdateCompletedInvoice(Ky As Integer, Rf As String, status As Integer) As Task
        Try
            Dim sParams As New List(Of SimpleParam)

            Dim param As New SimpleParam
            param.ParamName = "@Key"
            param.ParamType = "bigint"
            param.ParamValue = Ky
            sParams.Add(param)

            param = New SimpleParam
            param.ParamName = "@InvRef"
            param.ParamType = "VarChar(50)"
            param.ParamValue = Rf
            sParams.Add(param)
            param = New SimpleParam
            param.ParamName = "@Sts"
            param.ParamType = "int"
            param.ParamValue = status
            sParams.Add(param)
            param = New SimpleParam
            param.ParamName = "@Last"
            param.ParamType = "DateTime"
            param.ParamValue = Now
            sParams.Add(param)

            param = New SimpleParam
            param.ParamName = "@Stf"
            param.ParamType = "varchar(50)"
            param.ParamValue = CentralApp.Manager.AppUser.UserName
            sParams.Add(param)

            Dim res = Await CentralApp.MyDataFactory.ctxRunStoredProcAsync("galretiaSys_Accounts.CompleteInvoiceAfterPosting", sParams)
            If CentralApp.MyDataFactory.ErrorCount > 0 Then
                ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                CentralApp.MyDataFactory.ClearErrors()
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in UpdateCompletedInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Function

    Private Async Sub btnPostInvoicesSage_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnPostInvoicesSage.ItemClick
        Try
            ' Busy is turned on before the guards; the Finally block still turns it off when a
            ' guard exits the Sub, because Exit Sub inside Try runs Finally.
            ShowBusy(True)
            If Ins Is Nothing Then
                Beep()
                Exit Sub
            End If
            If Ins.Count < 1 Then
                Beep()
                Exit Sub
            End If
            If sg Is Nothing Then
                ctMsgBox("You are not logged on to your accounts", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If sg.Connected = False Then
                ctMsgBox("You are not logged on to your accounts", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            ' Counts unposted invoices across the whole list, selected or not, just to decide
            ' whether there is anything to do.
            Dim res = (From iinv In Ins
                       Where iinv.InvoiceStatus < InvoiceStatuses.Posted).Count
            If res = 0 Then
                ctMsgBox("There are no invoices that haven't been marked as posted", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub

            End If

            Dim allgood As Boolean = True


            ' An invoice is posted only if it is selected, below Posted, belongs to the active
            ' company and has ctStatus below the lock value; the rest are passed over silently.
            For Each inv As Invoice In Ins
                If inv.isSelected Then
                    If inv.InvoiceStatus < InvoiceStatuses.Posted Then
                        If inv.CompanyId = sg.ActiveCompanyId Then
                            If inv.ctStatus < Constants.cStatus50Locked Then
                                sg.PostOneInvoice(False, inv)
                                ' Only a post that went through (status 3) is recorded, with the
                                ' number and status PostOneInvoice gave the invoice.
                                If inv.InvoiceStatus >= 3 Then Await UpdateCompletedInvoice(inv.InvoiceKey, inv.InvoiceRef, inv.InvoiceStatus)
                            End If
                        End If

                    End If
                End If
            Next

            ' allgood turns False only through sg.ErrorList, so a failure that adds no entry there
            ' still ends with "Invoices Posted".
            If Not sg.ErrorList Is Nothing Then
                If sg.ErrorList.Count > 0 Then
                    Dim msg As String = "The following errors occured " & vbCrLf

                    For Each ss As String In sg.ErrorList
                        msg += vbCrLf & ss
                    Next
                    allgood = False
                    sg.ClearErrors()
                    ctErrorBox(msg, MsgBoxStyle.ApplicationModal, "valroLia Error")
                End If
            End If

            If allgood Then
                ManageSageButtons(4, "")
                DisplayAlert("Invoices Posted", True)
            End If
            GridView1.RefreshData()

        Catch ex As Exception
            ctErrorBox(ex.Message & " in TrialPostClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try

    End Sub

    ''' <summary>
    ''' Raises the credit or invoice counter of the first company matching CompId, saves the
    ''' company, then returns the new number. For example, InvCounter 1041 gives 1042.
    ''' </summary>
    Private Async Function GetNewInvoiceNo(CompId As Integer, isCred As Boolean) As Task(Of Integer)
        Try
            Dim newVal As Integer = 0
            For Each comp As ctxCompany In InvSettings.Companies
                If comp.CompanyId = CompId Then
                    If isCred Then
                        ' The counter is changed in memory before it is saved, so the new value is
                        ' already in place when UpdateOneCompanyCounters runs.
                        newVal = comp.CredCounter + 1
                        comp.CredCounter = newVal
                    Else
                        newVal = comp.InvCounter + 1
                        comp.InvCounter = newVal
                    End If
                    Await UpdateOneCompanyCounters(comp)
                    Return newVal
                End If
            Next

            ' No matching company returns 0, and so does an exception, so callers cannot tell
            ' these two cases apart from the value alone.
            Return newVal
        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetNewInvoiceNo", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return 0
        End Try

    End Function

End Class
