' Posts sales invoices and creates customer accounts through the SDO engine, overriding the
' SageBase operations. LogOnAccounts must run first: it creates the engine and a workspace, kept
' in oSDO and oWS, and the other methods use that workspace to create InvoicePost, SalesRecord and
' SetupData objects. PostOneInvoice and AddOneCustomer copy fields from the program's own Invoice
' and Customer objects into those records and call Update. Failures go to AddError, together with
' the engine's LastError text. Disconnect releases the workspace and the engine and clears the
' connected flags.
Imports SageDataObject290

Public Class SG29
    Inherits garmeLix.SageBase
    ''' <summary>
    ''' Only Disconnect touches this flag in this class; the base-class Connected flag is the one
    ''' LogOnAccounts sets.
    ''' </summary>
    Dim iConnected As Boolean = False
    ''' <summary>
    ''' Created by LogOnAccounts; its LastError text is added to the error list after a failed
    ''' AddNew or Update.
    ''' </summary>
    Dim oSDO As SDOEngine
    ''' <summary>
    ''' Nothing until LogOnAccounts runs and again after Disconnect; calls made then throw, and each
    ''' method's Catch block turns that into an error entry or a 0 or False result.
    ''' </summary>
    Dim oWS As WorkSpace


    ''' <summary>
    ''' Builds one invoice posting from i and commits it unless Trial is True. An InvoiceType below
    ''' 2 takes the first branch and anything else takes the second. Both branches fetch the next
    ''' invoice number, add one item per invoice line, fill the header and copy the customer details
    ''' from the matching sales record. Returns the fetched number, or 0 on an exception. In trial
    ''' mode nothing is written and i is unchanged, so a committed posting shows as InvoiceStatus 3
    ''' with InvoiceRef holding the number.
    ''' </summary>
    Public Overrides Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As garmeLix.Invoice) As Integer

        Dim oPost As InvoicePost
        Dim oLine As InvoiceItem
        Dim oCustomer As SalesRecord
        Dim iRec As Integer = 0
        Dim x As Integer = 0
        Try

            If i.InvoiceType < 2 Then
                oPost = CType(oWS.CreateObject("InvoicePost"), InvoicePost)
                oPost.Type = CType(264, InvoiceType)
                ' The number is fetched before any item is added, and it is what the function
                ' returns, in trial mode as well.
                iRec = oPost.GetNextNumber()
                oPost.Header("INVOICE_NUMBER").Value = iRec
                For x = 0 To i.Lines.Count - 1
                    Dim post As garmeLix.InvoiceLine = i.Lines(x)
                    oLine = CType(oPost.Items.Add, InvoiceItem)
                    oLine.Text = post.Details
                    ' DescMode 0 uses the line type as the description and any other value uses
                    ' the details; either is cut to its first 50 characters, so a 70-character
                    ' text keeps characters 1 to 50.
                    If DescMode = 0 Then
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(post.ctLineType, 1, 50)
                    Else
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(post.Details, 1, 50)
                    End If
                    oLine.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(post.Quantity)
                    ' The unit price comes from the UnitPrice helper, not from a field of the
                    ' line.
                    oLine.Fields.Item("UNIT_PRICE").Value = UnitPrice(post)
                    oLine.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(post.Net)
                    oLine.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(post.Net)
                    oLine.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(post.VAT)
                    oLine.Fields.Item("NOMINAL_CODE").Value = post.Nominal
                    ' VATDesc must hold a number that fits a Short, and Department a number;
                    ' otherwise the conversion throws and the whole invoice ends in the Catch
                    ' block with a 0 result.
                    oLine.Fields.Item("TAX_CODE").Value = CShort(post.VATDesc)
                    oLine.Fields.Item("TAX_RATE").Value = CDbl(post.VATRate)
                    oLine.Fields.Item("DEPT_NUMBER").Value = CDbl(post.Department)
                    post = Nothing
                Next

                oPost.Header("INVOICE_DATE").Value = PostingDate
                oPost.Header("NOTES_1").Value = ""
                oPost.Header("NOTES_2").Value = ""
                oPost.Header("NOTES_3").Value = ""
                oPost.Header("TAKEN_BY").Value = ""
                oPost.Header("ORDER_NUMBER").Value = i.OrderNumber
                oPost.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oPost.Header("PAYMENT_REF").Value = ""
                oPost.Header("GLOBAL_NOM_CODE").Value = ""
                oPost.Header("GLOBAL_DETAILS").Value = ""
                oPost.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                ' Header totals come from the invoice's own totals, not from the lines added
                ' above, so they agree only if the caller keeps them consistent.
                oPost.Header("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oPost.Header("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)
                oCustomer = oWS.CreateObject("SalesRecord")
                oCustomer.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                ' When no account is found, the error is recorded but the posting carries on; the
                ' account reference, name and address header fields are then not set here.
                If (oCustomer.Find(False) = True) Then
                    oPost.Header("ACCOUNT_REF").Value = CStr(oCustomer.Fields.Item("ACCOUNT_REF").Value)
                    oPost.Header("NAME").Value = CStr(oCustomer.Fields.Item("NAME").Value)
                    oPost.Header("ADDRESS_1").Value = CStr(oCustomer.Fields.Item("ADDRESS_1").Value)
                    oPost.Header("ADDRESS_2").Value = CStr(oCustomer.Fields.Item("ADDRESS_2").Value)
                    oPost.Header("ADDRESS_3").Value = CStr(oCustomer.Fields.Item("ADDRESS_3").Value)
                    oPost.Header("ADDRESS_4").Value = CStr(oCustomer.Fields.Item("ADDRESS_4").Value)
                    oPost.Header("ADDRESS_5").Value = CStr(oCustomer.Fields.Item("ADDRESS_5").Value)
                    oPost.Header("DEL_ADDRESS_1").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_1").Value)
                    oPost.Header("DEL_ADDRESS_2").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_2").Value)
                    oPost.Header("DEL_ADDRESS_3").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_3").Value)
                    oPost.Header("DEL_ADDRESS_4").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_4").Value)
                    oPost.Header("DEL_ADDRESS_5").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_5").Value)
                    oPost.Header("CUST_TEL_NUMBER").Value = CStr(oCustomer.Fields.Item("TELEPHONE").Value)
                    oPost.Header("CONTACT_NAME").Value = CStr(oCustomer.Fields.Item("CONTACT_NAME").Value)
                    oPost.Header("GLOBAL_TAX_CODE").Value = CShort(oCustomer.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                ' Only here is anything written. Update commits the posting, and on success the
                ' invoice takes the fetched number as its reference and status 3. On failure, the
                ' engine's last error text is added when it is not empty.
                If Trial = False Then
                    If oPost.Update Then
                        i.InvoiceRef = CStr(iRec)
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            Else
                ' Second branch, for InvoiceType 2 and above. It uses numeric type 279 and type
                ' code 4 where the first branch uses 264 and 2.
                oPost = CType(oWS.CreateObject("InvoicePost"), InvoicePost)
                oPost.Type = CType(279, InvoiceType)
                iRec = oPost.GetNextNumber()
                oPost.Header("INVOICE_NUMBER").Value = iRec
                For x = 0 To i.Lines.Count - 1
                    Dim post As garmeLix.InvoiceLine = i.Lines(x)
                    oLine = CType(oPost.Items.Add, InvoiceItem)
                    ' Here the line text is cut to 150 characters; the first branch passes the
                    ' details whole.
                    oLine.Text = Mid(post.Details, 1, 150)
                    If DescMode = 0 Then
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(post.ctLineType, 1, 50)
                    Else
                        oLine.Fields.Item("DESCRIPTION").Value = Mid(post.Details, 1, 50)
                    End If
                    oLine.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(post.Quantity)
                    oLine.Fields.Item("UNIT_PRICE").Value = UnitPrice(post)
                    oLine.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(post.Net)
                    oLine.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(post.Net)
                    oLine.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(post.VAT)
                    oLine.Fields.Item("NOMINAL_CODE").Value = post.Nominal
                    oLine.Fields.Item("TAX_CODE").Value = CShort(post.VATDesc)
                    oLine.Fields.Item("TAX_RATE").Value = CDbl(post.VATRate)
                    oLine.Fields.Item("DEPT_NUMBER").Value = CInt(post.Department)
                    post = Nothing
                Next

                oPost.Header("INVOICE_DATE").Value = PostingDate
                oPost.Header("NOTES_1").Value = ""
                oPost.Header("NOTES_2").Value = ""
                oPost.Header("NOTES_3").Value = ""
                oPost.Header("TAKEN_BY").Value = ""
                ' Order and customer order numbers are left blank in this branch instead of being
                ' copied from the invoice.
                oPost.Header("ORDER_NUMBER").Value = ""
                oPost.Header("CUST_ORDER_NUMBER").Value = ""
                oPost.Header("PAYMENT_REF").Value = ""
                oPost.Header("GLOBAL_NOM_CODE").Value = ""
                oPost.Header("GLOBAL_DETAILS").Value = ""
                oPost.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Totals are stored as absolute values, so a net of -120.50 is written as 120.50;
                ' the per-line amounts above keep their signs.
                oPost.Header("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oPost.Header("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))
                oCustomer = oWS.CreateObject("SalesRecord")
                oCustomer.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If (oCustomer.Find(False) = True) Then
                    oPost.Header("ACCOUNT_REF").Value = CStr(oCustomer.Fields.Item("ACCOUNT_REF").Value)
                    oPost.Header("NAME").Value = CStr(oCustomer.Fields.Item("NAME").Value)
                    oPost.Header("ADDRESS_1").Value = CStr(oCustomer.Fields.Item("ADDRESS_1").Value)
                    oPost.Header("ADDRESS_2").Value = CStr(oCustomer.Fields.Item("ADDRESS_2").Value)
                    oPost.Header("ADDRESS_3").Value = CStr(oCustomer.Fields.Item("ADDRESS_3").Value)
                    oPost.Header("ADDRESS_4").Value = CStr(oCustomer.Fields.Item("ADDRESS_4").Value)
                    oPost.Header("ADDRESS_5").Value = CStr(oCustomer.Fields.Item("ADDRESS_5").Value)
                    oPost.Header("DEL_ADDRESS_1").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_1").Value)
                    oPost.Header("DEL_ADDRESS_2").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_2").Value)
                    oPost.Header("DEL_ADDRESS_3").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_3").Value)
                    oPost.Header("DEL_ADDRESS_4").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_4").Value)
                    oPost.Header("DEL_ADDRESS_5").Value = CStr(oCustomer.Fields.Item("DEL_ADDRESS_5").Value)
                    oPost.Header("CUST_TEL_NUMBER").Value = CStr(oCustomer.Fields.Item("TELEPHONE").Value)
                    oPost.Header("CONTACT_NAME").Value = CStr(oCustomer.Fields.Item("CONTACT_NAME").Value)
                    oPost.Header("GLOBAL_TAX_CODE").Value = CShort(oCustomer.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                If Trial = False Then
                    If oPost.Update Then
                        i.InvoiceRef = CStr(iRec)
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            End If
            PostOneInvoice = iRec
        Catch ex As Exception
            AddError(ex.Message)
            PostOneInvoice = 0
        End Try

    End Function

    ''' <summary>
    ''' Creates one sales account from a Customer. AddNew prepares a new record, and the fields are
    ''' filled from i plus base-class defaults for terms, country and opening date. Update then
    ''' commits it. Returns 1 on success; on any failure it adds the reason to the error list and
    ''' returns 0.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer

        Try
            Dim SDO As SalesRecord
            SDO = oWS.CreateObject("SalesRecord")

            If SDO.AddNew = True Then

                SDO.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                SDO.Fields.Item("NAME").Value = i.AccName
                SDO.Fields.Item("ADDRESS_1").Value = i.Address1
                SDO.Fields.Item("ADDRESS_2").Value = i.Address2
                SDO.Fields.Item("ADDRESS_3").Value = i.Address3
                SDO.Fields.Item("ADDRESS_4").Value = i.Address4
                SDO.Fields.Item("ADDRESS_5").Value = i.Address5
                SDO.Fields.Item("CONTACT_NAME").Value = i.ContactName
                ' Telephone and fax are cut to 40 characters; the other text fields are passed as
                ' they are.
                SDO.Fields.Item("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                SDO.Fields.Item("FAX").Value = Mid(i.Fax, 1, 40)
                SDO.Fields.Item("E_MAIL").Value = i.Email
                SDO.Fields.Item("ANALYSIS_1").Value = ""
                SDO.Fields.Item("ANALYSIS_2").Value = ""
                SDO.Fields.Item("ANALYSIS_3").Value = ""
                SDO.Fields.Item("TERMS").Value = DefTerms
                SDO.Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                SDO.Fields.Item("DEF_NOM_CODE").Value = "0"
                SDO.Fields.Item("DEPT_NUMBER").Value = 0
                SDO.Fields.Item("VAT_REG_NUMBER").Value = ""
                SDO.Fields.Item("COUNTRY_CODE").Value = CountryCode
                SDO.Fields.Item("ACCOUNT_OPENED").Value = PostingDate

                If SDO.Update = True Then
                    AddOneCustomer = 1
                Else
                    AddError("Couldn't Create the customer record for " & i.AccRef)
                    If oSDO.LastError.Text.Length > 0 Then
                        AddError(oSDO.LastError.Text)
                    End If
                    AddOneCustomer = 0
                End If
            Else
                AddError("Couldn't Create the customer record for " & i.AccRef)
                If oSDO.LastError.Text.Length > 0 Then
                    AddError(oSDO.LastError.Text)
                End If
                AddOneCustomer = 0
            End If

        Catch ex As Exception
            ' The account reference is used only when i is not Nothing, since reading it otherwise
            ' would throw again inside the handler.
            If Not i Is Nothing Then
                AddError("Couldn't Create the customer record for " & i.AccRef)
                AddError(ex.Message)
            Else
                AddError(ex.Message)
            End If
            AddOneCustomer = 0
        End Try

    End Function

    ''' <summary>
    ''' Tries to add each customer in CustomersToAdd and returns how many succeeded. Added customers
    ''' are removed from the list, so failed ones stay there for a later call. Returns 0 when the
    ''' list is Nothing, because Exit Function leaves the default result.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer

        Dim c As Integer = 0
        Dim x As Integer = 0
        Try
            If CustomersToAdd Is Nothing Then Exit Function

            ' Walking from the last index down means removing item x never shifts the items still
            ' to visit. With three entries where entries 2 and 0 succeed, c ends as 2 and only the
            ' original entry 1 remains.
            For x = CustomersToAdd.Count - 1 To 0 Step -1
                If AddOneCustomer(CustomersToAdd(x)) = 1 Then
                    c += 1
                    CustomersToAdd.Remove(CustomersToAdd(x))
                End If
            Next

            AddNewCustomers = c

        Catch ex As Exception
            AddError(ex.Message)
            AddNewCustomers = 0
        End Try

    End Function

    ''' <summary>
    ''' Reports whether a sales account exists for accref. Only the first 8 characters are searched,
    ''' so "ABCDEFGHIJ" is looked up as "ABCDEFGH". Any exception, including a missing workspace,
    ''' gives False.
    ''' </summary>
    Public Overrides Function CheckCustomer(ByVal accref As String) As Boolean
        Try
            Dim SDO As SalesRecord
            SDO = oWS.CreateObject("SalesRecord")

            SDO.Fields.Item("ACCOUNT_REF").Value = Mid(accref, 1, 8)

            If SDO.Find(False) Then
                CheckCustomer = True
            Else
                CheckCustomer = False
            End If
        Catch
            CheckCustomer = False
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Returns the company name on success and "" when the connection fails, no path is set or an
    ''' exception other than "Username is already in use" (returned as it is) occurs.
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String
        Dim szCountry As String = ""
        Try

            'Create the SDOEngine object
            oSDO = New SDOEngine

            'Create a workspace and connect to the data:
            Dim szDBID As String = "TRE" & Format(Now(), "ddMMyyyhhmmss")
            ' The workspace name is "TRE" followed by the current date and time, and the same name
            ' is passed to Connect as its last argument.
            oWS = CType(oSDO.Workspaces.Add(szDBID), WorkSpace)

            If szDataPath <> "" Then

                If oWS.Connect(szDataPath, User, Pwd, szDBID) = True Then
                    Dim oSetups As SetupData
                    oSetups = oWS.CreateObject("SetUpData")
                    ' The company name read from the setup record is stored in CompanyName and
                    ' also returned through szCountry.
                    CompanyName = CStr(oSetups.Fields.Item("NAME").Value)
                    szCountry = CompanyName
                    Connected = True
                Else
                    Connected = False
                    ' A failed connection is shown to the user in an application-modal box, and
                    ' Connected is left False.
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    szCountry = ""
                    Connected = False
                End If
            Else
                Connected = False
                ' Without a data path no connection is attempted; the engine and workspace created
                ' above are still kept in oSDO and oWS.
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                szCountry = ""
                Connected = False
            End If
            LogOnAccounts = szCountry

        Catch ex As Exception
            ' This exact message is returned without showing an error box. Any other exception is
            ' shown to the user and gives "".
            If ex.Message = "Username is already in use" Then
                LogOnAccounts = ex.Message
                Exit Function
            Else
                ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
                LogOnAccounts = ""
            End If
        End Try

    End Function
    ''' <summary>
    ''' Releases the workspace and engine so that a later LogOnAccounts builds fresh ones, then
    ''' clears both connected flags. It can be called when never connected, because both references
    ''' are checked for Nothing. If oWS.Disconnect throws, the references and flags stay as they
    ''' were and the message is shown instead.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try
            If oWS Is Nothing = False Then
                oWS.Disconnect()
                oWS = Nothing
            End If
            If Not oSDO Is Nothing Then
                oSDO = Nothing
            End If
            iConnected = False
            Connected = False

        Catch ex As Exception
            ctErrorBox(ex.Message & " in sg29Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

End Class
