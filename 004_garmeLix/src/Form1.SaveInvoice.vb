' Saves invoices and company counters through stored procedures run by CentralApp.MyDataFactory.
' SaveInvoice copies the shared WorkingInvoice field into a list of named, typed parameters and
' picks the insert or update procedure by whether the invoice already has a positive key.
' ActuallySaveGennedInvoices walks Ins, sets WorkingInvoice to each invoice before calling
' SaveInvoice, and then saves that invoice's lines. The two counter methods send invoice, credit
' and batch counters together with the current time and user. After each database call, errors
' held by the data factory are shown and cleared; an exception is shown in a modal box and turned
' into a 0 or False result.
Imports ctxCore
Imports ctxCore.Models
Imports ctxDBS.Models
Imports DevExpress.CodeParser
Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.Diagram.Core.Layout.Native
Imports DevExpress.Office
Imports DevExpress.Utils.CommandLine
Imports DevExpress.Utils.CommonDialogs.Internal
Imports DevExpress.Utils.DPI
Imports DevExpress.XtraBars.Commands
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting.Native
Imports Intuit.Ipp.Core
Imports dalneRio
Imports DevExpress.XtraEditors.Designer

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Reads only the shared WorkingInvoice, so callers must assign it first. Returns the invoice's
    ''' key, or 0 if an exception occurs. Database errors reported by the data factory are shown,
    ''' but they do not by themselves change the returned key.
    ''' </summary>
    Private Async Function SaveInvoice() As Task(Of Integer)

        Try
            Dim mProcName As String = "galretiaSys_Accounts.InsertNewInvoice"

            Dim MyParams As New List(Of SimpleParam)

            ' A positive key means the row already exists: the key parameter goes first and the
            ' update procedure is used. For example, InvoiceKey 42 sends @pInvoiceKey = 42 to
            ' UpdateExistingInvoices. A key of 0 or below sends no key parameter and calls
            ' InsertNewInvoice.
            If WorkingInvoice.InvoiceKey > 0 Then
                Dim oKey As New SimpleParam

                oKey.ParamName = "@pInvoiceKey"
                oKey.ParamType = "bigint"
                oKey.ParamValue = WorkingInvoice.InvoiceKey
                MyParams.Add(oKey)

                mProcName = "galretiaSys_Accounts.UpdateExistingInvoices"
            Else
                mProcName = "galretiaSys_Accounts.InsertNewInvoice"
            End If

            ' Each parameter holds a name, a SQL type string and a value copied from
            ' WorkingInvoice. Both procedures get this same set after the optional key, in this
            ' order.
            Dim oParam As New SimpleParam
            oParam.ParamName = "@pAccRef"
            oParam.ParamType = "VarChar(50)"
            oParam.ParamValue = WorkingInvoice.AccRef
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pCompanyId"
            oParam.ParamType = "bigint"
            oParam.ParamValue = WorkingInvoice.CompanyId
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceDate"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = WorkingInvoice.InvoiceDate
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceNumber"
            oParam.ParamType = "bigint"
            oParam.ParamValue = WorkingInvoice.InvoiceNumber
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceRef"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.InvoiceRef
            MyParams.Add(oParam)

            ' The four money amounts are sent as the invoice holds them. Nothing here derives
            ' gross from net and VAT or checks that they agree.
            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceNet"
            oParam.ParamType = "money"
            oParam.ParamValue = WorkingInvoice.InvoiceNet
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceVAT"
            oParam.ParamType = "money"
            oParam.ParamValue = WorkingInvoice.InvoiceVAT
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceGross"
            oParam.ParamType = "money"
            oParam.ParamValue = WorkingInvoice.InvoiceGross
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceGrossPaid"
            oParam.ParamType = "money"
            oParam.ParamValue = WorkingInvoice.InvoiceGrossPaid
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceType"
            oParam.ParamType = "int"
            oParam.ParamValue = WorkingInvoice.InvoiceType
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pBatch"
            oParam.ParamType = "bigint"
            oParam.ParamValue = WorkingInvoice.Batch
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pBatchDate"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = WorkingInvoice.BatchDate
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pConfirmedDate"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = WorkingInvoice.ConfirmedDate
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pIssuedDate"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = WorkingInvoice.IssuedDate
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pPaidInFullDate"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = WorkingInvoice.PaidInFullDate
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceStatus"
            oParam.ParamType = "int"
            oParam.ParamValue = WorkingInvoice.InvoiceStatus
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceText1"
            oParam.ParamType = "varchar(150)"
            oParam.ParamValue = WorkingInvoice.InvoiceText1
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceText2"
            oParam.ParamType = "varchar(150)"
            oParam.ParamValue = WorkingInvoice.InvoiceText2
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceText3"
            oParam.ParamType = "varchar(150)"
            oParam.ParamValue = WorkingInvoice.InvoiceText3
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvoiceTitle"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.InvoiceTitle
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pObjective"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.Objective
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pSubjective"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.Subjective
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pctRules"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.ctRules
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pctIcon"
            oParam.ParamType = "int"
            oParam.ParamValue = WorkingInvoice.ctIcon
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pCtId"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.CtId
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pLastEdit"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = WorkingInvoice.LastEdit
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pDateCreated"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = WorkingInvoice.DateCreated
            MyParams.Add(oParam)


            oParam = New SimpleParam
            oParam.ParamName = "@pctStatus"
            oParam.ParamType = "int"
            oParam.ParamValue = WorkingInvoice.ctStatus
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pctStaff"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.ctStaff
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pctReason"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = WorkingInvoice.ctReason
            MyParams.Add(oParam)

            ' The last two parameter names differ from the properties they carry: @pctCustOrderNum
            ' takes CustomerOrderNumber, and @pctOrderNumber takes OrderNumber.
            oParam = New SimpleParam
            oParam.ParamName = "@pctCustOrderNum"
            oParam.ParamType = "varchar(150)"
            oParam.ParamValue = WorkingInvoice.CustomerOrderNumber
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pctOrderNumber"
            oParam.ParamType = "varchar(150)"
            oParam.ParamValue = WorkingInvoice.OrderNumber

            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pScore"
            oParam.ParamType = "int"
            oParam.ParamValue = WorkingInvoice.Score
            MyParams.Add(oParam)

            ' The procedure's result is converted with CInt. For an insert this is the new
            ' identity. A result that cannot convert to Integer raises an exception, which the
            ' Catch turns into a 0 return.
            Dim nKey As Integer = CInt(Await CentralApp.MyDataFactory.RunStoredProcWithIdentityResult(mProcName, MyParams))

            ' Errors are cleared after they are shown, so the next call on the shared data factory
            ' starts with none.
            If CentralApp.MyDataFactory.ErrorCount > 0 Then
                ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                CentralApp.MyDataFactory.ClearErrors()
            End If

            ' A key of zero or below takes the identity the insert returned. A positive key is
            ' returned as it stands, and the procedure's result is dropped.
            If WorkingInvoice.InvoiceKey <= 0 Then
                WorkingInvoice.InvoiceKey = nKey
            Else
                nKey = WorkingInvoice.InvoiceKey
            End If

            Return nKey
        Catch ex As Exception
            ' Any exception yields 0. ActuallySaveGennedInvoices treats a key below 1 as a failed
            ' save.
            ctErrorBox(ex.Message & " in SaveInvoice", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Saves each invoice in Ins in order, and each invoice's lines straight after it. It stops at
    ''' the first invoice that comes back without a key and returns False. Invoices saved before
    ''' that point are not undone here, and invoices after it are not attempted.
    ''' </summary>
    Private Async Function ActuallySaveGennedInvoices() As Task(Of Boolean)

        Try

            For Each oInv In Ins
                ' Only new invoices, those with a key below 1, get a creation stamp and an invoice
                ' date. An existing invoice keeps its original dates.
                If oInv.InvoiceKey < 1 Then
                    oInv.DateCreated = Now()
                    ' Now.Date drops the time of day. A run at 14:30 sets InvoiceDate to the same
                    ' day at 00:00, while DateCreated keeps 14:30.
                    oInv.InvoiceDate = Now.Date
                End If
                ' Every invoice, new or existing, is stamped with the current user and edit time
                ' before saving.
                oInv.ctStaff = CentralApp.Manager.AppUser.UserName
                oInv.LastEdit = Now()
                ' SaveInvoice takes its data from WorkingInvoice, so this assignment must come
                ' before the call.
                WorkingInvoice = oInv

                ' For a new invoice this stores the returned identity. For an existing one,
                ' SaveInvoice hands back the same positive key, so the key is unchanged.
                oInv.InvoiceKey = Await SaveInvoice()

                ' A key below 1 means SaveInvoice caught an exception and returned 0, or the
                ' insert returned an identity below 1. In either case the loop ends here.
                If oInv.InvoiceKey < 1 Then
                    Return False
                End If

                ' Runs only after the invoice holds its saved key, and before its lines are saved.
                ' The result of SaveInvoiceLines is not examined, so the loop moves on to the next
                ' invoice either way.
                oInv.UpdateLinesWithKeys()
                Await SaveInvoiceLines()

            Next

            ' Reached only when every invoice got a key of 1 or more. An empty Ins also returns
            ' True.
            Return True

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ActuallySaveGennedInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends one company's invoice, credit and batch counters. LastEdit and staff come from the
    ''' current time and user, not from the company object. Returns False only on an exception;
    ''' database errors are shown but still give True.
    ''' </summary>
    Private Async Function UpdateOneCompanyCounters(c As ctxCompany) As Task(Of Boolean)

        Try
            Dim MyParams As New List(Of SimpleParam)

            Dim oParam As New SimpleParam
            oParam.ParamName = "@pCompanyId"
            oParam.ParamType = "bigint"
            oParam.ParamValue = c.CompanyId
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pInvCounter"
            oParam.ParamType = "int"
            oParam.ParamValue = c.InvCounter
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pCredCounter"
            oParam.ParamType = "int"
            oParam.ParamValue = c.CredCounter
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pBatchCounter"
            oParam.ParamType = "int"
            oParam.ParamValue = c.BatchCounter
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pLastEdit"
            oParam.ParamType = "DateTime"
            oParam.ParamValue = Now()
            MyParams.Add(oParam)

            oParam = New SimpleParam
            oParam.ParamName = "@pctStaff"
            oParam.ParamType = "varchar(50)"
            oParam.ParamValue = CentralApp.Manager.AppUser.UserName
            MyParams.Add(oParam)

            ' Score is reset before the procedure runs, so it stays 0 even if the call then
            ' throws.
            c.Score = 0

            Await CentralApp.MyDataFactory.ctxRunStoredProcAsync("galretiaSys_Accounts.UpdateCompanyCounters", MyParams)

            If CentralApp.MyDataFactory.ErrorCount > 0 Then
                ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                CentralApp.MyDataFactory.ClearErrors()
            End If

            Return True

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ActuallySaveGennedInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the counters for every company in InvSettings.Companies, one awaited procedure call
    ''' after another. Unlike UpdateOneCompanyCounters, it leaves each company's Score untouched. An
    ''' exception part-way through ends the loop, and companies already sent keep their update.
    ''' </summary>
    Private Async Function UpdateCompanyCounters() As Task(Of Boolean)

        Try

            For Each oComp In InvSettings.Companies
                ' A fresh list is built on each pass, so one company's parameters never carry into
                ' the next call.
                Dim MyParams As New List(Of SimpleParam)

                Dim oParam As New SimpleParam
                oParam.ParamName = "@pCompanyId"
                oParam.ParamType = "bigint"
                oParam.ParamValue = oComp.CompanyId
                MyParams.Add(oParam)

                oParam = New SimpleParam
                oParam.ParamName = "@pInvCounter"
                oParam.ParamType = "int"
                oParam.ParamValue = oComp.InvCounter
                MyParams.Add(oParam)

                oParam = New SimpleParam
                oParam.ParamName = "@pCredCounter"
                oParam.ParamType = "int"
                oParam.ParamValue = oComp.CredCounter
                MyParams.Add(oParam)

                oParam = New SimpleParam
                oParam.ParamName = "@pBatchCounter"
                oParam.ParamType = "int"
                oParam.ParamValue = oComp.BatchCounter
                MyParams.Add(oParam)

                oParam = New SimpleParam
                oParam.ParamName = "@pLastEdit"
                oParam.ParamType = "DateTime"
                ' Now is read again for each company, so companies processed later can get a
                ' slightly later LastEdit.
                oParam.ParamValue = Now()
                MyParams.Add(oParam)

                oParam = New SimpleParam
                oParam.ParamName = "@pctStaff"
                oParam.ParamType = "varchar(50)"
                oParam.ParamValue = CentralApp.Manager.AppUser.UserName
                MyParams.Add(oParam)

                Await CentralApp.MyDataFactory.ctxRunStoredProcAsync("galretiaSys_Accounts.UpdateCompanyCounters", MyParams)

            Next

            ' The error check runs once, after all companies have been sent, not after each call.
            If CentralApp.MyDataFactory.ErrorCount > 0 Then
                ShowDBErrors(CentralApp.MyDataFactory.MyErrors)
                CentralApp.MyDataFactory.ClearErrors()
            End If

            Return True

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ActuallySaveGennedInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try
    End Function

End Class
