' Connects to an accounts data set through the SageDataObject310 engine and writes to it. It can
' post sales invoices and credits, create customer records and check whether an account reference
' exists. LogOnAccounts builds the engine and a workspace and connects the workspace to
' szDataPath. Every other method creates its records through that shared workspace and reads
' failure text from the engine, so LogOnAccounts must run first, and Disconnect ends the session
' by clearing both. Each method catches its own exceptions, and most report them through AddError
' or message boxes instead of throwing.
Partial Public Class SG31

    Inherits garmeLix.SageBase

    ''' <summary>
    ''' Cleared by Disconnect alongside the inherited Connected flag; nothing shown here sets it to
    ''' True.
    ''' </summary>
    Private iConnected As Boolean = False

    ''' <summary>
    ''' Engine created fresh by each LogOnAccounts call; other methods read its LastError text after
    ''' a failed Update or AddNew.
    ''' </summary>
    Private oSDO As SageDataObject310.SDOEngine

    ''' <summary>
    ''' Workspace opened by LogOnAccounts and shared by every record-creating method; it is Nothing
    ''' before logon and after Disconnect, so calls made then end in their Catch blocks.
    ''' </summary>
    Private oWS As SageDataObject310.WorkSpace


    ''' <summary>
    ''' Builds one posting from the invoice's lines and header, fills customer details from the
    ''' matching sales record, and commits it with Update only when Trial is False. The return value
    ''' is the number taken from GetNextNumber, given back whether or not Update ran or succeeded;
    ''' only the catch path returns 0.
    ''' </summary>
    Public Overrides Function PostOneInvoice(Trial As Boolean, ByRef i As Invoice) As Integer
        Dim oIP As SageDataObject310.InvoicePost
        Dim oII As SageDataObject310.InvoiceItem
        Dim InvoiceNumber As Integer = 0
        Dim lineno As Integer = 0
        Dim oSR As SageDataObject310.SalesRecord

        Try

            ' Types below 2 post as a sales invoice; any other value, such as 2 or 3, takes the
            ' credit branch below, which writes absolute totals and blank order numbers.
            If i.InvoiceType < 2 Then
                'Sales invoice
                oIP = oWS.CreateObject("InvoicePost")
                oIP.Type = SageDataObject310.InvoiceType.sdoProductInvoice
                ' Taken before the lines are added so the header carries it and the caller gets it
                ' back; Trial runs fetch a number as well.
                InvoiceNumber = oIP.GetNextNumber
                oIP.Header("INVOICE_NUMBER").Value = InvoiceNumber
                For lineno = 0 To i.Lines.Count - 1
                    With i.Lines(lineno)
                        oII = oIP.Items.Add
                        oII.Text = .Details
                        ' DescMode 0 describes each line by its line type, any other value by its
                        ' details; either is cut to 50 characters, so a 60-character text keeps
                        ' its first 50.
                        If DescMode = 0 Then
                            oII.Fields.Item("DESCRIPTION").Value = Mid(.ctLineType, 1, 50)
                        Else
                            oII.Fields.Item("DESCRIPTION").Value = Mid(.Details, 1, 50)
                        End If
                        oII.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(.Quantity)
                        oII.Fields.Item("UNIT_PRICE").Value = UnitPrice(i.Lines(lineno))
                        oII.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(.Net)
                        oII.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(.Net)
                        oII.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(.VAT)
                        oII.Fields.Item("NOMINAL_CODE").Value = .Nominal
                        oII.Fields.Item("TAX_CODE").Value = CShort(.VATDesc)
                        oII.Fields.Item("TAX_RATE").Value = CDbl(.VATRate)
                        oII.Fields.Item("DEPT_NUMBER").Value = CDbl(.Department)
                    End With
                Next
                ' The date comes from the inherited PostingDate, not from the invoice itself.
                oIP.Header("INVOICE_DATE").Value = PostingDate
                oIP.Header("NOTES_1").Value = ""
                oIP.Header("NOTES_2").Value = ""
                oIP.Header("NOTES_3").Value = ""
                oIP.Header("TAKEN_BY").Value = ""
                oIP.Header("ORDER_NUMBER").Value = i.OrderNumber
                oIP.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oIP.Header("PAYMENT_REF").Value = ""
                oIP.Header("GLOBAL_NOM_CODE").Value = ""
                oIP.Header("GLOBAL_DETAILS").Value = ""
                oIP.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                ' Header totals are taken from the invoice's totals as given; nothing here sums
                ' the lines to check them against NET_AMOUNT and TAX_AMOUNT.
                oIP.Header("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oIP.Header("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)
                ' The customer is looked up by AccRef so the header carries the stored name,
                ' addresses, contact and default tax code rather than values from the invoice.
                oSR = oWS.CreateObject("SalesRecord")
                oSR.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If oSR.Find Then
                    oIP.Header("ACCOUNT_REF").Value = CStr(oSR.Fields.Item("ACCOUNT_REF").Value)
                    oIP.Header("NAME").Value = CStr(oSR.Fields.Item("NAME").Value)
                    oIP.Header("ADDRESS_1").Value = CStr(oSR.Fields.Item("ADDRESS_1").Value)
                    oIP.Header("ADDRESS_2").Value = CStr(oSR.Fields.Item("ADDRESS_2").Value)
                    oIP.Header("ADDRESS_3").Value = CStr(oSR.Fields.Item("ADDRESS_3").Value)
                    oIP.Header("ADDRESS_4").Value = CStr(oSR.Fields.Item("ADDRESS_4").Value)
                    oIP.Header("ADDRESS_5").Value = CStr(oSR.Fields.Item("ADDRESS_5").Value)
                    oIP.Header("DEL_ADDRESS_1").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_1").Value)
                    oIP.Header("DEL_ADDRESS_2").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_2").Value)
                    oIP.Header("DEL_ADDRESS_3").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_3").Value)
                    oIP.Header("DEL_ADDRESS_4").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_4").Value)
                    oIP.Header("DEL_ADDRESS_5").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_5").Value)
                    oIP.Header("CUST_TEL_NUMBER").Value = CStr(oSR.Fields.Item("TELEPHONE").Value)
                    oIP.Header("CONTACT_NAME").Value = CStr(oSR.Fields.Item("CONTACT_NAME").Value)
                    oIP.Header("GLOBAL_TAX_CODE").Value = CShort(oSR.Fields.Item("DEF_TAX_CODE").Value)

                Else
                    ' A missing customer is only logged; the post still goes ahead with the
                    ' header's customer fields left unset.
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If


                ' Trial runs stop here, so they exercise the field assignments and customer lookup
                ' without posting.
                If Not Trial Then
                    If oIP.Update Then
                        ' Only a committed post writes the number back into the invoice as its
                        ' InvoiceRef and sets its status to 3.
                        i.InvoiceRef = CStr(InvoiceNumber)
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' Engine error text is added only when non-empty, after the general
                        ' message.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If
            Else
                'Credit
                oIP = oWS.CreateObject("InvoicePost")


                oIP.Type = SageDataObject310.InvoiceType.sdoProductCredit
                InvoiceNumber = oIP.GetNextNumber

                oIP.Header("INVOICE_NUMBER").Value = InvoiceNumber

                For lineno = 0 To i.Lines.Count - 1
                    With i.Lines(lineno)
                        oII = oIP.Items.Add
                        ' Credit lines cut Text to 150 characters, while the sales branch writes
                        ' Details uncut.
                        oII.Text = Mid(.Details, 1, 150)


                        If DescMode = 0 Then
                            oII.Fields.Item("DESCRIPTION").Value = Mid(.ctLineType, 1, 50)
                        Else
                            oII.Fields.Item("DESCRIPTION").Value = Mid(.Details, 1, 50)
                        End If

                        oII.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(.Quantity)
                        oII.Fields.Item("UNIT_PRICE").Value = UnitPrice(i.Lines(lineno))
                        oII.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(.Net)

                        oII.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(.Net)
                        oII.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(.VAT)
                        oII.Fields.Item("NOMINAL_CODE").Value = .Nominal
                        oII.Fields.Item("TAX_CODE").Value = CShort(.VATDesc)
                        oII.Fields.Item("TAX_RATE").Value = CDbl(.VATRate)
                        oII.Fields.Item("DEPT_NUMBER").Value = CInt(.Department)

                    End With
                Next

                oIP.Header("INVOICE_DATE").Value = PostingDate
                oIP.Header("NOTES_1").Value = ""
                oIP.Header("NOTES_2").Value = ""
                oIP.Header("NOTES_3").Value = ""
                oIP.Header("TAKEN_BY").Value = ""
                ' Credits leave both order numbers blank instead of copying them from the invoice.
                oIP.Header("ORDER_NUMBER").Value = ""
                oIP.Header("CUST_ORDER_NUMBER").Value = ""
                oIP.Header("PAYMENT_REF").Value = ""
                oIP.Header("GLOBAL_NOM_CODE").Value = ""
                oIP.Header("GLOBAL_DETAILS").Value = ""
                oIP.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Math.Abs makes the totals positive whatever sign they carry, so a net of -120.50
                ' and VAT of -24.10 are written as 120.50 and 24.10; the line amounts above keep
                ' the sign they were given.
                oIP.Header("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oIP.Header("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))

                oSR = oWS.CreateObject("SalesRecord")
                oSR.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If oSR.Find Then
                    oIP.Header("ACCOUNT_REF").Value = CStr(oSR.Fields.Item("ACCOUNT_REF").Value)
                    oIP.Header("NAME").Value = CStr(oSR.Fields.Item("NAME").Value)
                    oIP.Header("ADDRESS_1").Value = CStr(oSR.Fields.Item("ADDRESS_1").Value)
                    oIP.Header("ADDRESS_2").Value = CStr(oSR.Fields.Item("ADDRESS_2").Value)
                    oIP.Header("ADDRESS_3").Value = CStr(oSR.Fields.Item("ADDRESS_3").Value)
                    oIP.Header("ADDRESS_4").Value = CStr(oSR.Fields.Item("ADDRESS_4").Value)
                    oIP.Header("ADDRESS_5").Value = CStr(oSR.Fields.Item("ADDRESS_5").Value)
                    oIP.Header("DEL_ADDRESS_1").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_1").Value)
                    oIP.Header("DEL_ADDRESS_2").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_2").Value)
                    oIP.Header("DEL_ADDRESS_3").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_3").Value)
                    oIP.Header("DEL_ADDRESS_4").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_4").Value)
                    oIP.Header("DEL_ADDRESS_5").Value = CStr(oSR.Fields.Item("DEL_ADDRESS_5").Value)
                    oIP.Header("CUST_TEL_NUMBER").Value = CStr(oSR.Fields.Item("TELEPHONE").Value)
                    oIP.Header("CONTACT_NAME").Value = CStr(oSR.Fields.Item("CONTACT_NAME").Value)

                    oIP.Header("GLOBAL_TAX_CODE").Value = CShort(oSR.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If


                If Not Trial Then
                    If oIP.Update Then
                        i.InvoiceRef = CStr(InvoiceNumber)
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            End If
            Return InvoiceNumber

        Catch e As Exception
            AddError(e.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Creates one customer record from i, filling fixed defaults (blank analysis fields, nominal
    ''' code "0", department 0) and the inherited terms, country code and posting date. Returns 1
    ''' when AddNew and Update both succeed and 0 on any failure, after logging the account
    ''' reference and any engine error text.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer
        Dim osr As SageDataObject310.SalesRecord

        Try
            osr = oWS.CreateObject("SalesRecord")
            If osr.AddNew() Then


                osr.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                osr.Fields.Item("NAME").Value = i.AccName
                osr.Fields.Item("ADDRESS_1").Value = i.Address1
                osr.Fields.Item("ADDRESS_2").Value = i.Address2
                osr.Fields.Item("ADDRESS_3").Value = i.Address3
                osr.Fields.Item("ADDRESS_4").Value = i.Address4
                osr.Fields.Item("ADDRESS_5").Value = i.Address5
                osr.Fields.Item("CONTACT_NAME").Value = i.ContactName
                ' Telephone and fax are cut to 40 characters; the other text fields are written
                ' uncut.
                osr.Fields.Item("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                osr.Fields.Item("FAX").Value = Mid(i.Fax, 1, 40)
                osr.Fields.Item("E_MAIL").Value = i.Email
                osr.Fields.Item("ANALYSIS_1").Value = ""
                osr.Fields.Item("ANALYSIS_2").Value = ""
                osr.Fields.Item("ANALYSIS_3").Value = ""
                osr.Fields.Item("TERMS").Value = DefTerms
                osr.Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                osr.Fields.Item("DEF_NOM_CODE").Value = "0"
                osr.Fields.Item("DEPT_NUMBER").Value = 0
                osr.Fields.Item("VAT_REG_NUMBER").Value = ""
                osr.Fields.Item("COUNTRY_CODE").Value = CountryCode
                osr.Fields.Item("ACCOUNT_OPENED").Value = PostingDate

                If osr.Update() Then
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
        Catch e As Exception
            ' i may be Nothing here, so its AccRef is read only after the check.
            If Not i Is Nothing Then
                AddError("Couldn't Create the customer record for " & i.AccRef)
                AddError(e.Message)
            Else
                AddError(e.Message)
            End If
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Tries every pending customer and returns how many were created; a Nothing list gives 0.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim co As Integer = 0
        Dim i As Integer = 0
        Dim res As Integer = 0
        Try
            If CustomersToAdd Is Nothing Then Return 0
            ' The loop runs from the last index down so that removing a created customer only
            ' shifts entries already visited: with three items, removing index 1 moves item 2 into
            ' index 1, which was already handled. Customers that fail stay in the list.
            For i = CustomersToAdd.Count - 1 To 0 Step -1
                res = AddOneCustomer(CustomersToAdd(i))
                If res = 1 Then
                    co += 1
                    CustomersToAdd.Remove(CustomersToAdd(i))
                End If
            Next
            Return co

        Catch ex As Exception
            ' An exception here returns 0 even if some customers were already created and removed
            ' from the list.
            AddError(ex.Message)
            Return 0
        End Try


    End Function

    ''' <summary>
    ''' Reports whether a sales record exists for accref, using only its first 8 characters, so
    ''' ABCDEFGHIJ is looked up as ABCDEFGH; any exception, including having no workspace, reads as
    ''' False.
    ''' </summary>
    Public Overrides Function CheckCustomer(accref As String) As Boolean
        Try

            Dim osr As SageDataObject310.SalesRecord = oWS.CreateObject("SalesRecord")
            osr.Fields.Item("ACCOUNT_REF").Value = Mid(accref, 1, 8)
            If osr.Find Then
                Return True
            Else
                Return False
            End If
        Catch e As Exception
            Return False
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the company name on success and "" when the path is empty, Connect fails or an
    ''' exception occurs, but for "Username is already in use", which is returned as it is.
    ''' </summary>
    Public Overrides Function LogOnAccounts(User As String, Pwd As String) As String
        Dim res As String = ""
        Try
            ' Each call replaces oSDO and oWS with a new engine and workspace, which every other
            ' method then uses.
            oSDO = New SageDataObject310.SDOEngine
            ' The same workspace name, TRE plus the formatted current time, is passed to both
            ' Workspaces.Add and Connect.
            Dim WorkSpaceName As String = "TRE" & Format(Now, "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(WorkSpaceName)
            ' An empty path skips Connect, shows a message box and returns an empty string.
            If szDataPath <> "" Then
                If oWS.Connect(szDataPath, User, Pwd, WorkSpaceName) Then
                    Dim oset As SageDataObject310.SetupData = oWS.CreateObject("SetUpData")
                    ' The company name is read from the setup record and stored in the inherited
                    ' CompanyName as well as returned.
                    CompanyName = CStr(oset.Fields.Item("NAME").Value)
                    res = CompanyName
                    Connected = True
                Else
                    Connected = False
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", vbOKOnly, "valroLia")
                    res = ""
                    Connected = False
                End If
            Else
                Connected = False
                ctMsgBox("Invalid accounts path", vbOKOnly, "valroLia")
                res = ""
                Connected = False
            End If
            Return res
        Catch ex As Exception
            ' The message is matched by its exact text, so any other wording falls through to the
            ' error box.
            If ex.Message = "Username is already in use" Then
                Return ex.Message
            End If
            ctErrorBox(ex.Message & " in LogOnAccounts", vbOKOnly, "valroLia Error")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Disconnects and drops the workspace, then drops the engine, and clears both connection
    ''' flags; after this, methods that use oWS fail until LogOnAccounts runs again.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try

            If oWS IsNot Nothing Then
                oWS.Disconnect()
                oWS = Nothing
            End If

            If oSDO IsNot Nothing Then
                oSDO = Nothing
            End If
            iConnected = False
            Connected = False
        Catch ex As Exception
            ctErrorBox(ex.Message & " in sg31Disconnect", vbOKOnly, "valroLia Error")

        End Try
    End Sub


End Class
