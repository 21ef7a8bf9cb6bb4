''' <summary>
''' Posts invoices and credit notes and creates customer accounts through a SageDataObject190
''' engine, filling in the inherited SageBase members. LogOnAccounts must run first: it creates the
''' engine and workspace, and every other method builds its record objects from that workspace.
''' Failed saves are reported through AddError, with the engine's LastError text added when it has
''' any. Unexpected exceptions are either logged through AddError (posting) or shown in an error box
''' (customers, logon, disconnect). Disconnect releases the workspace and engine, so a new logon is
''' needed before any further posting or lookup.
''' </summary>
Public Class SG19
    Inherits SageBase
    ''' <summary>
    ''' Cleared by Disconnect together with the inherited Connected flag.
    ''' </summary>
    Dim iConnected As Boolean = False
    ''' <summary>
    ''' Engine created by LogOnAccounts. The other methods read its LastError text after a failed
    ''' Update or AddNew to add detail to the logged error.
    ''' </summary>
    Dim oSDO As SageDataObject190.SDOEngine
    ''' <summary>
    ''' Workspace opened by LogOnAccounts. It is Nothing before logon and after Disconnect, so any
    ''' call that creates a record in between throws and falls into that method's Catch.
    ''' </summary>
    Dim oWS As SageDataObject190.WorkSpace
    ''' <summary>
    ''' Builds one sales document from the invoice's lines and header totals and saves it unless
    ''' Trial is set. Returns the number reserved from GetNextNumber, or 0 when an exception is
    ''' caught. On a successful save, i gets the new reference and the invoiced status, which is why
    ''' it is passed ByRef.
    ''' </summary>
    Public Overrides Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As Invoice) As Integer
        Dim oInvoice As SageDataObject190.InvoicePost
        Dim oItem As SageDataObject190.InvoiceItem
        Dim oLine As InvoiceLine
        Dim oCustomer As SageDataObject190.SalesRecord

        Dim lRef As Integer = 0
        Dim Ptr As Integer = 0

        Try


            ' An InvoiceType below 2 (for example 0 or 1) posts a sales invoice. Any other value,
            ' such as 2 or 5, takes the credit-note branch.
            If i.InvoiceType < 2 Then
                oInvoice = oWS.CreateObject("InvoicePost")
                oInvoice.Type = SageDataObject190.InvoiceType.sdoSalesInvoice
                ' The number is taken before any line is added and is returned even in trial mode
                ' or when Update fails. In those cases it was never written to a saved document.
                lRef = oInvoice.GetNextNumber
                oInvoice.Header("INVOICE_NUMBER").Value = lRef
                For Ptr = 0 To i.Lines.Count - 1
                    oLine = i.Lines.Item(Ptr)
                    oItem = oInvoice.Items.Add
                    oItem.Text = oLine.Details
                    ' DescMode selects the description source. With 0, a 70-character line type
                    ' keeps its first 50 characters; any other value takes the first 50 of the
                    ' line details instead.
                    If DescMode = 0 Then
                        oItem.Fields.Item("DESCRIPTION").Value = Mid(oLine.ctLineType, 1, 50)
                    Else
                        oItem.Fields.Item("DESCRIPTION").Value = Mid(oLine.Details, 1, 50)
                    End If

                    oItem.Fields.Item("QTY_ORDER").Value = CDbl(oLine.Quantity)
                    oItem.Fields.Item("UNIT_PRICE").Value = UnitPrice(oLine)
                    oItem.Fields.Item("NET_AMOUNT").Value = CDbl(oLine.Net)
                    oItem.Fields.Item("FULL_NET_AMOUNT").Value = CDbl(oLine.Net)
                    oItem.Fields.Item("TAX_AMOUNT").Value = CDbl(oLine.VAT)
                    oItem.Fields.Item("NOMINAL_CODE").Value = oLine.Nominal
                    ' VATDesc must hold a number that fits a Short, for example "1". Text such as
                    ' "T1" makes CShort throw, so the method logs the message and returns 0
                    ' without posting.
                    oItem.Fields.Item("TAX_CODE").Value = CShort(oLine.VATDesc)
                    oItem.Fields.Item("TAX_RATE").Value = CDbl(oLine.VATRate)
                    oItem.Fields.Item("DEPT_NUMBER").Value = CInt(oLine.Department)
                    oLine = Nothing
                Next
                ' Every document in a run is dated with the shared PostingDate, not a date taken
                ' from the invoice.
                oInvoice.Header("INVOICE_DATE").Value = PostingDate
                oInvoice.Header("NOTES_1").Value = ""
                oInvoice.Header("NOTES_2").Value = ""
                oInvoice.Header("NOTES_3").Value = ""
                oInvoice.Header("TAKEN_BY").Value = ""
                oInvoice.Header("ORDER_NUMBER").Value = i.OrderNumber
                oInvoice.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oInvoice.Header("PAYMENT_REF").Value = ""
                oInvoice.Header("GLOBAL_NOM_CODE").Value = ""
                oInvoice.Header("GLOBAL_DETAILS").Value = ""
                ' Header type code 2 marks a sales invoice. The credit-note branch writes 4.
                oInvoice.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                oInvoice.Header("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oInvoice.Header("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)
                ' The account is looked up by reference so that name, addresses, phone, contact
                ' and default tax code can be copied from the customer record into the header.
                oCustomer = oWS.CreateObject("SalesRecord")
                oCustomer.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                ' If the account is not found, the error is logged but posting carries on. The
                ' header then has no ACCOUNT_REF from the customer record when Update is called.
                If oCustomer.Find(False) Then
                    oInvoice.Header("ACCOUNT_REF").Value = CStr(oCustomer.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header("NAME").Value = CStr(oCustomer.Fields.Item("NAME").Value)
                    oInvoice.Header("ADDRESS_1").Value = CStr(oCustomer.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header("ADDRESS_2").Value = CStr(oCustomer.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header("ADDRESS_3").Value = CStr(oCustomer.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header("ADDRESS_4").Value = CStr(oCustomer.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header("ADDRESS_5").Value = CStr(oCustomer.Fields.Item("ADDRESS_5").Value)

                    oInvoice.Header("DEL_ADDRESS_1").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header("DEL_ADDRESS_2").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header("DEL_ADDRESS_3").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header("DEL_ADDRESS_4").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header("DEL_ADDRESS_5").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_5").Value)

                    oInvoice.Header("CUST_TEL_NUMBER").Value = CStr(oCustomer.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header("CONTACT_NAME").Value = CStr(oCustomer.Fields.Item("CONTACT_NAME").Value)
                    ' The customer's default tax code becomes the document-wide tax code, while
                    ' each line keeps the code set from its own VATDesc.
                    oInvoice.Header("GLOBAL_TAX_CODE").Value = CShort(oCustomer.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                ' In trial mode the document is fully built, including the customer lookup, but
                ' never saved, so i keeps its old reference and status.
                If Trial = False Then
                    If oInvoice.Update Then
                        ' The reserved number is written back only after Update succeeds, which
                        ' lets callers tell posted invoices apart by status.
                        i.InvoiceRef = lRef
                        i.InvoiceStatus = ctStatus.ctsStatusInvoiced
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' LastError is checked for text so that an empty engine message does not
                        ' add a blank error entry.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If

                    End If
                End If

            Else
                ' The credit-note branch mirrors the invoice one. Differences are the type, line
                ' text cut to 150 characters, blank order numbers, type code 4 and absolute header
                ' totals.
                oInvoice = oWS.CreateObject("InvoicePost")
                oInvoice.Type = SageDataObject190.InvoiceType.sdoCreditNote
                lRef = oInvoice.GetNextNumber
                oInvoice.Header("INVOICE_NUMBER").Value = lRef
                For Ptr = 0 To i.Lines.Count - 1
                    oLine = i.Lines.Item(Ptr)
                    oItem = oInvoice.Items.Add
                    oItem.Text = Mid(oLine.Details, 1, 150)
                    If DescMode = 0 Then
                        oItem.Fields.Item("DESCRIPTION").Value = Mid(oLine.ctLineType, 1, 50)
                    Else
                        oItem.Fields.Item("DESCRIPTION").Value = Mid(oLine.Details, 1, 50)
                    End If
                    oItem.Fields.Item("QTY_ORDER").Value = CDbl(oLine.Quantity)
                    oItem.Fields.Item("UNIT_PRICE").Value = UnitPrice(oLine)
                    oItem.Fields.Item("NET_AMOUNT").Value = CDbl(oLine.Net)
                    oItem.Fields.Item("FULL_NET_AMOUNT").Value = CDbl(oLine.Net)
                    oItem.Fields.Item("TAX_AMOUNT").Value = CDbl(oLine.VAT)
                    oItem.Fields.Item("NOMINAL_CODE").Value = oLine.Nominal
                    oItem.Fields.Item("TAX_CODE").Value = CShort(oLine.VATDesc)
                    oItem.Fields.Item("TAX_RATE").Value = CDbl(oLine.VATRate)
                    oItem.Fields.Item("DEPT_NUMBER").Value = CDbl(oLine.Department)
                    oLine = Nothing
                Next
                oInvoice.Header("INVOICE_DATE").Value = PostingDate
                oInvoice.Header("NOTES_1").Value = ""
                oInvoice.Header("NOTES_2").Value = ""
                oInvoice.Header("NOTES_3").Value = ""
                oInvoice.Header("TAKEN_BY").Value = ""
                ' Credit notes do not carry the invoice's order or customer order numbers.
                oInvoice.Header("ORDER_NUMBER").Value = ""
                oInvoice.Header("CUST_ORDER_NUMBER").Value = ""
                oInvoice.Header("PAYMENT_REF").Value = ""
                oInvoice.Header("GLOBAL_NOM_CODE").Value = ""
                oInvoice.Header("GLOBAL_DETAILS").Value = ""
                oInvoice.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Header totals are made positive, so an InvoiceNet of -120.50 is written as
                ' 120.50. Line amounts are passed as they stand.
                oInvoice.Header("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oInvoice.Header("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))
                oCustomer = oWS.CreateObject("SalesRecord")
                oCustomer.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If oCustomer.Find(False) Then
                    oInvoice.Header("ACCOUNT_REF").Value = CStr(oCustomer.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header("NAME").Value = CStr(oCustomer.Fields.Item("NAME").Value)
                    oInvoice.Header("ADDRESS_1").Value = CStr(oCustomer.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header("ADDRESS_2").Value = CStr(oCustomer.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header("ADDRESS_3").Value = CStr(oCustomer.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header("ADDRESS_4").Value = CStr(oCustomer.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header("ADDRESS_5").Value = CStr(oCustomer.Fields.Item("ADDRESS_5").Value)

                    oInvoice.Header("DEL_ADDRESS_1").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header("DEL_ADDRESS_2").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header("DEL_ADDRESS_3").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header("DEL_ADDRESS_4").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header("DEL_ADDRESS_5").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_5").Value)

                    oInvoice.Header("CUST_TEL_NUMBER").Value = CStr(oCustomer.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header("CONTACT_NAME").Value = CStr(oCustomer.Fields.Item("CONTACT_NAME").Value)
                    oInvoice.Header("GLOBAL_TAX_CODE").Value = CShort(oCustomer.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                If Trial = False Then
                    If oInvoice.Update Then
                        i.InvoiceRef = lRef
                        i.InvoiceStatus = ctStatus.ctsStatusInvoiced
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            End If
            ' Reached after both branches, whether or not a save was attempted or succeeded.
            Return lRef
        Catch ex As Exception
            ' Any exception, such as a failed conversion or a missing workspace, is logged instead
            ' of shown. The 0 result tells the caller nothing was numbered.
            AddError(ex.Message)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Creates a sales account for each pending Customer and returns how many were saved. Saved
    ''' entries are removed from CustomersToAdd, so failed ones stay queued for another attempt.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim oCusto As SageDataObject190.SalesRecord
        Dim i As Integer
        Dim iAdded As Integer ' counter of the number of new customer accs added
        Dim CustoRec As Customer
        Try

            iAdded = 0
            ' No list means nothing to add, reported as 0 rather than as an error.
            If Me.CustomersToAdd Is Nothing Then
                Return 0
            End If

            ' The loop runs from the end because saved items are removed from the list. Going
            ' backwards means the removal never shifts an index still to be visited.
            For i = CustomersToAdd.Count - 1 To 0 Step -1
                oCusto = oWS.CreateObject("SalesRecord")
                CustoRec = CustomersToAdd.Item(i)
                ' AddNew must succeed before any field is set. A failure is logged and the item
                ' stays in the list.
                If oCusto.AddNew Then
                    oCusto.Fields.Item("ACCOUNT_REF").Value = CustoRec.AccRef
                    oCusto.Fields.Item("NAME").Value = CustoRec.AccName
                    oCusto.Fields.Item("ADDRESS_1").Value = CustoRec.Address1
                    oCusto.Fields.Item("ADDRESS_2").Value = CustoRec.Address2
                    oCusto.Fields.Item("ADDRESS_3").Value = CustoRec.Address3
                    oCusto.Fields.Item("ADDRESS_4").Value = CustoRec.Address4
                    oCusto.Fields.Item("ADDRESS_5").Value = CustoRec.Address5
                    oCusto.Fields.Item("CONTACT_NAME").Value = CustoRec.ContactName
                    ' Phone and fax are cut to 40 characters, while names and addresses are passed
                    ' through at full length.
                    oCusto.Fields.Item("TELEPHONE").Value = Mid(CustoRec.Telephone, 1, 40)
                    oCusto.Fields.Item("FAX").Value = Mid(CustoRec.Fax, 1, 40)

                    oCusto.Fields.Item("ANALYSIS_1").Value = ""
                    oCusto.Fields.Item("ANALYSIS_2").Value = ""
                    oCusto.Fields.Item("ANALYSIS_3").Value = ""

                    ' Terms, the agreed flag, country code and opening date come from shared
                    ' settings, so every account created in one call gets the same values.
                    oCusto.Fields.Item("TERMS").Value = DefTerms
                    oCusto.Fields.Item("TERMS_AGREED_FLAG").Value = CBool(AggreeTerms)



                    oCusto.Fields.Item("DEF_NOM_CODE").Value = "0"

                    oCusto.Fields.Item("DEPT_NUMBER").Value = 0
                    oCusto.Fields.Item("VAT_REG_NUMBER").Value = ""

                    oCusto.Fields.Item("COUNTRY_CODE").Value = CountryCode


                    oCusto.Fields.Item("ACCOUNT_OPENED").Value = PostingDate

                    If oCusto.Update Then
                        iAdded += 1
                        ' Removal is by object, so only this exact entry leaves the list.
                        CustomersToAdd.Remove(CustoRec)
                    Else
                        AddError("Couldn't Create the customer record for " & CustoRec.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                Else
                    AddError("Couldn't Create the customer record for " & CustoRec.AccRef)
                    If oSDO.LastError.Text.Length > 0 Then
                        AddError(oSDO.LastError.Text)
                    End If
                End If
            Next

            Return iAdded

        Catch ex As Exception
            ' An exception ends the whole loop and returns 0, even if some accounts were already
            ' saved and removed.
            ctErrorBox(ex.Message & " in AddNewCustomers", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when an account with exactly this reference is found. Any exception is
    ''' shown to the user and treated as not found.
    ''' </summary>
    Public Overrides Function CheckCustomer(ByVal accref As String) As Boolean
        Dim oCustomer As SageDataObject190.SalesRecord

        Try
            oCustomer = oWS.CreateObject("SalesRecord")
            oCustomer.Fields.Item("ACCOUNT_REF").Value = accref
            If oCustomer.Find(False) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in CheckCustomer", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Creates a new engine and workspace, lets the user choose a company, then connects with the
    ''' given credentials. Returns the company name on success, or an empty string on any failure,
    ''' and sets Connected to match.
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String

        Dim oData As SageDataObject190.SetupData
        Dim oWKSpaceRef As String
        Dim Path As String = ""

        Try
            oSDO = New SageDataObject190.SDOEngine
            ' The workspace name is "TRE" plus the current timestamp. The same name is passed to
            ' Connect below.
            oWKSpaceRef = "TRE" & Format(Now, "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(oWKSpaceRef)

            ' SelectCompany is given the current data path. A non-empty result replaces
            ' szDataPath, while an empty one keeps the previous path.
            Path = oSDO.SelectCompany(Me.szDataPath)

            If Path <> "" Then
                szDataPath = Path
            End If

            If szDataPath <> "" Then
                If oWS.Connect(szDataPath, User, Pwd, oWKSpaceRef) Then
                    oData = oWS.CreateObject("SetUpData")
                    ' The company name is read from the setup record and becomes the return value,
                    ' so a successful logon returns that name, not a path.
                    CompanyName = CStr(oData.Fields.Item("NAME").Value)
                    Path = Me.CompanyName
                    Connected = True
                Else
                    Connected = False
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    Path = ""
                    Connected = False
                End If
            Else
                Connected = False
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                Path = ""
                Connected = False
            End If

            ' Path holds the company name after a successful connection and an empty string
            ' otherwise.
            Return Path

        Catch ex As Exception
            ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Closes the workspace before dropping it, then drops the engine and clears both connection
    ''' flags. Each step is skipped when the object is already Nothing, so it can be called
    ''' repeatedly.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try
            If Not oWS Is Nothing Then
                ' The disconnect happens before the reference is cleared. If it throws, the Catch
                ' is reached with oWS and both flags left as they were.
                oWS.Disconnect()
                oWS = Nothing
            End If
            If Not oSDO Is Nothing Then
                oSDO = Nothing
            End If
            iConnected = False
            Connected = False
        Catch ex As Exception
            ctErrorBox(ex.Message & " in sg23Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

End Class
