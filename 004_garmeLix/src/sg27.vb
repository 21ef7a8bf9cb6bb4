''' <summary>
''' Posts invoices and credit notes and creates customer accounts in an accounts ledger through the
''' SageDataObject270 data-object engine, overriding the SageBase operations. LogOnAccounts creates
''' the engine and a workspace and keeps them in oSDO and oWS, and the posting and customer methods
''' create their records from that workspace, so a successful logon must come before them and
''' Disconnect releases both. Each invoice is built line by line, its header is given totals and the
''' customer details copied from the matching sales record, and it is saved with Update unless a
''' trial run was asked for. Failures are recorded through AddError or message boxes rather than
''' thrown, and each method signals them with 0, False or an empty string.
''' </summary>
Public Class SG27
    Inherits SageBase
    Dim iConnected As Boolean = False
    ''' <summary>
    ''' Engine created afresh by each LogOnAccounts call; after a failed update its LastError text
    ''' is added to the error list.
    ''' </summary>
    Dim oSDO As SageDataObject270.SDOEngine
    ''' <summary>
    ''' Workspace that every InvoicePost and SalesRecord is created from; it is Nothing before logon
    ''' and after Disconnect, so calls made then raise an exception that the callers catch.
    ''' </summary>
    Dim oWS As SageDataObject270.WorkSpace
    ''' <summary>
    ''' Returns the invoice number taken from the ledger, or 0 if any exception occurs. An
    ''' InvoiceType below 2 takes the invoice branch and anything else the credit-note branch. A
    ''' trial run fills in the whole posting and returns the number it would use, but never calls
    ''' Update, so the caller's Invoice is left unchanged.
    ''' </summary>
    Public Overrides Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As Invoice) As Integer
        Dim oinvoice As SageDataObject270.InvoicePost
        Dim oitem As SageDataObject270.InvoiceItem
        Dim orec As SageDataObject270.SalesRecord
        Dim InvoiceRef As Integer = 0
        Dim repeater As Integer = 0
        Try
            If i.InvoiceType < 2 Then 'invoices
                oinvoice = DirectCast(oWS.CreateObject("InvoicePost"), SageDataObject270.InvoicePost)
                oinvoice.Type = CType(264, SageDataObject270.InvoiceType)
                ' The number is reserved before any line is added so it can go in the header and
                ' be returned. In a trial run it is returned even though nothing is saved.
                InvoiceRef = oinvoice.GetNextNumber
                oinvoice.Header("INVOICE_NUMBER").Value = InvoiceRef

                ' Each InvoiceLine becomes one InvoiceItem. An empty Lines collection runs no
                ' iterations and yields an invoice with no items.
                For repeater = 0 To i.Lines.Count - 1 ' product loop
                    Dim Ln As InvoiceLine = i.Lines(repeater)
                    oitem = DirectCast(oinvoice.Items.Add, SageDataObject270.InvoiceItem)
                    oitem.Text = Ln.Details
                    ' DescMode 0 takes the description from ctLineType and any other value takes
                    ' it from Details. Mid keeps at most the first 50 characters, so a
                    ' 60-character text is cut to 50 and "Widget" is passed through whole.
                    If DescMode = 0 Then
                        oitem.Fields.Item("DESCRIPTION").Value = Mid(Ln.ctLineType, 1, 50)
                    Else
                        oitem.Fields.Item("DESCRIPTION").Value = Mid(Ln.Details, 1, 50)
                    End If
                    oitem.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(Ln.Quantity)
                    ' The unit price comes from the inherited UnitPrice calculation rather than a
                    ' field on the line, while net and tax are copied straight from the line.
                    oitem.Fields.Item("UNIT_PRICE").Value = UnitPrice(Ln)
                    oitem.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(Ln.Net)
                    oitem.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(Ln.Net)
                    oitem.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(Ln.VAT)
                    oitem.Fields.Item("NOMINAL_CODE").Value = Ln.Nominal
                    ' CShort and CDbl raise an exception when VATDesc, VATRate or Department are
                    ' not numeric text. The catch block then records the message and the whole
                    ' posting returns 0.
                    oitem.Fields.Item("TAX_CODE").Value = CShort(Ln.VATDesc)
                    oitem.Fields.Item("TAX_RATE").Value = CDbl(Ln.VATRate)
                    oitem.Fields.Item("DEPT_NUMBER").Value = CDbl(Ln.Department)
                    Ln = Nothing
                Next ' next Ln

                oinvoice.Header("INVOICE_DATE").Value = PostingDate
                oinvoice.Header("NOTES_1").Value = ""
                oinvoice.Header("NOTES_2").Value = ""
                oinvoice.Header("NOTES_3").Value = ""
                oinvoice.Header("TAKEN_BY").Value = ""
                ' Only the invoice branch carries the order numbers; the credit-note branch sets
                ' them blank.
                oinvoice.Header("ORDER_NUMBER").Value = i.OrderNumber
                oinvoice.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oinvoice.Header("PAYMENT_REF").Value = ""
                oinvoice.Header("GLOBAL_NOM_CODE").Value = ""
                oinvoice.Header("GLOBAL_DETAILS").Value = ""
                oinvoice.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                ' The header totals are the invoice-level figures and are not summed from the
                ' lines here.
                oinvoice.Header("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oinvoice.Header("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)

                orec = DirectCast(oWS.CreateObject("SalesRecord"), SageDataObject270.SalesRecord)
                ' Find looks the account up by the ACCOUNT_REF set on this record. Passing False
                ' is the same argument CheckCustomer uses.
                orec.Fields("ACCOUNT_REF").Value = i.AccRef
                If orec.Find(False) Then
                    ' Account, address, delivery address, contact and default tax code are copied
                    ' from the ledger's own record, so the posting uses the stored customer
                    ' details and not those held on the Invoice.
                    oinvoice.Header("ACCOUNT_REF").Value = CType(orec.Fields("ACCOUNT_REF").Value, String)
                    oinvoice.Header("NAME").Value = CType(orec.Fields("NAME").Value, String)
                    oinvoice.Header("ADDRESS_1").Value = CType(orec.Fields("ADDRESS_1").Value, String)
                    oinvoice.Header("ADDRESS_2").Value = CType(orec.Fields("ADDRESS_2").Value, String)
                    oinvoice.Header("ADDRESS_3").Value = CType(orec.Fields("ADDRESS_3").Value, String)
                    oinvoice.Header("ADDRESS_4").Value = CType(orec.Fields("ADDRESS_4").Value, String)
                    oinvoice.Header("ADDRESS_5").Value = CType(orec.Fields("ADDRESS_5").Value, String)

                    oinvoice.Header("DEL_ADDRESS_1").Value = CType(orec.Fields("DEL_ADDRESS_1").Value, String)
                    oinvoice.Header("DEL_ADDRESS_2").Value = CType(orec.Fields("DEL_ADDRESS_2").Value, String)
                    oinvoice.Header("DEL_ADDRESS_3").Value = CType(orec.Fields("DEL_ADDRESS_3").Value, String)
                    oinvoice.Header("DEL_ADDRESS_4").Value = CType(orec.Fields("DEL_ADDRESS_4").Value, String)
                    oinvoice.Header("DEL_ADDRESS_5").Value = CType(orec.Fields("DEL_ADDRESS_5").Value, String)

                    oinvoice.Header("CUST_TEL_NUMBER").Value = CType(orec.Fields("TELEPHONE").Value, String)
                    oinvoice.Header("CONTACT_NAME").Value = CType(orec.Fields("CONTACT_NAME").Value, String)
                    oinvoice.Header("GLOBAL_TAX_CODE").Value = CType(orec.Fields("DEF_TAX_CODE").Value, Short)
                Else
                    ' A missing customer only records an error. The posting still continues and,
                    ' outside a trial run, Update is still attempted without the customer header
                    ' fields.
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                'save it
                If Trial = False Then
                    ' Apply the changes so the invoice becomes a permanent record
                    Dim RetVal As Boolean
                    ' Update is the only step that writes the invoice to the ledger, and it
                    ' returns False rather than throwing when the ledger refuses it.
                    RetVal = oinvoice.Update
                    If RetVal Then
                        ' The reserved number and status 3 are written back to the caller's
                        ' Invoice only after a successful save.
                        i.InvoiceRef = InvoiceRef
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' The engine's last error text is added only when it is non-empty, so the
                        ' generic message always comes first.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            Else 'credit note
                oinvoice = DirectCast(oWS.CreateObject("InvoicePost"), SageDataObject270.InvoicePost)
                ' This branch is the same sequence as the invoice branch but uses a different
                ' posting type and type code. It also cuts line text to 150 characters and sets
                ' the order numbers blank.
                oinvoice.Type = CType(279, SageDataObject270.InvoiceType)
                InvoiceRef = oinvoice.GetNextNumber
                oinvoice.Header("INVOICE_NUMBER").Value = InvoiceRef

                For repeater = 0 To i.Lines.Count - 1 ' product loop
                    Dim Ln As InvoiceLine = i.Lines(repeater)
                    oitem = DirectCast(oinvoice.Items.Add, SageDataObject270.InvoiceItem)
                    oitem.Text = Mid(Ln.Details, 1, 150)
                    If DescMode = 0 Then
                        oitem.Fields.Item("DESCRIPTION").Value = Mid(Ln.ctLineType, 1, 50)
                    Else
                        oitem.Fields.Item("DESCRIPTION").Value = Mid(Ln.Details, 1, 50)
                    End If
                    oitem.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(Ln.Quantity)
                    oitem.Fields.Item("UNIT_PRICE").Value = UnitPrice(Ln)
                    oitem.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(Ln.Net)
                    oitem.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(Ln.Net)
                    oitem.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(Ln.VAT)
                    oitem.Fields.Item("NOMINAL_CODE").Value = Ln.Nominal
                    oitem.Fields.Item("TAX_CODE").Value = CShort(Ln.VATDesc)
                    oitem.Fields.Item("TAX_RATE").Value = CDbl(Ln.VATRate)
                    oitem.Fields.Item("DEPT_NUMBER").Value = CInt(Ln.Department)
                    Ln = Nothing
                Next ' next Ln

                oinvoice.Header("INVOICE_DATE").Value = PostingDate
                oinvoice.Header("NOTES_1").Value = ""
                oinvoice.Header("NOTES_2").Value = ""
                oinvoice.Header("NOTES_3").Value = ""
                oinvoice.Header("TAKEN_BY").Value = ""
                oinvoice.Header("ORDER_NUMBER").Value = ""
                oinvoice.Header("CUST_ORDER_NUMBER").Value = ""
                oinvoice.Header("PAYMENT_REF").Value = ""
                oinvoice.Header("GLOBAL_NOM_CODE").Value = ""
                oinvoice.Header("GLOBAL_DETAILS").Value = ""
                oinvoice.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Header totals are made positive with Math.Abs, so an InvoiceNet of -120.50 is
                ' posted as 120.50. Line amounts are passed as they are.
                oinvoice.Header("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oinvoice.Header("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))

                orec = DirectCast(oWS.CreateObject("SalesRecord"), SageDataObject270.SalesRecord)
                orec.Fields("ACCOUNT_REF").Value = i.AccRef
                If orec.Find(False) Then
                    oinvoice.Header("ACCOUNT_REF").Value = CType(orec.Fields("ACCOUNT_REF").Value, String)
                    oinvoice.Header("NAME").Value = CType(orec.Fields("NAME").Value, String)
                    oinvoice.Header("ADDRESS_1").Value = CType(orec.Fields("ADDRESS_1").Value, String)
                    oinvoice.Header("ADDRESS_2").Value = CType(orec.Fields("ADDRESS_2").Value, String)
                    oinvoice.Header("ADDRESS_3").Value = CType(orec.Fields("ADDRESS_3").Value, String)
                    oinvoice.Header("ADDRESS_4").Value = CType(orec.Fields("ADDRESS_4").Value, String)
                    oinvoice.Header("ADDRESS_5").Value = CType(orec.Fields("ADDRESS_5").Value, String)

                    oinvoice.Header("DEL_ADDRESS_1").Value = CType(orec.Fields("DEL_ADDRESS_1").Value, String)
                    oinvoice.Header("DEL_ADDRESS_2").Value = CType(orec.Fields("DEL_ADDRESS_2").Value, String)
                    oinvoice.Header("DEL_ADDRESS_3").Value = CType(orec.Fields("DEL_ADDRESS_3").Value, String)
                    oinvoice.Header("DEL_ADDRESS_4").Value = CType(orec.Fields("DEL_ADDRESS_4").Value, String)
                    oinvoice.Header("DEL_ADDRESS_5").Value = CType(orec.Fields("DEL_ADDRESS_5").Value, String)

                    oinvoice.Header("CUST_TEL_NUMBER").Value = CType(orec.Fields("TELEPHONE").Value, String)
                    oinvoice.Header("CONTACT_NAME").Value = CType(orec.Fields("CONTACT_NAME").Value, String)
                    oinvoice.Header("GLOBAL_TAX_CODE").Value = CType(orec.Fields("DEF_TAX_CODE").Value, Short)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                'save it
                If Trial = False Then
                    ' Apply the changes so the invoice becomes a permanent record
                    Dim RetVal As Boolean
                    RetVal = oinvoice.Update
                    If RetVal Then
                        i.InvoiceRef = InvoiceRef
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            End If
            ' Both branches reach this point, and a failed Update still returns the reserved
            ' number. Callers that need to tell failure apart must check the error list or
            ' InvoiceStatus.
            Return InvoiceRef
        Catch ex As Exception
            AddError(ex.Message)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns 1 when the new sales record is saved and 0 otherwise, recording the reason through
    ''' AddError. Unlike the invoice methods it adds a record and does not look one up.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer

        Try
            Dim rec As SageDataObject270.SalesRecord = DirectCast(oWS.CreateObject("SalesRecord"), SageDataObject270.SalesRecord)
            ' AddNew prepares a blank record, and a False result skips all field assignments and
            ' reports failure.
            If rec.AddNew Then
                rec.Fields("ACCOUNT_REF").Value = i.AccRef
                rec.Fields("NAME").Value = i.AccName

                rec.Fields("ADDRESS_1").Value = i.Address1
                rec.Fields("ADDRESS_2").Value = i.Address2
                rec.Fields("ADDRESS_3").Value = i.Address3
                rec.Fields("ADDRESS_4").Value = i.Address4
                rec.Fields("ADDRESS_5").Value = i.Address5

                rec.Fields("CONTACT_NAME").Value = i.ContactName

                ' Telephone and fax are cut to their first 40 characters, while the other text
                ' fields are passed through whole.
                rec.Fields("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                rec.Fields("FAX").Value = Mid(i.Fax, 1, 40)

                rec.Fields("ANALYSIS_1").Value = ""
                rec.Fields("ANALYSIS_2").Value = ""
                rec.Fields("ANALYSIS_3").Value = ""

                ' Terms, the agreed-terms flag, country code and opening date come from inherited
                ' settings shared by every customer added. The nominal code, department and VAT
                ' number get fixed defaults.
                rec.Fields("TERMS").Value = DefTerms
                rec.Fields("TERMS_AGREED_FLAG").Value = AggreeTerms
                rec.Fields("DEF_NOM_CODE").Value = "0"
                rec.Fields("DEPT_NUMBER").Value = 0
                rec.Fields("VAT_REG_NUMBER").Value = ""
                rec.Fields("COUNTRY_CODE").Value = CountryCode
                rec.Fields("ACCOUNT_OPENED").Value = PostingDate
                If rec.Update = True Then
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
            ' The null check keeps the error message from reading AccRef on a missing Customer.
            If i IsNot Nothing Then
                AddError("Couldn't Create the customer record for " & i.AccRef)
                AddError(ex.Message)
            Else
                AddError(ex.Message)
            End If
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns how many customers were added. Each customer that is saved is removed from
    ''' CustomersToAdd, so the ones that failed remain in the list for a later attempt.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim Acount As Integer = 0
        Dim Ptr As Integer = 0
        Try
            If CustomersToAdd Is Nothing Then
                Return 0
            End If
            ' The loop walks from the last index down so that removing an item never shifts the
            ' items still to be visited. With three items and index 1 removed, index 0 is
            ' unaffected.
            For Ptr = CustomersToAdd.Count - 1 To 0 Step -1
                If AddOneCustomer(CustomersToAdd(Ptr)) = 1 Then
                    Acount = Acount + 1
                    'remove it from our list....nomore validation
                    CustomersToAdd.Remove(CustomersToAdd(Ptr))
                End If
            Next
            Return Acount
        Catch ex As Exception
            AddError(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Only the first 8 characters of the reference are searched, so "ABCDEFGHIJ" is looked up as
    ''' "ABCDEFGH". An exception also returns False, so a failed lookup looks the same as an unknown
    ''' account.
    ''' </summary>
    Public Overrides Function CheckCustomer(ByVal accref As String) As Boolean
        Try
            Dim rec As SageDataObject270.SalesRecord = DirectCast(oWS.CreateObject("SalesRecord"), SageDataObject270.SalesRecord)
            rec.Fields("ACCOUNT_REF").Value = Mid(accref, 1, 8)
            If rec.Find(False) Then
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
    ''' Success returns the company name; a refused connection or an exception returns an empty
    ''' string, but for "Username is already in use", which is returned as it is.
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String

        Dim Setup As SageDataObject270.SetupData
        Dim szWs As String
        Dim cRet As String = ""
        Try
            ' A new engine and workspace are created on every call. The workspace name is built
            ' from the current time, and the same name is passed to Connect.
            oSDO = New SageDataObject270.SDOEngine
            szWs = "TRE" & Format(Now(), "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(szWs)
            ' An empty data path never reaches Connect; it shows a message and returns an empty
            ' string.
            If szDataPath <> "" Then
                If oWS.Connect(szDataPath, User, Pwd, szWs) = True Then
                    Setup = DirectCast(oWS.CreateObject("SetUpData"), SageDataObject270.SetupData)
                    ' The company name is read from the setup record only after Connect succeeds,
                    ' and it is stored in CompanyName and returned.
                    CompanyName = CStr(Setup.Fields.Item("NAME").Value)
                    cRet = CompanyName
                    Connected = True
                Else
                    Connected = False
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    cRet = ""
                    Connected = False
                End If
            Else
                Connected = False
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                cRet = ""
                Connected = False
            End If
            Return cRet
        Catch ex As Exception
            ' The error text is compared exactly, so only that message reaches the caller; every
            ' other exception shows an error box and returns an empty string.
            If ex.Message = "Username is already in use" Then
                Return ex.Message
            Else
                ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
                Return ""
            End If
        End Try
    End Function
    ''' <summary>
    ''' The workspace is disconnected before both references are cleared, and Connected is reset
    ''' only when that succeeds. If Disconnect throws, an error box is shown and oWS and Connected
    ''' stay as they were.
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

            Connected = False

        Catch ex As Exception
            ctErrorBox(ex.Message & " in sg27Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
End Class
