' Connects to an accounts data set through the SageDataObject320 engine, then uses that connection
' to post invoices built from Invoice objects, create and look up customer sales records, and
' disconnect. LogOnAccounts must run first, because it creates the engine and workspace held in
' oSDO and oWS. The posting and customer methods use oWS without a null check, so a call before
' logon throws inside their Try blocks and ends in the method's failure value. Posting and
' customer creation report failures through AddError and return a number or count. Logon and
' disconnect show message boxes instead.
Imports System.IO
Imports valroLia
Imports galretiaFTP
Imports dalneRio
Imports galretiaSageCommand
Imports System.Net.Mail
Imports galretiaCore
Imports galretiaReporting
Imports telriNex
Imports DevExpress.XtraPrinting.Native.BrickCommandVisualizer
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraReports.UI
Imports Microsoft.VisualBasic.ApplicationServices


Public Class SG32
    Inherits SageBase

    Dim iConnected As Boolean = False
    ''' <summary>
    ''' Engine created by LogOnAccounts; its LastError text is read after a failed AddNew or Update
    ''' to add detail to the logged error.
    ''' </summary>
    Dim oSDO As SageDataObject320.SDOEngine
    ''' <summary>
    ''' Workspace connected in LogOnAccounts; every CreateObject call goes through it, so it must be
    ''' connected before posting or customer work.
    ''' </summary>
    Dim oWS As SageDataObject320.WorkSpace


    ''' <summary>
    ''' Builds one posting from the invoice and, unless Trial is set, writes it. Returns the number
    ''' reserved by GetNextNumber, or 0 if an exception is raised. A trial run still reserves and
    ''' returns a number but leaves the invoice unchanged. After a real run, InvoiceStatus 3 and the
    ''' replaced InvoiceRef are the only signs that Update succeeded, since a failed Update still
    ''' returns the number.
    ''' </summary>
    Public Overrides Function PostOneInvoice(Trial As Boolean, ByRef i As Invoice) As Integer
        Dim custInvCount As Integer = 0
        Dim irow As Integer = 0

        Try

            Dim oInv As SageDataObject320.InvoicePost
            Dim oIt As SageDataObject320.InvoiceItem
            Dim oIn As SageDataObject320.SalesRecord

            ' Any InvoiceType below 2 takes this branch, with post type 264 and header type code
            ' 2. Any other value takes the second branch, with type 279, code 4, blank order
            ' numbers and absolute totals.
            If i.InvoiceType < 2 Then
                oInv = oWS.CreateObject("InvoicePost")
                oInv.Type = CType(264, SageDataObject320.InvoiceType)

                ' The number is taken before any line is added and is used both as the header
                ' INVOICE_NUMBER and as the new InvoiceRef.
                custInvCount = oInv.GetNextNumber()
                oInv.Header("INVOICE_NUMBER").Value = custInvCount

                For irow = 0 To i.Lines.Count - 1
                    Dim oiL As InvoiceLine = i.Lines(irow)
                    oIt = oInv.Items.Add()
                    oIt.Text = oiL.Details
                    ' DescMode 0 uses the line type as the item description and any other value
                    ' uses the details text; either is cut to its first 50 characters.
                    If DescMode = 0 Then
                        oIt.Fields.Item("DESCRIPTION").Value = Mid(oiL.ctLineType, 1, 50)
                    Else
                        oIt.Fields.Item("DESCRIPTION").Value = Mid(oiL.Details, 1, 50)
                    End If

                    oIt.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(oiL.Quantity)
                    ' Unit price is the line net divided by the quantity, or the line net when the
                    ' quantity is zero. For example, quantity 3 with net 30 gives a unit price of 10.
                    oIt.Fields.Item("UNIT_PRICE").Value = UnitPrice(oiL)
                    oIt.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(oiL.Net)
                    oIt.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(oiL.Net)
                    oIt.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(oiL.VAT)
                    oIt.Fields.Item("NOMINAL_CODE").Value = oiL.Nominal
                    ' VATDesc must convert to Short, and VATRate and Department to Double; a value
                    ' that won't convert throws, and the catch logs the message and returns 0 with
                    ' nothing written.
                    oIt.Fields.Item("TAX_CODE").Value = CShort(oiL.VATDesc)
                    oIt.Fields.Item("TAX_RATE").Value = CDbl(oiL.VATRate)
                    oIt.Fields.Item("DEPT_NUMBER").Value = CDbl(oiL.Department)
                    oiL = Nothing
                Next

                oInv.Header("INVOICE_DATE").Value = PostingDate
                oInv.Header("NOTES_1").Value = ""
                oInv.Header("NOTES_2").Value = ""
                oInv.Header("NOTES_3").Value = ""
                oInv.Header("TAKEN_BY").Value = ""
                oInv.Header("ORDER_NUMBER").Value = i.OrderNumber
                oInv.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oInv.Header("PAYMENT_REF").Value = ""
                oInv.Header("GLOBAL_NOM_CODE").Value = ""
                oInv.Header("GLOBAL_DETAILS").Value = ""
                oInv.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                ' Header totals come from the invoice's own totals, not from summing the lines, so
                ' they must agree with the lines set above.
                oInv.Header("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oInv.Header("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)

                oIn = oWS.CreateObject("SalesRecord")
                oIn.Fields.Item("ACCOUNT_REF").Value = i.AccRef

                ' Setting ACCOUNT_REF and calling Find locates the customer by key; on a match its
                ' name, addresses, phone, contact and default tax code are copied into the header.
                If oIn.Find(False) Then
                    oInv.Header("ACCOUNT_REF").Value = CStr(oIn.Fields.Item("ACCOUNT_REF").Value)
                    oInv.Header("NAME").Value = CStr(oIn.Fields.Item("NAME").Value)
                    oInv.Header("ADDRESS_1").Value = CStr(oIn.Fields.Item("ADDRESS_1").Value)
                    oInv.Header("ADDRESS_2").Value = CStr(oIn.Fields.Item("ADDRESS_2").Value)
                    oInv.Header("ADDRESS_3").Value = CStr(oIn.Fields.Item("ADDRESS_3").Value)
                    oInv.Header("ADDRESS_4").Value = CStr(oIn.Fields.Item("ADDRESS_4").Value)
                    oInv.Header("ADDRESS_5").Value = CStr(oIn.Fields.Item("ADDRESS_5").Value)
                    oInv.Header("DEL_ADDRESS_1").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_1").Value)
                    oInv.Header("DEL_ADDRESS_2").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_2").Value)
                    oInv.Header("DEL_ADDRESS_3").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_3").Value)
                    oInv.Header("DEL_ADDRESS_4").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_4").Value)
                    oInv.Header("DEL_ADDRESS_5").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_5").Value)
                    oInv.Header("CUST_TEL_NUMBER").Value = CStr(oIn.Fields.Item("TELEPHONE").Value)
                    oInv.Header("CONTACT_NAME").Value = CStr(oIn.Fields.Item("CONTACT_NAME").Value)
                    oInv.Header("GLOBAL_TAX_CODE").Value = CShort(oIn.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    ' A missing customer is logged, but the posting still goes ahead without these
                    ' header fields.
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                If Not (Trial) Then
                    ' On success the invoice takes the new number as its reference and status 3;
                    ' on failure the engine's last error text, when not empty, is logged after the
                    ' general message.
                    If oInv.Update Then
                        i.InvoiceRef = CStr(custInvCount)
                        i.InvoiceStatus = 3

                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)
                    End If

                End If
            Else
                oInv = oWS.CreateObject("InvoicePost")
                oInv.Type = CType(279, SageDataObject320.InvoiceType)

                custInvCount = oInv.GetNextNumber()
                oInv.Header("INVOICE_NUMBER").Value = custInvCount

                For irow = 0 To i.Lines.Count - 1
                    Dim oiL As InvoiceLine = i.Lines(irow)
                    oIt = oInv.Items.Add()
                    ' Unlike the first branch, the item text here is cut to 150 characters.
                    oIt.Text = Mid(oiL.Details, 1, 150)
                    If DescMode = 0 Then
                        oIt.Fields.Item("DESCRIPTION").Value = Mid(oiL.ctLineType, 1, 50)
                    Else
                        oIt.Fields.Item("DESCRIPTION").Value = Mid(oiL.Details, 1, 50)
                    End If
                    oIt.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(oiL.Quantity)
                    oIt.Fields.Item("UNIT_PRICE").Value = UnitPrice(oiL)
                    oIt.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(oiL.Net)
                    oIt.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(oiL.Net)
                    oIt.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(oiL.VAT)
                    oIt.Fields.Item("NOMINAL_CODE").Value = oiL.Nominal
                    oIt.Fields.Item("TAX_CODE").Value = CShort(oiL.VATDesc)
                    oIt.Fields.Item("TAX_RATE").Value = CDbl(oiL.VATRate)
                    ' Department is converted to Integer here, while the first branch converts it
                    ' to Double.
                    oIt.Fields.Item("DEPT_NUMBER").Value = CInt(oiL.Department)
                    oiL = Nothing
                Next

                oInv.Header("INVOICE_DATE").Value = PostingDate
                oInv.Header("NOTES_1").Value = ""
                oInv.Header("NOTES_2").Value = ""
                oInv.Header("NOTES_3").Value = ""
                oInv.Header("TAKEN_BY").Value = ""
                oInv.Header("ORDER_NUMBER").Value = ""
                oInv.Header("CUST_ORDER_NUMBER").Value = ""
                oInv.Header("PAYMENT_REF").Value = ""
                oInv.Header("GLOBAL_NOM_CODE").Value = ""
                oInv.Header("GLOBAL_DETAILS").Value = ""
                oInv.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Totals are made positive, so a net of -120 is sent as 120; the line amounts set
                ' in the loop above keep their signs.
                oInv.Header("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oInv.Header("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))

                oIn = oWS.CreateObject("SalesRecord")

                oIn.Fields.Item("ACCOUNT_REF").Value = i.AccRef


                ' Same customer lookup and missing-record handling as the first branch.
                If oIn.Find(False) Then
                    oInv.Header("ACCOUNT_REF").Value = CStr(oIn.Fields.Item("ACCOUNT_REF").Value)
                    oInv.Header("NAME").Value = CStr(oIn.Fields.Item("NAME").Value)
                    oInv.Header("ADDRESS_1").Value = CStr(oIn.Fields.Item("ADDRESS_1").Value)
                    oInv.Header("ADDRESS_2").Value = CStr(oIn.Fields.Item("ADDRESS_2").Value)
                    oInv.Header("ADDRESS_3").Value = CStr(oIn.Fields.Item("ADDRESS_3").Value)
                    oInv.Header("ADDRESS_4").Value = CStr(oIn.Fields.Item("ADDRESS_4").Value)
                    oInv.Header("ADDRESS_5").Value = CStr(oIn.Fields.Item("ADDRESS_5").Value)
                    oInv.Header("DEL_ADDRESS_1").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_1").Value)
                    oInv.Header("DEL_ADDRESS_2").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_2").Value)
                    oInv.Header("DEL_ADDRESS_3").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_3").Value)
                    oInv.Header("DEL_ADDRESS_4").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_4").Value)
                    oInv.Header("DEL_ADDRESS_5").Value = CStr(oIn.Fields.Item("DEL_ADDRESS_5").Value)
                    oInv.Header("CUST_TEL_NUMBER").Value = CStr(oIn.Fields.Item("TELEPHONE").Value)
                    oInv.Header("CONTACT_NAME").Value = CStr(oIn.Fields.Item("CONTACT_NAME").Value)
                    oInv.Header("GLOBAL_TAX_CODE").Value = CShort(oIn.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If

                If Not (Trial) Then
                    If oInv.Update Then
                        i.InvoiceRef = CStr(custInvCount)
                        i.InvoiceStatus = 3

                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)
                    End If

                End If
            End If


            Return custInvCount

        Catch ex As Exception

            AddError(ex.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Creates one customer record from the Customer and returns 1 if Update succeeds, or 0 on any
    ''' failure, each failure logged with the account reference.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer
        Dim ret As Integer = 0
        Try

            Dim oCus As SageDataObject320.SalesRecord

            oCus = oWS.CreateObject("SalesRecord")

            ' AddNew must succeed before fields are set; a false result is logged the same way as
            ' a failed Update.
            If oCus.AddNew = True Then
                oCus.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                oCus.Fields.Item("NAME").Value = i.AccName
                oCus.Fields.Item("ADDRESS_1").Value = i.Address1
                oCus.Fields.Item("ADDRESS_2").Value = i.Address2
                oCus.Fields.Item("ADDRESS_3").Value = i.Address3
                oCus.Fields.Item("ADDRESS_4").Value = i.Address4
                oCus.Fields.Item("ADDRESS_5").Value = i.Address5
                oCus.Fields.Item("CONTACT_NAME").Value = i.ContactName
                ' Telephone and fax are cut to 40 characters; the other text fields are passed as
                ' given.
                oCus.Fields.Item("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                oCus.Fields.Item("FAX").Value = Mid(i.Fax, 1, 40)
                oCus.Fields.Item("E_MAIL").Value = i.Email
                oCus.Fields.Item("ANALYSIS_1").Value = ""
                oCus.Fields.Item("ANALYSIS_2").Value = ""
                oCus.Fields.Item("ANALYSIS_3").Value = ""
                ' Terms, the terms-agreed flag and the country code come from base-class settings;
                ' analysis fields and VAT number are blank, nominal code is "0" and department 0.
                oCus.Fields.Item("TERMS").Value = DefTerms
                oCus.Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                oCus.Fields.Item("DEF_NOM_CODE").Value = "0"
                oCus.Fields.Item("DEPT_NUMBER").Value = 0
                oCus.Fields.Item("VAT_REG_NUMBER").Value = ""
                oCus.Fields.Item("COUNTRY_CODE").Value = CountryCode
                ' The account opening date is the posting date, not the current date.
                oCus.Fields.Item("ACCOUNT_OPENED").Value = PostingDate

                If oCus.Update Then
                    ret = 1
                Else
                    AddError("Couldn't Create the customer record for " & i.AccRef)
                    If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)
                    ret = 0

                End If
            Else
                AddError("Couldn't Create the customer record for " & i.AccRef)
                If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)
                ret = 0

            End If

        Catch ex As Exception

            ' i can be Nothing when the list holds a null entry; reading AccRef would then throw
            ' again inside the handler, so only the message is logged.
            If i IsNot Nothing Then
                AddError("Couldn't Create the customer record for " & i.AccRef)
                AddError(ex.Message)

            Else
                AddError(ex.Message)

            End If

            ret = 0

        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Tries to add every customer in CustomersToAdd and returns how many succeeded, or 0 if the
    ''' list is Nothing. Added customers are removed from the list, so failures stay in it for a
    ''' later call.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim irow As Integer = 0
        Dim succeeded As Integer = 0

        Try
            If (CustomersToAdd Is Nothing) Then
                Return 0
            End If
            ' Walking from the end keeps indices valid while removing: with three entries,
            ' removing index 2 and then 1 leaves index 0 where the loop still expects it.
            For irow = CustomersToAdd.Count - 1 To 0 Step -1

                If AddOneCustomer(CustomersToAdd(irow)) = 1 Then
                    succeeded += 1
                    CustomersToAdd.Remove(CustomersToAdd(irow))
                End If

            Next

            Return succeeded

        Catch ex As Exception
            ' An exception here returns 0 even if some customers were already added and removed
            ' from the list.
            AddError(ex.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when a sales record with the given reference exists; an exception also
    ''' gives False, so it can't be told apart from a missing record.
    ''' </summary>
    Public Overrides Function CheckCustomer(accref As String) As Boolean
        Try
            Dim oCus As SageDataObject320.SalesRecord = oWS.CreateObject("SalesRecord")
            ' Only the first 8 characters are searched, so "ABCDEFGHIJ" is looked up as
            ' "ABCDEFGH".
            oCus.Fields.Item("ACCOUNT_REF").Value = Mid(accref, 1, 8)
            If oCus.Find(False) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function

        ''' <summary>
        ''' Returns the company name on success and "" on a failed connect or an exception, but for
        ''' "Username is already in use", which is returned as it is.
        ''' </summary>
        Public Overrides Function LogOnAccounts(User As String, Pwd As String) As String
            Dim sComp As String = ""
            Try


                Dim oSet As SageDataObject320.SetupData


                ' Each call creates a new engine and workspace and overwrites oSDO and oWS, so a
                ' workspace from an earlier logon is not disconnected here.
                oSDO = New SageDataObject320.SDOEngine
                ' The workspace name is "TRE" plus the current date and time to the second, and
                ' the same name is passed to Connect.
                Dim wsName As String = "TRE" & Format(Now(), "ddMMyyyhhmmss")
                oWS = oSDO.Workspaces.Add(wsName)
                ' An empty data path skips Connect entirely and shows an error box.
                If szDataPath <> "" Then
                    If oWS.Connect(szDataPath, User, Pwd, wsName) Then
                        oSet = oWS.CreateObject("SetUpData")
                        ' The company name is read from the setup record and stored on the base
                        ' class as well as returned.
                        CompanyName = oSet.Fields.Item("NAME").Value
                        sComp = CompanyName
                        Connected = True

                    Else
                        Connected = False

                        ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                        sComp = ""
                        Connected = False

                    End If
                Else
                    Connected = False

                    ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                    sComp = ""
                    Connected = False

                End If


                Return sComp

            Catch ex As Exception

                ' This one message is handed back to the caller instead of being shown, so the
                ' caller must tell it apart from a company name.
                If ex.Message = "Username is already in use" Then
                    Return ex.Message
                Else
                    ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
                    Return ""
                End If
            End Try

        End Function


    ''' <summary>
    ''' Disconnects and releases the workspace, drops the engine and clears both connection flags.
    ''' It can run when no logon happened, because oWS and oSDO are checked for Nothing.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try


            If oWS IsNot Nothing Then
                ' If Disconnect throws, oWS stays set and the flags are not cleared; the error is
                ' shown in a box.
                oWS.Disconnect()
                oWS = Nothing
            End If

            If oSDO IsNot Nothing Then oSDO = Nothing
            iConnected = False
            Connected = False

        Catch ex As Exception

            ctErrorBox(ex.Message & " in sg31Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


End Class
