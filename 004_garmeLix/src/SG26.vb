' Posts invoices and credits, adds customer accounts and looks up account references through the
' SageDataObject260 library, as the SG26 implementation of SageBase. LogOnAccounts must run first:
' it creates the SDOEngine and a connected WorkSpace in oSDO and oWS, and the posting and customer
' methods use that workspace to create InvoicePost and SalesRecord objects. PostOneInvoice copies
' an invoice's lines and totals into an InvoicePost, fills the header from the customer's
' SalesRecord and writes it unless on a trial run. AddNewCustomers works through the pending
' customer list with AddOneCustomer. Failures are recorded through AddError instead of being
' thrown, and Disconnect releases the workspace and engine.
Imports SageDataObject260

Public Class SG26
    Inherits SageBase
    Private iConnected As Boolean = False
    ''' <summary>
    ''' Engine and workspace stay Nothing until LogOnAccounts runs; any call before then raises a
    ''' NullReferenceException inside the callers' Try blocks, so posting returns 0 and
    ''' CheckCustomer returns False.
    ''' </summary>
    Private oSDO As SDOEngine
    Private oWS As WorkSpace

    ''' <summary>
    ''' Returns the number taken from GetNextNumber, even on a trial run or a failed Update; only an
    ''' exception returns 0. The invoice is changed only after a successful Update, when it gets the
    ''' new reference and status 3.
    ''' </summary>
    Public Overrides Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As garmeLix.Invoice) As Integer
        Dim o As SalesRecord
        Dim lInvoice As Integer = 0
        Dim x As Integer = 0

        Try
            ' InvoiceType 0 or 1 takes this branch; 2 or higher goes to the credit branch, which
            ' uses type code 279 instead of 264 and INVOICE_TYPE_CODE 4 instead of 2.
            If i.InvoiceType < 2 Then
                Dim oII As InvoicePost    'this is the main invoice object
                Dim oInv As InvoiceItem
                oII = oWS.CreateObject("InvoicePost")
                oII.Type = 264
                ' The number is taken before anything is posted, so a trial run still consumes a
                ' lookup and reports a number that was never written.
                lInvoice = oII.GetNextNumber
                oII.Header("INVOICE_NUMBER").Value = lInvoice
                For x = 0 To i.Lines.Count - 1
                    Dim l As InvoiceLine
                    l = i.Lines(x)

                    oInv = oII.Items.Add()
                    oInv.Text = l.Details
                    ' DescMode picks the source of the 50-character description: 0 uses
                    ' ctLineType, anything else uses Details. Mid(s, 1, 50) keeps the first 50
                    ' characters, and a shorter string passes through whole.
                    If DescMode = 0 Then
                        oInv.Fields("DESCRIPTION").Value = Mid(l.ctLineType, 1, 50)
                    Else
                        oInv.Fields("DESCRIPTION").Value = Mid(l.Details, 1, 50)
                    End If
                    oInv.Fields("QTY_ORDER").Value = CDbl(l.Quantity)
                    oInv.Fields("UNIT_PRICE").Value = UnitPrice(l)
                    oInv.Fields("NET_AMOUNT").Value = CDbl(l.Net)
                    oInv.Fields("FULL_NET_AMOUNT").Value = CDbl(l.Net)
                    oInv.Fields("TAX_AMOUNT").Value = CDbl(l.VAT)
                    oInv.Fields("NOMINAL_CODE").Value = l.Nominal
                    ' CShort on VATDesc needs a numeric string such as "1"; a value like "T1"
                    ' throws, which ends the whole post with a return of 0 and nothing written.
                    oInv.Fields("TAX_CODE").Value = CShort(l.VATDesc)
                    oInv.Fields("TAX_RATE").Value = CDbl(l.VATRate)
                    oInv.Fields("DEPT_NUMBER").Value = CDbl(l.Department)


                    l = Nothing
                Next
                oII.Header("INVOICE_DATE").Value = PostingDate
                oII.Header("NOTES_1").Value = ""
                oII.Header("NOTES_2").Value = ""
                oII.Header("NOTES_3").Value = ""
                oII.Header("TAKEN_BY").Value = ""
                oII.Header("ORDER_NUMBER").Value = i.OrderNumber
                oII.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oII.Header("PAYMENT_REF").Value = ""
                oII.Header("GLOBAL_NOM_CODE").Value = ""
                oII.Header("GLOBAL_DETAILS").Value = ""
                oII.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                oII.Header("ITEMS_NET").Value = CDbl(i.InvoiceNet)
                oII.Header("ITEMS_TAX").Value = CDbl(i.InvoiceVAT)
                'Now get the customer record
                o = oWS.CreateObject("SalesRecord")
                ' The customer lookup runs after the lines and totals, so a missing account only
                ' adds an error. The post still goes ahead without the account, name and address
                ' header fields.
                o.Fields("ACCOUNT_REF").Value = i.AccRef
                If (o.Find()) Then
                    'get the data from that record
                    oII.Header("ACCOUNT_REF").Value = CStr(o.Fields("ACCOUNT_REF").Value)
                    oII.Header("NAME").Value = CStr(o.Fields("NAME").Value)
                    oII.Header("ADDRESS_1").Value = CStr(o.Fields("ADDRESS_1").Value)
                    oII.Header("ADDRESS_2").Value = CStr(o.Fields("ADDRESS_2").Value)
                    oII.Header("ADDRESS_3").Value = CStr(o.Fields("ADDRESS_3").Value)
                    oII.Header("ADDRESS_4").Value = CStr(o.Fields("ADDRESS_4").Value)
                    oII.Header("ADDRESS_5").Value = CStr(o.Fields("ADDRESS_5").Value)
                    oII.Header("DEL_ADDRESS_1").Value = CStr(o.Fields("DEL_ADDRESS_1").Value)
                    oII.Header("DEL_ADDRESS_2").Value = CStr(o.Fields("DEL_ADDRESS_2").Value)
                    oII.Header("DEL_ADDRESS_3").Value = CStr(o.Fields("DEL_ADDRESS_3").Value)
                    oII.Header("DEL_ADDRESS_4").Value = CStr(o.Fields("DEL_ADDRESS_4").Value)
                    oII.Header("DEL_ADDRESS_5").Value = CStr(o.Fields("DEL_ADDRESS_5").Value)
                    oII.Header("CUST_TEL_NUMBER").Value = CStr(o.Fields("TELEPHONE").Value)
                    oII.Header("CONTACT_NAME").Value = CStr(o.Fields("CONTACT_NAME").Value)
                    oII.Header("GLOBAL_TAX_CODE").Value = CShort(o.Fields("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                ' On a trial run the InvoicePost is built and checked against the customer but
                ' never updated, so the invoice keeps its reference and status.
                If Trial = False Then
                    If oII.Update() Then
                        i.InvoiceRef = lInvoice
                        i.InvoiceStatus = 3 'this will prevent this invoice from being downloaded again
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' LastError text is added as a second error only when it is non-empty, so
                        ' AddError does not receive a blank message.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If
            Else  'this is a credit
                Dim oII As InvoicePost    'this is the main invoice object
                Dim oInv As InvoiceItem

                oII = oWS.CreateObject("InvoicePost")
                oII.Type = 279

                lInvoice = oII.GetNextNumber
                oII.Header("INVOICE_NUMBER").Value = lInvoice
                For x = 0 To i.Lines.Count - 1
                    Dim l As InvoiceLine
                    l = i.Lines(x)
                    oInv = oII.Items.Add()
                    ' In this branch the line text is cut to its first 150 characters; the invoice
                    ' branch passes Details whole.
                    oInv.Text = Mid(l.Details, 1, 150)
                    If DescMode = 0 Then
                        oInv.Fields("DESCRIPTION").Value = Mid(l.ctLineType, 1, 50)
                    Else
                        oInv.Fields("DESCRIPTION").Value = Mid(l.Details, 1, 50)
                    End If
                    oInv.Fields("QTY_ORDER").Value = CDbl(l.Quantity)
                    oInv.Fields("UNIT_PRICE").Value = UnitPrice(l)
                    oInv.Fields("NET_AMOUNT").Value = CDbl(l.Net)
                    oInv.Fields("FULL_NET_AMOUNT").Value = CDbl(l.Net)
                    oInv.Fields("TAX_AMOUNT").Value = CDbl(l.VAT)
                    oInv.Fields("NOMINAL_CODE").Value = l.Nominal
                    oInv.Fields("TAX_CODE").Value = CShort(l.VATDesc)
                    oInv.Fields("TAX_RATE").Value = CDbl(l.VATRate)
                    oInv.Fields("DEPT_NUMBER").Value = CInt(l.Department)

                    l = Nothing
                Next
                oII.Header("INVOICE_DATE").Value = PostingDate
                oII.Header("NOTES_1").Value = ""
                oII.Header("NOTES_2").Value = ""
                oII.Header("NOTES_3").Value = ""
                oII.Header("TAKEN_BY").Value = ""
                oII.Header("ORDER_NUMBER").Value = ""
                oII.Header("CUST_ORDER_NUMBER").Value = ""
                oII.Header("PAYMENT_REF").Value = ""
                oII.Header("GLOBAL_NOM_CODE").Value = ""
                oII.Header("GLOBAL_DETAILS").Value = ""
                oII.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Only the header totals go through Math.Abs: an InvoiceNet of -120.50 is posted
                ' as ITEMS_NET 120.50. Line amounts go in as stored on each line.
                oII.Header("ITEMS_NET").Value = CDbl(Math.Abs(i.InvoiceNet))
                oII.Header("ITEMS_TAX").Value = CDbl(Math.Abs(i.InvoiceVAT))
                'Now get the customer record
                o = oWS.CreateObject("SalesRecord")
                o.Fields("ACCOUNT_REF").Value = i.AccRef
                If (o.Find()) Then
                    'get the data from that record
                    oII.Header("ACCOUNT_REF").Value = CStr(o.Fields("ACCOUNT_REF").Value)
                    oII.Header("NAME").Value = CStr(o.Fields("NAME").Value)
                    oII.Header("ADDRESS_1").Value = CStr(o.Fields("ADDRESS_1").Value)
                    oII.Header("ADDRESS_2").Value = CStr(o.Fields("ADDRESS_2").Value)
                    oII.Header("ADDRESS_3").Value = CStr(o.Fields("ADDRESS_3").Value)
                    oII.Header("ADDRESS_4").Value = CStr(o.Fields("ADDRESS_4").Value)
                    oII.Header("ADDRESS_5").Value = CStr(o.Fields("ADDRESS_5").Value)
                    oII.Header("DEL_ADDRESS_1").Value = CStr(o.Fields("DEL_ADDRESS_1").Value)
                    oII.Header("DEL_ADDRESS_2").Value = CStr(o.Fields("DEL_ADDRESS_2").Value)
                    oII.Header("DEL_ADDRESS_3").Value = CStr(o.Fields("DEL_ADDRESS_3").Value)
                    oII.Header("DEL_ADDRESS_4").Value = CStr(o.Fields("DEL_ADDRESS_4").Value)
                    oII.Header("DEL_ADDRESS_5").Value = CStr(o.Fields("DEL_ADDRESS_5").Value)
                    oII.Header("CUST_TEL_NUMBER").Value = CStr(o.Fields("TELEPHONE").Value)
                    oII.Header("CONTACT_NAME").Value = CStr(o.Fields("CONTACT_NAME").Value)
                    oII.Header("GLOBAL_TAX_CODE").Value = CShort(o.Fields("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                If Trial = False Then
                    If oII.Update() Then
                        i.InvoiceRef = lInvoice
                        i.InvoiceStatus = 3 'this will prevent this invoice from being downloaded again
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If
            End If
            Return lInvoice
        Catch ex As Exception
            AddError(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Creates one customer account with AddNew, fills it and writes it with Update. It returns 1
    ''' on success and 0 on any failure, which AddNewCustomers uses to decide whether to drop the
    ''' customer from the pending list.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer
        Dim o As SalesRecord
        Try
            o = oWS.CreateObject("SalesRecord")
            If o.AddNew() Then
                o.Fields("ACCOUNT_REF").Value = i.AccRef
                o.Fields("NAME").Value = i.AccName
                o.Fields("ADDRESS_1").Value = i.Address1
                o.Fields("ADDRESS_2").Value = i.Address2
                o.Fields("ADDRESS_3").Value = i.Address3
                o.Fields("ADDRESS_4").Value = i.Address4
                o.Fields("ADDRESS_5").Value = i.Address5
                o.Fields("CONTACT_NAME").Value = i.ContactName
                ' Telephone and fax are cut to their first 40 characters; the other text fields
                ' are written as given.
                o.Fields("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                o.Fields("FAX").Value = Mid(i.Fax, 1, 40)
                o.Fields("ANALYSIS_1").Value = ""
                o.Fields("ANALYSIS_2").Value = ""
                o.Fields("ANALYSIS_3").Value = ""
                ' Terms, agreed flag, country code and opening date come from class-level
                ' settings, not from the Customer, so every account added in one run shares them.
                o.Fields("TERMS").Value = DefTerms
                o.Fields("TERMS_AGREED_FLAG").Value = AggreeTerms
                o.Fields("DEF_NOM_CODE").Value = "0"
                o.Fields("DEPT_NUMBER").Value = 0
                o.Fields("VAT_REG_NUMBER").Value = ""
                o.Fields("COUNTRY_CODE").Value = CountryCode
                o.Fields("ACCOUNT_OPENED").Value = PostingDate


                If o.Update() Then
                    Return 1
                Else
                    AddError("Couldn't Create the customer record for " & i.AccRef)
                    If oSDO.LastError.Text.Length > 0 Then
                        AddError(oSDO.LastError.Text)
                    End If
                    Return 0
                End If
            Else
                AddError("Couldn't Create the customer record for " & i.AccRef)
                If oSDO.LastError.Text.Length > 0 Then
                    AddError(oSDO.LastError.Text)
                End If
                Return 0
            End If
        Catch ex As Exception
            ' The Nothing test keeps the error message from dereferencing a missing customer,
            ' which would raise a second exception inside the handler.
            If Not i Is Nothing Then
                AddError("Couldn't Create the customer record for " & i.AccRef)
                AddError(ex.Message)
            Else
                AddError(ex.Message)
            End If
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns how many pending customers were added. Customers whose add fails stay in
    ''' CustomersToAdd for a later call, and a Nothing list returns 0.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim lRet As Integer = 0
        Dim i As Integer = 0
        Try
            If Not CustomersToAdd Is Nothing Then
                'now do a reverse loop
                For i = CustomersToAdd.Count - 1 To 0 Step -1
                    If AddOneCustomer(CustomersToAdd(i)) = 1 Then
                        lRet += 1
                        CustomersToAdd.Remove(CustomersToAdd(i))
                    End If
                Next
                Return lRet
            Else
                Return 0
            End If
        Catch ex As Exception
            ' An exception part-way through returns 0, although customers already added have been
            ' removed from the list.
            AddError(ex.Message)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Returns True only when a SalesRecord matches the reference. A failed lookup or any exception
    ''' also returns False, so a caller cannot tell the two apart.
    ''' </summary>
    Public Overrides Function CheckCustomer(ByVal accref As String) As Boolean
        'searches the customer records for a matching account reference
        Dim o As SalesRecord
        Try
            o = oWS.CreateObject("SalesRecord")
            ' Only the first 8 characters are searched: "ABCDEFGHIJ" is looked up as "ABCDEFGH".
            o.Fields("ACCOUNT_REF").Value = Mid(accref, 1, 8)
            If o.Find Then  'record found return true otherwise false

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
    ''' Creates a new engine and workspace on each call and replaces any held in oSDO and oWS.
    ''' Returns the company name read from SetUpData once the connect succeeds.
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String
        Dim o As SetupData
        Dim lCompName As String = ""
        Try
            oSDO = New SDOEngine
            ' "TRE" plus the current time, formatted down to the second, serves as the workspace
            ' key and as the last argument to Connect.
            Dim tmp As String = "TRE" & Format(Now, "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(tmp)
            ' An empty szDataPath skips the connect attempt and leaves Connected False.
            If szDataPath <> "" Then
                If oWS.Connect(szDataPath, User, Pwd, tmp) Then
                    o = oWS.CreateObject("SetUpData")
                    CompanyName = o.Fields("NAME").Value
                    lCompName = CompanyName
                    ' Connected is set here, while iConnected is only ever cleared, in Disconnect.
                    Connected = True
                Else
                    Connected = False
                    ' A failed connect is shown to the user in a modal box instead of going
                    ' through AddError.
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    lCompName = ""
                    Connected = False

                End If
            Else
                Connected = False
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                lCompName = ""
                Connected = False
            End If
            ' The result is the company name on success and an empty string on a failed connect or
            ' empty path.
            Return lCompName
        Catch ex As Exception
            ' This exception message is returned as the result, so a caller gets a non-empty
            ' string that is not a company name and must compare against this exact text.
            If ex.Message = "Username is already in use" Then
                Return ex.Message
            Else
                ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
                Return ""
            End If
        End Try
    End Function
    ''' <summary>
    ''' Ends the session that LogOnAccounts opened and clears both connection flags. It can be
    ''' called when no session exists, since each object is checked for Nothing first.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try
            If Not (oWS Is Nothing) Then
                ' The workspace is disconnected before either reference is released, so the
                ' connection is closed and not just dropped.
                oWS.Disconnect()
                oWS = Nothing
            End If
            If Not (oSDO Is Nothing) Then
                oSDO = Nothing
            End If
            iConnected = False
            Connected = False
        Catch ex As Exception
            ' Errors here go to a modal error box, since the session is being torn down.
            ctErrorBox(ex.Message & " in sg25Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
End Class
