' Posts invoices and credit notes into a Sage company, adds and looks up customer records, and
' opens and closes the connection, all through the Sage Data Objects library. LogOnAccounts must
' run first, because it creates the engine and workspace that the other methods reuse through the
' shared oSDO and oWS fields; Disconnect releases them again. Posting builds an InvoicePost from
' the invoice's lines, fills its header from the matching customer record, and writes it only when
' not in trial mode. Most failures are recorded through AddError or shown in a message box instead
' of being thrown to the caller.
Imports System.IO
Imports System.Windows.Forms
Imports SageDataObject220
Partial Public Class SG22
    Inherits SageBase


    ''' <summary>
    ''' Set only by Disconnect in this class; logon state is otherwise tracked through the inherited
    ''' Connected property.
    ''' </summary>
    Dim iConnected As Boolean = False
    ''' <summary>
    ''' Engine created by LogOnAccounts; also read for LastError.Text after a failed Update so the
    ''' library's reason can be added to the errors.
    ''' </summary>
    Dim oSDO As SDOEngine
    ''' <summary>
    ''' Workspace opened by LogOnAccounts and used by every CreateObject call here; while it is
    ''' Nothing those calls throw and fall into each method's Catch.
    ''' </summary>
    Dim oWS As WorkSpace
    ''' <summary>
    ''' Returns the number taken from GetNextNumber, or 0 when an exception is caught. If Update
    ''' fails, that number is still returned but the invoice's InvoiceRef and InvoiceStatus stay
    ''' unchanged, so callers must check those values or the error list rather than rely on the
    ''' result.
    ''' </summary>
    Public Overrides Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As Invoice) As Integer

        Dim oInvPost As InvoicePost
        Dim oInvPostItem As InvoiceItem
        Dim oLine As InvoiceLine
        Dim oCust As SalesRecord
        Dim j As Integer
        Dim InvNo As Integer = 0

        Try

            ' InvoiceType 0 or 1 posts a product invoice; 2 or more takes the Else branch and
            ' posts a product credit note.
            If i.InvoiceType < 2 Then 'Sales Invoice
                oInvPost = oWS.CreateObject("InvoicePost")
                oInvPost.Type = InvoiceType.sdoProductInvoice
                ' The number is taken before the lines are added, so that in trial mode a number
                ' can still be returned even though nothing is written.
                InvNo = oInvPost.GetNextNumber
                oInvPost.Header("INVOICE_NUMBER").Value = InvNo
                For j = 0 To i.Lines.Count - 1
                    oLine = i.Lines(j)

                    oInvPostItem = oInvPost.Items.Add

                    oInvPostItem.Text = oLine.Details
                    ' DescMode 0 takes the description from the line type and any other value from
                    ' the details; either is cut to its first 50 characters.
                    If Me.DescMode = 0 Then oInvPostItem.Fields("DESCRIPTION").Value = Mid(oLine.ctLineType, 1, 50) Else oInvPostItem.Fields("DESCRIPTION").Value = Mid(oLine.Details, 1, 50)
                    oInvPostItem.Fields("QTY_ORDER").Value = CDbl(oLine.Quantity)

                    ' UNIT_PRICE gets the line net divided by quantity. For example, quantity 2
                    ' and net 10.00 give a unit price of 5.00 and a net amount of 10.00. A zero
                    ' quantity keeps the whole line net.
                    oInvPostItem.Fields("UNIT_PRICE").Value = UnitPrice(oLine)
                    oInvPostItem.Fields("NET_AMOUNT").Value = CDbl(oLine.Net)

                    oInvPostItem.Fields("FULL_NET_AMOUNT").Value = CDbl(oLine.Net)

                    oInvPostItem.Fields("TAX_AMOUNT").Value = CDbl(oLine.VAT)

                    oInvPostItem.Fields("NOMINAL_CODE").Value = oLine.Nominal
                    ' CShort needs VATDesc to hold a numeric tax code such as "1"; text that is
                    ' not numeric throws, and the Catch then records the message and returns 0 for
                    ' the whole invoice.
                    oInvPostItem.Fields("TAX_CODE").Value = CShort(oLine.VATDesc)
                    oInvPostItem.Fields("TAX_RATE").Value = CDbl(oLine.VATRate)


                    oInvPostItem.Fields("DEPT_NUMBER").Value = CInt(oLine.Department)

                    oLine = Nothing
                Next

                ' Every invoice in a run is dated with the shared PostingDate rather than any date
                ' of its own.
                oInvPost.Header("INVOICE_DATE").Value = PostingDate


                oInvPost.Header("NOTES_1").Value = ""
                oInvPost.Header("NOTES_2").Value = ""
                oInvPost.Header("NOTES_3").Value = ""
                oInvPost.Header("TAKEN_BY").Value = ""
                oInvPost.Header("ORDER_NUMBER").Value = i.OrderNumber
                oInvPost.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber

                oInvPost.Header("PAYMENT_REF").Value = ""

                oInvPost.Header("GLOBAL_NOM_CODE").Value = ""
                oInvPost.Header("GLOBAL_DETAILS").Value = ""



                ' Type code 2 marks a sales invoice here, and 4 marks a credit note in the other
                ' branch.
                oInvPost.Header("INVOICE_TYPE_CODE").Value = CByte(2)  ' Invoice


                oInvPost.Header("ITEMS_NET").Value = CDbl(i.InvoiceNet)
                oInvPost.Header("ITEMS_TAX").Value = CDbl(i.InvoiceVAT)

                ' The customer is looked up by ACCOUNT_REF so that name, addresses, contact and
                ' default tax code are copied into the header from the Sage record, not from the
                ' invoice.
                oCust = oWS.CreateObject("SalesRecord")


                oCust.Fields("ACCOUNT_REF").Value = i.AccRef
                If oCust.Find Then
                    oInvPost.Header("ACCOUNT_REF").Value = CStr(oCust.Fields("ACCOUNT_REF").Value)
                    oInvPost.Header("NAME").Value = CStr(oCust.Fields("NAME").Value)

                    oInvPost.Header("ADDRESS_1").Value = CStr(oCust.Fields("ADDRESS_1").Value)
                    oInvPost.Header("ADDRESS_2").Value = CStr(oCust.Fields("ADDRESS_2").Value)
                    oInvPost.Header("ADDRESS_3").Value = CStr(oCust.Fields("ADDRESS_3").Value)
                    oInvPost.Header("ADDRESS_4").Value = CStr(oCust.Fields("ADDRESS_4").Value)
                    oInvPost.Header("ADDRESS_5").Value = CStr(oCust.Fields("ADDRESS_5").Value)

                    oInvPost.Header("DEL_ADDRESS_1").Value = CStr(oCust.Fields("DEL_ADDRESS_1").Value)
                    oInvPost.Header("DEL_ADDRESS_2").Value = CStr(oCust.Fields("DEL_ADDRESS_2").Value)
                    oInvPost.Header("DEL_ADDRESS_3").Value = CStr(oCust.Fields("DEL_ADDRESS_3").Value)
                    oInvPost.Header("DEL_ADDRESS_4").Value = CStr(oCust.Fields("DEL_ADDRESS_4").Value)
                    oInvPost.Header("DEL_ADDRESS_5").Value = CStr(oCust.Fields("DEL_ADDRESS_5").Value)

                    oInvPost.Header("CUST_TEL_NUMBER").Value = CStr(oCust.Fields("TELEPHONE").Value)
                    oInvPost.Header("CONTACT_NAME").Value = CStr(oCust.Fields("CONTACT_NAME").Value)
                    oInvPost.Header("GLOBAL_TAX_CODE").Value = CShort(oCust.Fields("DEF_TAX_CODE").Value)
                Else
                    ' Posting still continues without the customer header fields; whether Update
                    ' then accepts the invoice is left to the library.
                    Me.AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                ' In trial mode the whole post is built and checked for exceptions, but Update is
                ' never called, so nothing is saved and the invoice keeps its status.
                If Not Trial Then
                    If oInvPost.Update Then
                        i.InvoiceRef = InvNo
                        i.InvoiceStatus = InvoiceStatuses.Posted

                    Else
                        Me.AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' Two errors may be added for one failure: the generic message first, then
                        ' the library's own text when there is any.
                        If oSDO.LastError.Text.Length > 0 Then Me.AddError(oSDO.LastError.Text)
                    End If
                End If

            Else 'Credit Note
                ' Same steps as the invoice branch, except the type, type code 4, blank order
                ' numbers and absolute header totals.
                oInvPost = oWS.CreateObject("InvoicePost")
                oInvPost.Type = InvoiceType.sdoProductCredit
                InvNo = oInvPost.GetNextNumber

                oInvPost.Header("INVOICE_NUMBER").Value = InvNo
                For j = 0 To i.Lines.Count - 1
                    oLine = i.Lines(j)

                    oInvPostItem = oInvPost.Items.Add

                    oInvPostItem.Text = oLine.Details
                    If Me.DescMode = 0 Then oInvPostItem.Fields("DESCRIPTION").Value = Mid(oLine.ctLineType, 1, 50) Else oInvPostItem.Fields("DESCRIPTION").Value = Mid(oLine.Details, 1, 50)
                    oInvPostItem.Fields("QTY_ORDER").Value = CDbl(oLine.Quantity)

                    oInvPostItem.Fields("UNIT_PRICE").Value = UnitPrice(oLine)
                    oInvPostItem.Fields("NET_AMOUNT").Value = CDbl(oLine.Net)

                    oInvPostItem.Fields("FULL_NET_AMOUNT").Value = CDbl(oLine.Net)

                    oInvPostItem.Fields("TAX_AMOUNT").Value = CDbl(oLine.VAT)

                    oInvPostItem.Fields("NOMINAL_CODE").Value = oLine.Nominal
                    oInvPostItem.Fields("TAX_CODE").Value = CShort(oLine.VATDesc)
                    oInvPostItem.Fields("TAX_RATE").Value = CDbl(oLine.VATRate)

                    oInvPostItem.Fields("DEPT_NUMBER").Value = CDbl(oLine.Department)

                    oLine = Nothing
                Next

                oInvPost.Header("INVOICE_DATE").Value = PostingDate


                oInvPost.Header("NOTES_1").Value = ""
                oInvPost.Header("NOTES_2").Value = ""
                oInvPost.Header("NOTES_3").Value = ""
                oInvPost.Header("TAKEN_BY").Value = ""
                oInvPost.Header("ORDER_NUMBER").Value = ""
                oInvPost.Header("CUST_ORDER_NUMBER").Value = ""

                oInvPost.Header("PAYMENT_REF").Value = ""

                oInvPost.Header("GLOBAL_NOM_CODE").Value = ""
                oInvPost.Header("GLOBAL_DETAILS").Value = ""

                oInvPost.Header("INVOICE_TYPE_CODE").Value = CByte(4)  ' Sales Credit


                ' Header totals are made positive, so an InvoiceNet of -120.00 is posted as
                ' 120.00.
                oInvPost.Header("ITEMS_NET").Value = CDbl(Math.Abs(i.InvoiceNet))
                oInvPost.Header("ITEMS_TAX").Value = CDbl(Math.Abs(i.InvoiceVAT))

                oCust = oWS.CreateObject("SalesRecord")


                oCust.Fields("ACCOUNT_REF").Value = i.AccRef
                If oCust.Find Then
                    oInvPost.Header("ACCOUNT_REF").Value = CStr(oCust.Fields("ACCOUNT_REF").Value)
                    oInvPost.Header("NAME").Value = CStr(oCust.Fields("NAME").Value)

                    oInvPost.Header("ADDRESS_1").Value = CStr(oCust.Fields("ADDRESS_1").Value)
                    oInvPost.Header("ADDRESS_2").Value = CStr(oCust.Fields("ADDRESS_2").Value)
                    oInvPost.Header("ADDRESS_3").Value = CStr(oCust.Fields("ADDRESS_3").Value)
                    oInvPost.Header("ADDRESS_4").Value = CStr(oCust.Fields("ADDRESS_4").Value)
                    oInvPost.Header("ADDRESS_5").Value = CStr(oCust.Fields("ADDRESS_5").Value)

                    oInvPost.Header("DEL_ADDRESS_1").Value = CStr(oCust.Fields("DEL_ADDRESS_1").Value)
                    oInvPost.Header("DEL_ADDRESS_2").Value = CStr(oCust.Fields("DEL_ADDRESS_2").Value)
                    oInvPost.Header("DEL_ADDRESS_3").Value = CStr(oCust.Fields("DEL_ADDRESS_3").Value)
                    oInvPost.Header("DEL_ADDRESS_4").Value = CStr(oCust.Fields("DEL_ADDRESS_4").Value)
                    oInvPost.Header("DEL_ADDRESS_5").Value = CStr(oCust.Fields("DEL_ADDRESS_5").Value)

                    oInvPost.Header("CUST_TEL_NUMBER").Value = CStr(oCust.Fields("TELEPHONE").Value)
                    oInvPost.Header("CONTACT_NAME").Value = CStr(oCust.Fields("CONTACT_NAME").Value)
                    oInvPost.Header("GLOBAL_TAX_CODE").Value = CShort(oCust.Fields("DEF_TAX_CODE").Value)
                Else
                    Me.AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                If Not Trial Then
                    If oInvPost.Update Then
                        i.InvoiceRef = InvNo
                        i.InvoiceStatus = InvoiceStatuses.Posted

                    Else
                        Me.AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then Me.AddError(oSDO.LastError.Text)
                    End If
                End If

            End If
            ' Reached for both invoices and credit notes, in trial and live mode alike.
            Return InvNo


        Catch ex As Exception
            Me.AddError(ex.Message)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Returns how many customers were created. Each one that is saved is removed from
    ''' CustomersToAdd, so after the call the list holds only the failures, which a later call can
    ''' try again.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim CustNo As Integer
        Dim c As Customer

        Try

            ' With no list there is nothing to add, so the count is 0 rather than an exception.
            If CustomersToAdd Is Nothing Then
                Return 0
            End If

            ' The loop runs from the end because successful records are removed from the list
            ' during the loop; removing at or after the current index leaves the items still to be
            ' visited at their indexes.
            For i As Integer = CustomersToAdd.Count - 1 To 0 Step -1

                Dim oCust As SalesRecord = oWS.CreateObject("SalesRecord")
                c = CustomersToAdd(i)
                If oCust.AddNew Then
                    oCust.Fields("ACCOUNT_REF").Value = c.AccRef
                    oCust.Fields("NAME").Value = c.AccName
                    oCust.Fields("ADDRESS_1").Value = c.Address1
                    oCust.Fields("ADDRESS_2").Value = c.Address2
                    oCust.Fields("ADDRESS_3").Value = c.Address3
                    oCust.Fields("ADDRESS_4").Value = c.Address4
                    oCust.Fields("ADDRESS_5").Value = c.Address5
                    oCust.Fields("CONTACT_NAME").Value = c.ContactName
                    ' Telephone and fax are cut to their first 40 characters; other text fields
                    ' are passed as they stand.
                    oCust.Fields("TELEPHONE").Value = Mid(c.Telephone, 1, 40)
                    oCust.Fields("FAX").Value = Mid(c.Fax, 1, 40)
                    oCust.Fields("ANALYSIS_1").Value = ""
                    oCust.Fields("ANALYSIS_2").Value = ""
                    oCust.Fields("ANALYSIS_3").Value = ""
                    ' Terms, the agreed flag, country code and opening date come from the shared
                    ' settings, not from the Customer object.
                    oCust.Fields("TERMS").Value = Me.DefTerms
                    oCust.Fields("TERMS_AGREED_FLAG").Value = Me.AggreeTerms
                    oCust.Fields("DEF_NOM_CODE").Value = "0"
                    oCust.Fields("DEPT_NUMBER").Value = 0
                    oCust.Fields("VAT_REG_NUMBER").Value = ""
                    oCust.Fields("COUNTRY_CODE").Value = Me.CountryCode
                    oCust.Fields("ACCOUNT_OPENED").Value = Me.PostingDate

                    If oCust.Update Then
                        CustNo += 1
                        ' Removal happens only after Update succeeds, so a failed customer stays
                        ' in the list.
                        CustomersToAdd.Remove(c)
                    Else
                        Me.AddError("Couldn't Create the customer record for " & c.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then Me.AddError(oSDO.LastError.Text)
                    End If
                Else
                    Me.AddError("Couldn't Create the customer record for " & c.AccRef)
                    If oSDO.LastError.Text.Length > 0 Then Me.AddError(oSDO.LastError.Text)
                End If
            Next
            Return CustNo

        Catch ex As Exception
            ' An exception discards the running count and returns 0, even though customers saved
            ' earlier in the loop have already been removed from the list.
            Module1.ctErrorBox(ex.Message & " in AddNewCustomers", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' True only when Find locates a record whose ACCOUNT_REF equals accref; an exception, such as
    ''' oWS still being Nothing before logon, shows an error box and gives False.
    ''' </summary>
    Public Overrides Function CheckCustomer(ByVal accref As String) As Boolean


        Try

            Dim oCust As SalesRecord = oWS.CreateObject("SalesRecord")
            oCust.Fields("ACCOUNT_REF").Value = accref
            If oCust.Find Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Module1.ctErrorBox(ex.Message & " in CheckCustomer", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the company name on success and an empty string on any failure, and sets Connected
    ''' to match.
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String

        Dim oSetup As SetupData
        Dim Sesh As String
        Dim Opened As String = ""
        Try

            oSDO = New SDOEngine
            ' The timestamp makes the workspace and session name differ from one logon to the
            ' next, to the second.
            Sesh = "TRE" & Format(DateAndTime.Now, "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(Sesh)
            ' SelectCompany returns the chosen data path; an empty result keeps the existing
            ' szDataPath, while a non-empty result replaces it.
            Opened = oSDO.SelectCompany(Me.szDataPath)

            If Opened <> "" Then Me.szDataPath = Opened

            ' An empty path means neither the setting nor SelectCompany gave a company, so no
            ' connection is attempted.
            If Me.szDataPath <> "" Then
                If oWS.Connect(szDataPath, User, Pwd, Sesh) = True Then
                    oSetup = oWS.CreateObject("SetUpData")
                    ' The company name is read from the setup record only after Connect succeeds,
                    ' and it becomes the method's result.
                    Me.CompanyName = oSetup.Fields("NAME").Value()
                    Opened = Me.CompanyName
                    Me.Connected = True
                Else
                    Me.Connected = False
                    ' The library's own error text is shown to the user instead of being added to
                    ' the error list.
                    Module1.ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    Opened = ""
                    Me.Connected = False
                    Return Opened
                End If
            Else
                Me.Connected = False
                Module1.ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                Opened = ""
                Me.Connected = False
            End If
            Return Opened

        Catch ex As Exception
            Module1.ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Closes the workspace and drops both library references so the next LogOnAccounts starts from
    ''' scratch.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try
            ' The checks let Disconnect run when no logon happened; then only the two flags are
            ' reset.
            If oWS IsNot Nothing Then
                oWS.Disconnect()
                oWS = Nothing
            End If
            If oSDO IsNot Nothing Then oSDO = Nothing
            iConnected = False
            Me.Connected = False

        Catch ex As Exception
            Module1.ctErrorBox(ex.Message & " in sg23Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


End Class
