''' <summary>
''' Posts sales invoices and credit notes into an accounts company through the SDO engine, and adds
''' or looks up customer records there. LogOnAccounts must run first, because it creates the engine
''' and workspace held in oSDO and oWS, which every other method uses to build record objects.
''' Disconnect releases them again. PostOneInvoice builds a header and one item per invoice line,
''' copies customer details from the sales record found by account reference, and writes the
''' document only outside trial mode. AddNewCustomers drains the inherited CustomersToAdd list of
''' the records it manages to store. Failures are reported through AddError or message boxes rather
''' than thrown to the caller.
''' </summary>
Public Class SG24 : Inherits SageBase

    Dim iConnected As Boolean = False

    ''' <summary>
    ''' Engine created by LogOnAccounts. After a failed Update or Connect, its LastError text
    ''' supplies the extra detail. It is Nothing before logon and after Disconnect.
    ''' </summary>
    Dim oSDO As SageDataObject240.SDOEngine
    ''' <summary>
    ''' Workspace opened by LogOnAccounts and used as the factory for every record object. If
    ''' another method runs before logon, using it raises an exception that the method's own handler
    ''' reports.
    ''' </summary>
    Dim oWS As SageDataObject240.WorkSpace

    Public Sub New()
        MyBase.New()
    End Sub


    'Returns the Sage assigned invoice number
    Public Overrides Function PostOneInvoice(Trial As Boolean, ByRef i As Invoice) As Integer
        ' An InvoiceType below 2 takes the invoice branch and any other value takes the credit
        ' branch; for example, 0 or 1 posts an invoice and 2 posts a credit. The return value is
        ' the number reserved by GetNextNumber, and it comes back even in trial mode or when
        ' Update fails. Only a caught exception returns 0.
        Dim oInvoice As SageDataObject240.InvoicePost
        Dim oLine As SageDataObject240.InvoiceItem
        Dim iReturn As Integer = 0
        Dim iLine As Integer = 0
        Dim oCustomer As SageDataObject240.SalesRecord
        Try

            If i.InvoiceType < 2 Then

                'Create a Sales Invoice Object
                oInvoice = oWS.CreateObject("InvoicePost")
                'Specify an Invoice Record
                oInvoice.Type = CType(264, SageDataObject240.InvoiceType)

                'Get the next Invoice No
                iReturn = oInvoice.GetNextNumber

                ' After a successful Update, the reserved number written here is also copied back
                ' to i.InvoiceRef, so the caller's invoice carries the accounts number.
                oInvoice.Header.Item("INVOICE_NUMBER").Value = iReturn

                For iLine = 0 To i.Lines.Count - 1

                    ' Items are added in the same order as i.Lines. An empty Lines collection
                    ' still gives a header with no items.
                    Dim oInvLine As InvoiceLine = i.Lines.Item(iLine)

                    'Add a new line to the Invoice 
                    oLine = oInvoice.Items.Add

                    oLine.Text = oInvLine.Details

                    ' DescMode 0 takes the line type text and any other value takes Details. Mid
                    ' keeps at most the first 50 characters and returns shorter strings unchanged.
                    If DescMode = 0 Then
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(oInvLine.ctLineType, 1, 50)
                    Else
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(oInvLine.Details, 1, 50)
                    End If

                    ' These conversions throw on non-numeric values, for example a VATDesc that is
                    ' not a number. That aborts the whole posting before Update, so nothing is
                    ' written and 0 is returned.
                    oLine.Fields.Item("QTY_ORDER").Value = CDbl(oInvLine.Quantity)
                    ' Unit price is the line Net divided by the quantity; net and full net take the
                    ' line Net. A line with quantity 3 and Net 30 records a unit price of 10.
                    oLine.Fields.Item("UNIT_PRICE").Value = UnitPrice(oInvLine)
                    oLine.Fields.Item("NET_AMOUNT").Value = CDbl(oInvLine.Net)
                    oLine.Fields.Item("FULL_NET_AMOUNT").Value = CDbl(oInvLine.Net)
                    oLine.Fields.Item("TAX_AMOUNT").Value = CDbl(oInvLine.VAT)
                    oLine.Fields.Item("NOMINAL_CODE").Value = oInvLine.Nominal
                    oLine.Fields.Item("TAX_CODE").Value = CShort(oInvLine.VATDesc)
                    oLine.Fields.Item("TAX_RATE").Value = CDbl(oInvLine.VATRate)
                    oLine.Fields.Item("DEPT_NUMBER").Value = CInt(oInvLine.Department)
                Next

                ' PostingDate comes from the base class and is used as the document date for every
                ' posting.
                oInvoice.Header.Item("INVOICE_DATE").Value = PostingDate
                oInvoice.Header.Item("NOTES_1").Value = ""
                oInvoice.Header.Item("NOTES_2").Value = ""
                oInvoice.Header.Item("NOTES_3").Value = ""
                oInvoice.Header.Item("TAKEN_BY").Value = ""
                oInvoice.Header.Item("ORDER_NUMBER").Value = i.OrderNumber
                oInvoice.Header.Item("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oInvoice.Header.Item("PAYMENT_REF").Value = ""
                oInvoice.Header.Item("GLOBAL_NOM_CODE").Value = ""
                oInvoice.Header.Item("GLOBAL_DETAILS").Value = ""

                oInvoice.Header.Item("INVOICE_TYPE_CODE").Value = CByte(2)

                ' The header totals come from the invoice's own totals and are not recomputed from
                ' the lines added above.
                oInvoice.Header.Item("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oInvoice.Header.Item("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)

                oCustomer = oWS.CreateObject("SalesRecord")
                oCustomer.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                ' Find(False) looks up the ACCOUNT_REF set just before. On a miss the error is
                ' logged but processing continues, so the header gets no account, name or address
                ' fields and Update is still attempted unless Trial.
                If oCustomer.Find(False) = True Then
                    oInvoice.Header.Item("ACCOUNT_REF").Value = CStr(oCustomer.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header.Item("NAME").Value = CStr(oCustomer.Fields.Item("NAME").Value)
                    oInvoice.Header.Item("ADDRESS_1").Value = CStr(oCustomer.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header.Item("ADDRESS_2").Value = CStr(oCustomer.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header.Item("ADDRESS_3").Value = CStr(oCustomer.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header.Item("ADDRESS_4").Value = CStr(oCustomer.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header.Item("ADDRESS_5").Value = CStr(oCustomer.Fields.Item("ADDRESS_5").Value)

                    oInvoice.Header.Item("DEL_ADDRESS_1").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_2").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_3").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_4").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_5").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_5").Value)
                    oInvoice.Header.Item("CUST_TEL_NUMBER").Value = CStr(oCustomer.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header.Item("CONTACT_NAME").Value = CStr(oCustomer.Fields.Item("CONTACT_NAME").Value)
                    ' The customer's default tax code becomes the header's global tax code,
                    ' converted to Short.
                    oInvoice.Header.Item("GLOBAL_TAX_CODE").Value = CShort(oCustomer.Fields.Item("DEF_TAX_CODE").Value)

                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If

                ' A trial run builds the whole document and reserves a number but never calls
                ' Update, so i.InvoiceRef and i.InvoiceStatus stay as they were.
                If Trial = False Then
                    If oInvoice.Update Then
                        i.InvoiceRef = CStr(iReturn)
                        ' The status and the new reference change only after Update reports
                        ' success.
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' The engine's own error text is added as a second message only when it is
                        ' non-empty.
                        If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)

                    End If
                End If


            Else
                'CREDITS 


                'Create a Sales Invoice Object
                oInvoice = oWS.CreateObject("InvoicePost")
                'Specify a Credit Note Record
                oInvoice.Type = CType(279, SageDataObject240.InvoiceType)

                'Get the next Invoice No
                iReturn = oInvoice.GetNextNumber

                oInvoice.Header.Item("INVOICE_NUMBER").Value = iReturn

                For iLine = 0 To i.Lines.Count - 1

                    Dim oInvLine As InvoiceLine = i.Lines.Item(iLine)

                    'Add a new line to the Invoice 
                    oLine = oInvoice.Items.Add
                    ' Credit item text keeps at most the first 150 characters of Details.
                    oLine.Text = Mid(oInvLine.Details, 1, 150)

                    If DescMode = 0 Then
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(oInvLine.ctLineType, 1, 50)
                    Else
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(oInvLine.Details, 1, 50)
                    End If


                    oLine.Fields.Item("QTY_ORDER").Value = CDbl(oInvLine.Quantity)
                    oLine.Fields.Item("UNIT_PRICE").Value = UnitPrice(oInvLine)
                    oLine.Fields.Item("NET_AMOUNT").Value = CDbl(oInvLine.Net)
                    oLine.Fields.Item("FULL_NET_AMOUNT").Value = CDbl(oInvLine.Net)
                    oLine.Fields.Item("TAX_AMOUNT").Value = CDbl(oInvLine.VAT)
                    oLine.Fields.Item("NOMINAL_CODE").Value = oInvLine.Nominal
                    oLine.Fields.Item("TAX_CODE").Value = CShort(oInvLine.VATDesc)
                    oLine.Fields.Item("TAX_RATE").Value = CDbl(oInvLine.VATRate)
                    oLine.Fields.Item("DEPT_NUMBER").Value = CDbl(oInvLine.Department)
                Next

                oInvoice.Header.Item("INVOICE_DATE").Value = PostingDate
                oInvoice.Header.Item("NOTES_1").Value = ""
                oInvoice.Header.Item("NOTES_2").Value = ""
                oInvoice.Header.Item("NOTES_3").Value = ""
                oInvoice.Header.Item("TAKEN_BY").Value = ""
                ' Unlike the invoice branch, both order numbers are left blank on credits.
                oInvoice.Header.Item("ORDER_NUMBER").Value = ""
                oInvoice.Header.Item("CUST_ORDER_NUMBER").Value = ""
                oInvoice.Header.Item("PAYMENT_REF").Value = ""
                oInvoice.Header.Item("GLOBAL_NOM_CODE").Value = ""
                oInvoice.Header.Item("GLOBAL_DETAILS").Value = ""

                oInvoice.Header.Item("INVOICE_TYPE_CODE").Value = CByte(4)

                ' Only the header totals are made positive: an InvoiceNet of -40 posts as 40. Line
                ' amounts go in exactly as given.
                oInvoice.Header.Item("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oInvoice.Header.Item("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))

                oCustomer = oWS.CreateObject("SalesRecord")
                oCustomer.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If oCustomer.Find(False) = True Then
                    oInvoice.Header.Item("ACCOUNT_REF").Value = CStr(oCustomer.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header.Item("NAME").Value = CStr(oCustomer.Fields.Item("NAME").Value)
                    oInvoice.Header.Item("ADDRESS_1").Value = CStr(oCustomer.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header.Item("ADDRESS_2").Value = CStr(oCustomer.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header.Item("ADDRESS_3").Value = CStr(oCustomer.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header.Item("ADDRESS_4").Value = CStr(oCustomer.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header.Item("ADDRESS_5").Value = CStr(oCustomer.Fields.Item("ADDRESS_5").Value)

                    oInvoice.Header.Item("DEL_ADDRESS_1").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_2").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_3").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_4").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_5").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_5").Value)
                    oInvoice.Header.Item("CUST_TEL_NUMBER").Value = CStr(oCustomer.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header.Item("CONTACT_NAME").Value = CStr(oCustomer.Fields.Item("CONTACT_NAME").Value)
                    oInvoice.Header.Item("GLOBAL_TAX_CODE").Value = CShort(oCustomer.Fields.Item("DEF_TAX_CODE").Value)

                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If

                If Trial = False Then
                    If oInvoice.Update Then
                        i.InvoiceRef = CStr(iReturn)
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)

                    End If
                End If
            End If

            Return iReturn

        Catch ex As Exception
            AddError(ex.Message)
            ' The exception message has already gone to AddError, so the caller sees 0 and finds
            ' the reason in the error list.
            Return 0
        End Try


    End Function

    ''' <summary>
    ''' Returns how many customers were stored. Stored customers are removed from CustomersToAdd,
    ''' and those that failed stay in the list for a later call. A list that is Nothing returns 0 at
    ''' once.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        ' Starts at 0 and counts only records whose Update succeeded.
        Dim iReturn As Integer

        Try

            If CustomersToAdd Is Nothing Then
                Return 0
            End If

            ' The loop walks backwards so that removing a stored customer does not shift the ones
            ' not yet visited. With three entries it visits indexes 2, 1 and 0, and removing index
            ' 2 leaves 0 and 1 in place.
            For i = CustomersToAdd.Count - 1 To 0 Step -1


                Dim oRecord As SageDataObject240.SalesRecord = oWS.CreateObject("SalesRecord")
                Dim oCustomer As Customer = CustomersToAdd.Item(i)

                With oRecord
                    ' When AddNew fails, no fields are set and the loop moves on to the next
                    ' customer.
                    If .AddNew Then

                        .Fields.Item("ACCOUNT_REF").Value = oCustomer.AccRef
                        .Fields.Item("NAME").Value = oCustomer.AccName

                        .Fields.Item("ADDRESS_1").Value = oCustomer.Address1
                        .Fields.Item("ADDRESS_2").Value = oCustomer.Address2
                        .Fields.Item("ADDRESS_3").Value = oCustomer.Address3
                        .Fields.Item("ADDRESS_4").Value = oCustomer.Address4
                        .Fields.Item("ADDRESS_5").Value = oCustomer.Address5

                        .Fields.Item("CONTACT_NAME").Value = oCustomer.ContactName
                        ' Telephone and fax numbers are cut to their first 40 characters.
                        .Fields.Item("TELEPHONE").Value = Mid(oCustomer.Telephone, 1, 40)
                        .Fields.Item("FAX").Value = Mid(oCustomer.Fax, 1, 40)

                        .Fields.Item("ANALYSIS_1").Value = "" 'Year
                        .Fields.Item("ANALYSIS_2").Value = "" 'Area
                        .Fields.Item("ANALYSIS_3").Value = "" 'Interface

                        ' DefTerms, AggreeTerms and CountryCode are base-class settings applied to
                        ' every new customer alike.
                        .Fields.Item("TERMS").Value = DefTerms
                        .Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                        ' Every new account starts with nominal code "0" and department 0.
                        .Fields.Item("DEF_NOM_CODE").Value = "0"
                        .Fields.Item("DEPT_NUMBER").Value = 0

                        .Fields.Item("VAT_REG_NUMBER").Value = ""

                        .Fields.Item("COUNTRY_CODE").Value = CountryCode

                        ' The opening date is the same PostingDate that invoices use.
                        .Fields.Item("ACCOUNT_OPENED").Value = PostingDate

                        If .Update Then
                            iReturn = iReturn + 1
                            ' The customer is removed by object reference, and only after its
                            ' record was written.
                            CustomersToAdd.Remove(oCustomer)
                        Else
                            AddError("Couldn't Create the customer record for " & oCustomer.AccRef)
                            If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)
                        End If
                    Else
                        AddError("Couldn't Create the customer record for " & oCustomer.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then AddError(oSDO.LastError.Text)
                    End If
                End With

            Next

            Return iReturn

        Catch ex As Exception
            ' An exception shows an error box and returns 0 even if some customers were already
            ' stored. Those customers have already been removed from the list, so the count of
            ' them is lost.
            Module1.ctErrorBox(ex.Message & " in AddNewCustomers", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when Find locates the account reference. A failure, including a call
    ''' before logon, shows an error box and also returns False, so False does not tell a missing
    ''' account apart from an error.
    ''' </summary>
    Public Overrides Function CheckCustomer(accref As String) As Boolean
        Try
            Dim oCustomer As SageDataObject240.SalesRecord
            oCustomer = oWS.CreateObject("SalesRecord")
            oCustomer.Fields.Item("ACCOUNT_REF").Value = accref
            If oCustomer.Find(False) Then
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
    ''' Each call creates a new engine and workspace, replacing oSDO and oWS. It returns the company
    ''' name on success and an empty string on any failure, setting Connected to match.
    ''' </summary>
    Public Overrides Function LogOnAccounts(User As String, Pwd As String) As String

        Dim oSetupData As SageDataObject240.SetupData

        Dim sNextProduct As String
        Dim sRet As String = ""

        Try

            oSDO = New SageDataObject240.SDOEngine
            ' The workspace name is built from "TRE" and the current time, and the same name is
            ' passed to Connect below.
            sNextProduct = "TRE" & Format(Now, "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(sNextProduct)

            ' A non-empty result replaces szDataPath. An empty result keeps the previous path,
            ' which is then checked below.
            sRet = oSDO.SelectCompany(szDataPath)  'This opens a Window if datapath not specified

            If sRet <> "" Then
                'The user has selected a path
                szDataPath = sRet

            End If


            ' An empty path never reaches Connect. It shows the invalid-path message and leaves
            ' Connected False.
            If szDataPath <> "" Then

                If oWS.Connect(szDataPath, User, Pwd, sNextProduct) Then

                    'Bring in the Company Name from the setup data
                    oSetupData = oWS.CreateObject("SetUpData")
                    ' The company name is read from the NAME field of the setup data and stored in
                    ' the base class's CompanyName, and the same value is returned.
                    CompanyName = oSetupData.Fields.Item("NAME").Value
                    sRet = CompanyName

                    Connected = True

                Else

                    Connected = False
                    ' The engine's LastError text explains why Connect refused the path, user or
                    ' password.
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    sRet = ""
                    Connected = False
                End If


            Else
                Connected = False
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                sRet = ""
                Connected = False
            End If
            Return sRet


        Catch ex As Exception
            ' An exception here leaves Connected at whatever value it had before this call.
            Module1.ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Both references are checked before use, so a second call only clears iConnected and Connected again.
    ''' </summary>
    Public Overrides Sub Disconnect()

        ' If oWS.Disconnect throws, the remaining steps, including clearing Connected, are skipped
        ' and only the error box is shown.
        Try

            If oWS IsNot Nothing Then
                ' The workspace is disconnected before its reference is dropped. The engine is
                ' only released, with no call made on it.
                oWS.Disconnect()
                oWS = Nothing
            End If

            If oSDO IsNot Nothing Then
                oSDO = Nothing
            End If

            iConnected = False
            Connected = False


        Catch ex As Exception
            Module1.ctErrorBox(ex.Message & " in sg23Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")

        End Try

    End Sub


End Class
