' Posts sales invoices and credit notes, and creates or looks up customer accounts, in an accounts
' data file through the SDO engine, filling in the overridable operations of SageBase.
' LogOnAccounts must run first. It creates the engine in oSDO and the connected workspace in oWS,
' and every other method builds its InvoicePost, SalesRecord or SetupData objects from that
' workspace. Record-level failures and exceptions while posting go to AddError, with the engine's
' LastError text added when it has any. Exceptions in the other methods are shown with ctErrorBox.
' Disconnect closes the workspace and drops both objects, so the next LogOnAccounts starts from a
' new engine.
Imports SageDataObject230
Imports System.IO


Public Class SG23
    Inherits SageBase
    ''' <summary>
    ''' Cleared together with the inherited Connected flag in Disconnect.
    ''' </summary>
    Private iConnected As Boolean = False
    ''' <summary>
    ''' A new engine is created by each LogOnAccounts call. Besides opening the workspace, it is
    ''' read for LastError.Text after a failed Update or AddNew.
    ''' </summary>
    Dim oSDO As SageDataObject230.SDOEngine
    ''' <summary>
    ''' Connected in LogOnAccounts and Nothing before that and after Disconnect, so a call in either
    ''' state throws inside the method's Try and ends in its Catch.
    ''' </summary>
    Dim oWS As WorkSpace

    ''' <summary>
    ''' Builds one InvoicePost from i and saves it unless Trial is set. Returns the number from
    ''' GetNextNumber, even in a trial run or when Update fails, and returns 0 only when an
    ''' exception is caught. The number and the posted status are written back into i only after a
    ''' successful Update.
    ''' </summary>
    Public Overrides Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As Invoice) As Integer

        Dim ID As Integer = 0
        Dim iIndex As Integer = 0

        Try
            ' Any InvoiceType below 2, negatives included, takes the sales-invoice path, and every
            ' other value takes the credit path. The credit path keeps longer line text, blanks
            ' the order numbers, uses type code 4 and stores absolute header totals.
            If i.InvoiceType < 2 Then
                Dim oInvoice As InvoicePost = oWS.CreateObject("InvoicePost")
                oInvoice.Type = 264 ' sales invoice
                ' The same number goes into INVOICE_NUMBER and into the return value.
                ID = oInvoice.GetNextNumber()

                oInvoice.Header.Item("INVOICE_NUMBER").Value = ID

                ' Each InvoiceLine becomes one item in the same order. An empty Lines collection
                ' skips the loop, and a header-only invoice is built.
                For iIndex = 0 To i.Lines.Count - 1
                    Dim li As InvoiceLine
                    Dim itm As InvoiceItem
                    li = i.Lines(iIndex)

                    itm = oInvoice.Items.Add

                    itm.Text = li.Details
                    ' DescMode 0 takes the line type text and any other value takes the details.
                    ' Mid keeps at most the first 50 characters, so a 70-character text is cut to
                    ' 50 and a 20-character text passes unchanged.
                    If DescMode = 0 Then
                        itm.Fields.Item("DESCRIPTION").Value = Mid(li.ctLineType, 1, 50)
                    Else
                        itm.Fields.Item("DESCRIPTION").Value = Mid(li.Details, 1, 50)
                    End If

                    ' The line net fills both NET_AMOUNT and FULL_NET_AMOUNT. The unit price comes
                    ' from UnitPrice(li), not from these fields.
                    itm.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(li.Quantity)
                    itm.Fields.Item("UNIT_PRICE").Value = UnitPrice(li)
                    itm.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(li.Net)
                    itm.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(li.Net)
                    itm.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(li.VAT)
                    itm.Fields.Item("NOMINAL_CODE").Value = li.Nominal
                    ' If VATDesc, VATRate or Department cannot be converted, the conversion
                    ' throws. The Catch then logs the message and returns 0 before Update has run,
                    ' so nothing is saved.
                    itm.Fields.Item("TAX_CODE").Value = CShort(li.VATDesc)
                    itm.Fields.Item("TAX_RATE").Value = CDbl(li.VATRate)

                    itm.Fields.Item("DEPT_NUMBER").Value = CInt(li.Department)

                    li = Nothing

                Next
                ' The notes, payment and global fields are set to empty strings rather than left
                ' at whatever the new object holds.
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

                ' The header totals come from the invoice's own totals, not from a sum of the
                ' lines, so they agree only when the caller kept them consistent.
                oInvoice.Header.Item("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oInvoice.Header.Item("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)

                Dim oCust As SalesRecord
                oCust = oWS.CreateObject("SalesRecord")
                ' The lookup is keyed on ACCOUNT_REF. A hit copies the name, both addresses,
                ' telephone, contact and default tax code onto the header. A miss only logs an
                ' error, and outside a trial Update is still attempted without these header
                ' fields.
                oCust.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If oCust.Find() Then
                    oInvoice.Header.Item("ACCOUNT_REF").Value = CStr(oCust.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header.Item("NAME").Value = CStr(oCust.Fields.Item("NAME").Value)
                    oInvoice.Header.Item("ADDRESS_1").Value = CStr(oCust.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header.Item("ADDRESS_2").Value = CStr(oCust.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header.Item("ADDRESS_3").Value = CStr(oCust.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header.Item("ADDRESS_4").Value = CStr(oCust.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header.Item("ADDRESS_5").Value = CStr(oCust.Fields.Item("ADDRESS_5").Value)

                    oInvoice.Header.Item("DEL_ADDRESS_1").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_2").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_3").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_4").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_5").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_5").Value)

                    oInvoice.Header.Item("CUST_TEL_NUMBER").Value = CStr(oCust.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header.Item("CONTACT_NAME").Value = CStr(oCust.Fields.Item("CONTACT_NAME").Value)
                    oInvoice.Header.Item("GLOBAL_TAX_CODE").Value = CShort(oCust.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                ' A trial run performs every assignment and conversion but skips Update, so i
                ' keeps its InvoiceRef and InvoiceStatus.
                If Not Trial Then
                    ' When Update fails, i stays unchanged, yet ID is still returned to the
                    ' caller.
                    If oInvoice.Update Then
                        i.InvoiceRef = ID
                        i.InvoiceStatus = 3 ' invoice posted
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' The engine's error text is added only when it is non-empty, so no blank
                        ' entries reach AddError.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            Else

                ' Mirrors the invoice branch with the credit type set before GetNextNumber, so the
                ' number is drawn for that type.
                Dim oInvoice As InvoicePost = oWS.CreateObject("InvoicePost")
                oInvoice.Type = 279 ' sales credit
                ID = oInvoice.GetNextNumber()
                oInvoice.Header.Item("INVOICE_NUMBER").Value = ID
                For iIndex = 0 To i.Lines.Count - 1
                    Dim li As InvoiceLine
                    Dim itm As InvoiceItem
                    li = i.Lines(iIndex)

                    itm = oInvoice.Items.Add

                    ' Item text keeps up to 150 characters here. In a DescMode other than 0,
                    ' DESCRIPTION also takes up to 150 characters of the details.
                    itm.Text = Mid(li.Details, 1, 150)

                    If DescMode = 0 Then
                        itm.Fields.Item("DESCRIPTION").Value = Mid(li.ctLineType, 1, 50)
                    Else
                        itm.Fields.Item("DESCRIPTION").Value = Mid(li.Details, 1, 150)
                    End If

                    itm.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(li.Quantity)
                    itm.Fields.Item("UNIT_PRICE").Value = UnitPrice(li)
                    itm.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(li.Net)
                    itm.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(li.Net)
                    itm.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(li.VAT)
                    itm.Fields.Item("NOMINAL_CODE").Value = li.Nominal
                    itm.Fields.Item("TAX_CODE").Value = CShort(li.VATDesc)
                    itm.Fields.Item("TAX_RATE").Value = CDbl(li.VATRate)

                    itm.Fields.Item("DEPT_NUMBER").Value = CDbl(li.Department)
                    li = Nothing
                Next
                oInvoice.Header.Item("INVOICE_DATE").Value = PostingDate
                oInvoice.Header.Item("NOTES_1").Value = ""
                oInvoice.Header.Item("NOTES_2").Value = ""
                oInvoice.Header.Item("NOTES_3").Value = ""
                oInvoice.Header.Item("TAKEN_BY").Value = ""
                ' The order numbers are blank for credits instead of coming from i.
                oInvoice.Header.Item("ORDER_NUMBER").Value = ""
                oInvoice.Header.Item("CUST_ORDER_NUMBER").Value = ""
                oInvoice.Header.Item("PAYMENT_REF").Value = ""
                oInvoice.Header.Item("GLOBAL_NOM_CODE").Value = ""
                oInvoice.Header.Item("GLOBAL_DETAILS").Value = ""
                oInvoice.Header.Item("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Math.Abs makes the header totals positive whatever sign the caller used. An
                ' InvoiceNet of -120.50 and one of 120.50 both give 120.50, while the line amounts
                ' keep their sign.
                oInvoice.Header.Item("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oInvoice.Header.Item("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))

                Dim oCust As SalesRecord
                oCust = oWS.CreateObject("SalesRecord")
                oCust.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                ' Same account lookup as the invoice branch, with the same behaviour on a miss.
                If oCust.Find() Then
                    oInvoice.Header.Item("ACCOUNT_REF").Value = CStr(oCust.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header.Item("NAME").Value = CStr(oCust.Fields.Item("NAME").Value)
                    oInvoice.Header.Item("ADDRESS_1").Value = CStr(oCust.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header.Item("ADDRESS_2").Value = CStr(oCust.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header.Item("ADDRESS_3").Value = CStr(oCust.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header.Item("ADDRESS_4").Value = CStr(oCust.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header.Item("ADDRESS_5").Value = CStr(oCust.Fields.Item("ADDRESS_5").Value)

                    oInvoice.Header.Item("DEL_ADDRESS_1").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_2").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_3").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_4").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header.Item("DEL_ADDRESS_5").Value = CStr(oCust.Fields.Item("DEL_ADDRESS_5").Value)

                    oInvoice.Header.Item("CUST_TEL_NUMBER").Value = CStr(oCust.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header.Item("CONTACT_NAME").Value = CStr(oCust.Fields.Item("CONTACT_NAME").Value)
                    oInvoice.Header.Item("GLOBAL_TAX_CODE").Value = CShort(oCust.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                If Not Trial Then
                    If oInvoice.Update Then
                        i.InvoiceRef = ID
                        i.InvoiceStatus = 3 ' invoice posted
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            End If
            ' Reached only when no exception occurred, so it returns ID in both trial and
            ' failed-update cases.
            PostOneInvoice = ID
        Catch ex As Exception
            AddError(ex.Message)
            PostOneInvoice = 0
        End Try
    End Function


    ''' <summary>
    ''' Tries to create an account for each entry in CustomersToAdd and removes every one it saves.
    ''' On return the list holds only the failures, which can be retried. Returns the number saved.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer

        Dim i As Integer
        Dim Count As Integer
        Dim oNew As SalesRecord


        Try
            ' Exits before any assignment, so the Integer result is its default of 0.
            If CustomersToAdd Is Nothing Then Exit Function

            ' Runs from the last index down because Remove shifts later items. With three
            ' customers, saving and removing index 2 leaves indices 1 and 0 still pointing at the
            ' same customers.
            For i = CustomersToAdd.Count - 1 To 0 Step -1
                ' A new SalesRecord for each customer means a failed AddNew or Update does not
                ' carry into the next one.
                oNew = oWS.CreateObject("SalesRecord")
                Dim cu As Customer
                cu = CustomersToAdd.Item(i)
                ' Fields are filled only after AddNew succeeds. Otherwise the customer is logged
                ' and left in the list.
                If oNew.AddNew Then
                    oNew.Fields.Item("ACCOUNT_REF").Value = cu.AccRef
                    oNew.Fields.Item("NAME").Value = cu.AccName
                    oNew.Fields.Item("ADDRESS_1").Value = cu.Address1
                    oNew.Fields.Item("ADDRESS_2").Value = cu.Address2
                    oNew.Fields.Item("ADDRESS_3").Value = cu.Address3
                    oNew.Fields.Item("ADDRESS_4").Value = cu.Address4
                    oNew.Fields.Item("ADDRESS_5").Value = cu.Address5
                    oNew.Fields.Item("CONTACT_NAME").Value = cu.ContactName
                    ' Telephone and fax keep their first 40 characters, and the other text fields
                    ' are passed as given.
                    oNew.Fields.Item("TELEPHONE").Value = Mid(cu.Telephone, 1, 40)
                    oNew.Fields.Item("FAX").Value = Mid(cu.Fax, 1, 40)
                    oNew.Fields.Item("ANALYSIS_1").Value = ""
                    oNew.Fields.Item("ANALYSIS_2").Value = ""
                    oNew.Fields.Item("ANALYSIS_3").Value = ""
                    ' Terms, the agreed flag, the country code and the opening date come from
                    ' inherited settings. The nominal code and department are fixed at "0" and 0.
                    oNew.Fields.Item("TERMS").Value = DefTerms
                    oNew.Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                    oNew.Fields.Item("DEF_NOM_CODE").Value = "0"
                    oNew.Fields.Item("DEPT_NUMBER").Value = 0
                    oNew.Fields.Item("VAT_REG_NUMBER").Value = ""
                    oNew.Fields.Item("COUNTRY_CODE").Value = CountryCode
                    oNew.Fields.Item("ACCOUNT_OPENED").Value = PostingDate
                    ' Only a successful Update counts the customer and removes it from the list.
                    If oNew.Update() Then
                        Count = Count + 1
                        CustomersToAdd.Remove(cu)
                    Else
                        AddError("Couldn't Create the customer record for " & cu.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                Else
                    AddError("Couldn't Create the customer record for " & cu.AccRef)
                    If oSDO.LastError.Text.Length > 0 Then
                        AddError(oSDO.LastError.Text)
                    End If
                End If
            Next
            AddNewCustomers = Count

        Catch ex As Exception
            ' An exception ends the loop. Customers already saved stay removed from the list, but
            ' 0 is returned instead of the count so far.
            Call ctErrorBox(ex.Message & " in AddNewCustomers", vbApplicationModal, "valroLia Error")
            AddNewCustomers = 0
        End Try
    End Function


    ''' <summary>
    ''' Returns True only when Find locates a record with that account reference. An exception also
    ''' gives False, the same answer as a missing account.
    ''' </summary>
    Public Overrides Function CheckCustomer(ByVal accref As String) As Boolean

        Try
            Dim oCust As SalesRecord
            oCust = oWS.CreateObject("SalesRecord")
            oCust.Fields.Item("ACCOUNT_REF").Value = accref
            If oCust.Find Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in CheckCustomer", vbApplicationModal, "valroLia Error")
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the company name when the workspace connects and an empty string otherwise, and sets
    ''' Connected to match.
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String
        Dim szPath As String = ""


        Try

            oSDO = New SageDataObject230.SDOEngine
            Dim wsName As String
            ' The workspace name is "TRE" followed by the current time, and it is also passed as
            ' the connection name in Connect.
            wsName = "TRE" & Format(Now, "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(wsName)
            ' SelectCompany starts from the current szDataPath. A non-empty result replaces it and
            ' an empty one keeps the old path. If both are empty, the check below reports an
            ' invalid accounts path.
            szPath = oSDO.SelectCompany(szDataPath)
            If Not (szPath = "") Then
                szDataPath = szPath
            End If

            If szDataPath <> "" Then
                ' After connecting, the company NAME is read from the setup data, stored in
                ' CompanyName and returned in place of the path.
                If oWS.Connect(szDataPath, User, Pwd, wsName) Then
                    Dim oSetup As SetupData

                    oSetup = oWS.CreateObject("SetUpData")
                    CompanyName = CStr(oSetup.Fields.Item("NAME").Value)
                    szPath = CompanyName
                    Connected = True
                Else
                    Connected = False
                    Call ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", vbApplicationModal, "valroLia")
                    szPath = ""
                    Connected = False
                End If
            Else
                Connected = False
                Call ctMsgBox("Invalid accounts path", vbApplicationModal, "valroLia")
                szPath = ""
                Connected = False
            End If
            ' On either failure branch szPath has been reset, so the caller gets an empty string.
            LogOnAccounts = szPath


        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in LogOnAccounts", vbApplicationModal, "valroLia Error")
            LogOnAccounts = ""
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Both objects are checked for Nothing, so a second call does nothing but clear iConnected and Connected.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try
            ' The workspace is disconnected before its reference is dropped.
            If oWS IsNot Nothing Then
                oWS.Disconnect()
                oWS = Nothing
            End If
            If oSDO IsNot Nothing Then
                oSDO = Nothing
            End If
            ' These flags are cleared only after both objects are released. If oWS.Disconnect
            ' throws, the Catch runs first and the flags keep their values.
            iConnected = False
            Connected = False

        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in sg23Disconnect", vbApplicationModal, "valroLia Error")
        End Try
    End Sub

End Class
