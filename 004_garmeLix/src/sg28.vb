''' <summary>
''' Connects to an accounting data set through the SageDataObject280 engine, then writes invoices
''' and new customer records into it. LogOnAccounts has to run first, because it creates the engine
''' and the workspace that the other methods use to create their InvoicePost, SalesRecord and setup
''' objects; Disconnect releases both. PostOneInvoice builds an invoice header with one item per
''' invoice line, copies name, address and the default tax code from the matching customer record,
''' and writes it only when Trial is False. AddNewCustomers works through the shared CustomersToAdd
''' list, writing each entry through AddOneCustomer and removing those that were written. Posting
''' and customer errors are collected through AddError and turned into return values, while log-on
''' and disconnect problems are shown in dialogs.
''' </summary>
Public Class SG28
    Inherits SageBase
    Private iConnected As Boolean = False
    Dim oSDO As SageDataObject280.SDOEngine
    Dim oWS As SageDataObject280.WorkSpace
    ''' <summary>
    ''' Returns the number from GetNextNumber even when Trial is True or the update fails; it
    ''' returns 0 only when an exception is caught. Because i is passed ByRef, a successful write
    ''' changes its InvoiceRef and InvoiceStatus.
    ''' </summary>
    Public Overrides Function PostOneInvoice(Trial As Boolean, ByRef i As Invoice) As Integer
        Dim ih As SageDataObject280.InvoicePost
        Dim iItem As SageDataObject280.InvoiceItem
        Dim p As SageDataObject280.SalesRecord
        Dim ilCount As Integer = 0
        Dim invRef As Integer = 0
        Try
            ' An InvoiceType below 2 takes this branch. Any other value takes the second branch,
            ' which blanks the order numbers, sets a different INVOICE_TYPE_CODE and posts
            ' absolute totals.
            If i.InvoiceType < 2 Then
                ih = oWS.CreateObject("InvoicePost")
                ih.Type = CType(264, SageDataObject280.InvoiceType)
                ' The number is fetched before any field is filled, so a trial run asks the engine
                ' for it too.
                invRef = ih.GetNextNumber

                ih.Header("INVOICE_NUMBER").Value = invRef

                ' Add each nominal line
                For ilCount = 0 To i.Lines.Count - 1
                    Dim l As InvoiceLine
                    l = i.Lines(ilCount)
                    iItem = ih.Items.Add

                    iItem.Text = l.Details
                    ' DescMode 0 takes the description from the line type, and any other value
                    ' takes it from the details. Mid keeps the first 50 characters, so
                    ' "Consultancy" stays whole and a 70-character text loses its last 20.
                    If Me.DescMode = 0 Then
                        iItem.Fields.Item("DESCRIPTION").Value = Mid(l.ctLineType, 1, 50)
                    Else
                        iItem.Fields.Item("DESCRIPTION").Value = Mid(l.Details, 1, 50)
                    End If
                    iItem.Fields.Item("QTY_ORDER").Value = (System.Convert.ToDouble(l.Quantity))
                    ' UNIT_PRICE receives the line net divided by a non-zero quantity. NET_AMOUNT
                    ' and FULL_NET_AMOUNT receive the line net.
                    iItem.Fields.Item("UNIT_PRICE").Value = UnitPrice(l)
                    iItem.Fields.Item("NET_AMOUNT").Value = (System.Convert.ToDouble(l.Net))
                    iItem.Fields.Item("FULL_NET_AMOUNT").Value = (System.Convert.ToDouble(l.Net))
                    iItem.Fields.Item("TAX_AMOUNT").Value = (System.Convert.ToDouble(l.VAT))
                    iItem.Fields.Item("NOMINAL_CODE").Value = l.Nominal
                    ' CShort and CDbl throw on text that is not numeric, such as a VATDesc of
                    ' "T1". That exception abandons the whole invoice, and the catch returns 0.
                    iItem.Fields.Item("TAX_CODE").Value = CShort(l.VATDesc)
                    iItem.Fields.Item("TAX_RATE").Value = CDbl(l.VATRate)
                    iItem.Fields.Item("DEPT_NUMBER").Value = CDbl(l.Department)
                    l = Nothing
                Next

                ' Header Section
                ih.Header("INVOICE_DATE").Value = PostingDate         ' PostingDate
                ih.Header("NOTES_1").Value = ""
                ih.Header("NOTES_2").Value = ""
                ih.Header("NOTES_3").Value = ""
                ih.Header("TAKEN_BY").Value = ""
                ih.Header("ORDER_NUMBER").Value = i.OrderNumber
                ih.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                ih.Header("PAYMENT_REF").Value = ""
                ih.Header("GLOBAL_NOM_CODE").Value = ""
                ih.Header("GLOBAL_DETAILS").Value = ""
                ih.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                ' Amounts
                ih.Header("ITEMS_NET").Value = (System.Convert.ToDouble(i.InvoiceNet))
                ih.Header("ITEMS_TAX").Value = (System.Convert.ToDouble(i.InvoiceVAT))

                'Now the Customer Details
                p = oWS.CreateObject("SalesRecord")
                p.Fields.Item("ACCOUNT_REF").Value = i.AccRef

                If p.Find(False) Then
                    ' Header Section
                    ih.Header("ACCOUNT_REF").Value = CStr(p.Fields.Item("ACCOUNT_REF").Value)
                    ih.Header("NAME").Value = CStr(p.Fields.Item("NAME").Value)
                    ih.Header("ADDRESS_1").Value = CStr(p.Fields.Item("ADDRESS_1").Value)
                    ih.Header("ADDRESS_2").Value = CStr(p.Fields.Item("ADDRESS_2").Value)
                    ih.Header("ADDRESS_3").Value = CStr(p.Fields.Item("ADDRESS_3").Value)
                    ih.Header("ADDRESS_4").Value = CStr(p.Fields.Item("ADDRESS_4").Value)
                    ih.Header("ADDRESS_5").Value = CStr(p.Fields.Item("ADDRESS_5").Value)
                    ih.Header("DEL_ADDRESS_1").Value = CStr(p.Fields.Item("DEL_ADDRESS_1").Value)
                    ih.Header("DEL_ADDRESS_2").Value = CStr(p.Fields.Item("DEL_ADDRESS_2").Value)
                    ih.Header("DEL_ADDRESS_3").Value = CStr(p.Fields.Item("DEL_ADDRESS_3").Value)
                    ih.Header("DEL_ADDRESS_4").Value = CStr(p.Fields.Item("DEL_ADDRESS_4").Value)
                    ih.Header("DEL_ADDRESS_5").Value = CStr(p.Fields.Item("DEL_ADDRESS_5").Value)
                    ih.Header("CUST_TEL_NUMBER").Value = CStr(p.Fields.Item("TELEPHONE").Value)
                    ih.Header("CONTACT_NAME").Value = CStr(p.Fields.Item("CONTACT_NAME").Value)
                    ' The customer's DEF_TAX_CODE becomes the header's global tax code and must
                    ' convert to a Short.
                    ih.Header("GLOBAL_TAX_CODE").Value = CShort(p.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If

                ' With Trial True nothing is written and i keeps its InvoiceRef and status, yet
                ' the caller still receives invRef.
                If Trial = False Then
                    If ih.Update() Then
                        i.InvoiceRef = invRef
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' LastError is read only after a failed Update, and its text is logged as
                        ' a second entry when it is not empty.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            Else
                ' Follows the same build order as the first branch, with a different InvoicePost
                ' type value.
                ih = oWS.CreateObject("InvoicePost")
                ih.Type = CType(279, SageDataObject280.InvoiceType)
                invRef = ih.GetNextNumber

                ih.Header("INVOICE_NUMBER").Value = invRef

                ' Add each nominal line
                For ilCount = 0 To i.Lines.Count - 1
                    Dim l As InvoiceLine
                    l = i.Lines(ilCount)
                    iItem = ih.Items.Add
                    ' Unlike the first branch, the item text is cut to its first 150 characters.
                    iItem.Text = Mid(l.Details, 1, 150)

                    If Me.DescMode = 0 Then
                        iItem.Fields.Item("DESCRIPTION").Value = Mid(l.ctLineType, 1, 50)
                    Else
                        iItem.Fields.Item("DESCRIPTION").Value = Mid(l.Details, 1, 50)
                    End If

                    iItem.Fields.Item("QTY_ORDER").Value = (System.Convert.ToDouble(l.Quantity))
                    iItem.Fields.Item("UNIT_PRICE").Value = UnitPrice(l)
                    iItem.Fields.Item("NET_AMOUNT").Value = (System.Convert.ToDouble(l.Net))
                    iItem.Fields.Item("FULL_NET_AMOUNT").Value = (System.Convert.ToDouble(l.Net))
                    iItem.Fields.Item("TAX_AMOUNT").Value = (System.Convert.ToDouble(l.VAT))
                    iItem.Fields.Item("NOMINAL_CODE").Value = l.Nominal
                    iItem.Fields.Item("TAX_CODE").Value = CShort(l.VATDesc)
                    iItem.Fields.Item("TAX_RATE").Value = CDbl(l.VATRate)
                    iItem.Fields.Item("DEPT_NUMBER").Value = CInt(l.Department)
                    l = Nothing
                Next

                ' Header Section

                ih.Header("INVOICE_DATE").Value = PostingDate         ' PostingDate
                ih.Header("NOTES_1").Value = ""
                ih.Header("NOTES_2").Value = ""
                ih.Header("NOTES_3").Value = ""
                ih.Header("TAKEN_BY").Value = ""
                ' Order numbers are left blank in this branch, whatever the invoice holds.
                ih.Header("ORDER_NUMBER").Value = ""
                ih.Header("CUST_ORDER_NUMBER").Value = ""
                ih.Header("PAYMENT_REF").Value = ""
                ih.Header("GLOBAL_NOM_CODE").Value = ""
                ih.Header("GLOBAL_DETAILS").Value = ""
                ih.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Amounts
                ih.Header("ITEMS_NET").Value = (System.Convert.ToDouble(Math.Abs(i.InvoiceNet)))
                ih.Header("ITEMS_TAX").Value = (System.Convert.ToDouble(Math.Abs(i.InvoiceVAT)))

                'Now the Customer Details
                p = oWS.CreateObject("SalesRecord")
                p.Fields.Item("ACCOUNT_REF").Value = i.AccRef

                If p.Find(False) Then
                    ' Header Section
                    ih.Header("ACCOUNT_REF").Value = CStr(p.Fields.Item("ACCOUNT_REF").Value)
                    ih.Header("NAME").Value = CStr(p.Fields.Item("NAME").Value)
                    ih.Header("ADDRESS_1").Value = CStr(p.Fields.Item("ADDRESS_1").Value)
                    ih.Header("ADDRESS_2").Value = CStr(p.Fields.Item("ADDRESS_2").Value)
                    ih.Header("ADDRESS_3").Value = CStr(p.Fields.Item("ADDRESS_3").Value)
                    ih.Header("ADDRESS_4").Value = CStr(p.Fields.Item("ADDRESS_4").Value)
                    ih.Header("ADDRESS_5").Value = CStr(p.Fields.Item("ADDRESS_5").Value)
                    ih.Header("DEL_ADDRESS_1").Value = CStr(p.Fields.Item("DEL_ADDRESS_1").Value)
                    ih.Header("DEL_ADDRESS_2").Value = CStr(p.Fields.Item("DEL_ADDRESS_2").Value)
                    ih.Header("DEL_ADDRESS_3").Value = CStr(p.Fields.Item("DEL_ADDRESS_3").Value)
                    ih.Header("DEL_ADDRESS_4").Value = CStr(p.Fields.Item("DEL_ADDRESS_4").Value)
                    ih.Header("DEL_ADDRESS_5").Value = CStr(p.Fields.Item("DEL_ADDRESS_5").Value)
                    ih.Header("CUST_TEL_NUMBER").Value = CStr(p.Fields.Item("TELEPHONE").Value)
                    ih.Header("CONTACT_NAME").Value = CStr(p.Fields.Item("CONTACT_NAME").Value)
                    ih.Header("GLOBAL_TAX_CODE").Value = CShort(p.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If

                ' Writes and updates i exactly as in the first branch, and only when Trial is
                ' False.
                If Trial = False Then
                    If ih.Update() Then
                        i.InvoiceRef = invRef
                        i.InvoiceStatus = 3
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            End If

            Return invRef
        Catch ex As Exception
            AddError(ex.Message)
            Return 0
        End Try


    End Function


    ''' <summary>
    ''' Creates one customer record from i. It returns 1 when the engine accepts the record and 0
    ''' otherwise, with the reason logged. AddNewCustomers uses that 1 to decide whether to drop the
    ''' customer from the pending list.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer
        Try
            Dim g As SageDataObject280.SalesRecord = oWS.CreateObject("SalesRecord")
            ' If AddNew fails, no new record could be started. That case is logged the same way as
            ' a failed Update.
            If g.AddNew Then
                g.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                g.Fields.Item("NAME").Value = i.AccName
                g.Fields.Item("ADDRESS_1").Value = i.Address1
                g.Fields.Item("ADDRESS_2").Value = i.Address2
                g.Fields.Item("ADDRESS_3").Value = i.Address3
                g.Fields.Item("ADDRESS_4").Value = i.Address4
                g.Fields.Item("ADDRESS_5").Value = i.Address5
                g.Fields.Item("CONTACT_NAME").Value = i.ContactName
                ' Telephone and fax are cut to 40 characters, while the name, address and contact
                ' fields are passed uncut.
                g.Fields.Item("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                g.Fields.Item("FAX").Value = Mid(i.Fax, 1, 40)
                g.Fields.Item("ANALYSIS_1").Value = ""
                g.Fields.Item("ANALYSIS_2").Value = ""
                g.Fields.Item("ANALYSIS_3").Value = ""
                ' Terms, the terms-agreed flag and the country code come from class-level
                ' settings, and the opening date is PostingDate, so every customer added in one
                ' run gets the same values.
                g.Fields.Item("TERMS").Value = DefTerms
                g.Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                g.Fields.Item("DEF_NOM_CODE").Value = "0"
                g.Fields.Item("DEPT_NUMBER").Value = 0
                g.Fields.Item("VAT_REG_NUMBER").Value = ""
                g.Fields.Item("COUNTRY_CODE").Value = CountryCode
                g.Fields.Item("ACCOUNT_OPENED").Value = PostingDate
                If g.Update() = True Then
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
            ' i can be Nothing here, because reading i.AccRef above would then throw. The check
            ' stops the handler from throwing a second time.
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
    ''' Returns how many customers were written. If CustomersToAdd is Nothing, it returns 0 without
    ''' touching anything.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim custadded As Integer = 0
        Dim lngCount As Integer = 0
        Try
            If CustomersToAdd Is Nothing Then
                Return 0
            End If

            ' The loop runs from the last index down, so removing a written customer does not
            ' shift the indexes still to be visited. With three pending and the middle one
            ' failing, indexes 2 and 0 are removed and the failed one stays for a later call.
            For lngCount = CustomersToAdd.Count - 1 To 0 Step -1
                If AddOneCustomer(CustomersToAdd.Item(lngCount)) = 1 Then
                    custadded = custadded + 1
                    CustomersToAdd.Remove(CustomersToAdd.Item(lngCount))
                End If
            Next
            Return custadded
        Catch ex As Exception
            ' An exception partway through returns 0 and discards the running count, although
            ' customers already written have been removed from CustomersToAdd.
            AddError(ex.Message)
            Return 0
        End Try

    End Function
    Public Overrides Function CheckCustomer(accref As String) As Boolean
        Try
            ' The record object is created fresh for each call and used only for this one lookup.
            Dim g As SageDataObject280.SalesRecord = oWS.CreateObject("SalesRecord")
            ' Only the first 8 characters are searched, so "ABCDEFGHIJ" matches an account
            ' "ABCDEFGH". Any exception is logged and also returns False, which looks the same as
            ' "not found".
            g.Fields.Item("ACCOUNT_REF").Value = Mid(accref, 1, 8)
            If g.Find(False) = True Then
                CheckCustomer = True
            Else
                CheckCustomer = False
            End If
            Exit Function
        Catch ex As Exception
            AddError(ex.Message)
            CheckCustomer = False
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Must run before any other method, since it creates oSDO and oWS, which the others use
    ''' directly. On success it returns the company name from the setup record; on failure it
    ''' returns "".
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String
        Dim t As String = ""
        Dim tSetup As SageDataObject280.SetupData
        Try
            Dim projectsName As String
            oSDO = New SageDataObject280.SDOEngine
            ' The workspace name is built from the current time down to the second and passed both
            ' to Workspaces.Add and to Connect.
            projectsName = "TRE" & Format(Now, "ddMMyyyhhmmss")
            oWS = oSDO.Workspaces.Add(projectsName)
            ' An empty szDataPath skips connecting entirely and shows a dialog instead.
            If Not szDataPath = "" Then
                If oWS.Connect(szDataPath, User, Pwd, projectsName) = True Then
                    tSetup = oWS.CreateObject("SetUpData")
                    ' Reads the NAME field of the setup record into CompanyName, which is also the
                    ' value returned to the caller.
                    CompanyName = tSetup.Fields.Item("NAME").Value
                    t = CompanyName
                    Connected = True
                Else
                    Connected = False
                    ' The engine's LastError text is shown to the user rather than logged through
                    ' AddError.
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    t = ""
                    Connected = False
                End If
            Else
                Connected = False
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                t = ""
                Connected = False
            End If

            LogOnAccounts = t
            Exit Function
        Catch ex As Exception
            ' This message is returned without a dialog. Any other exception shows a dialog and
            ' gives "". Connected is left unchanged.
            If ex.Message = "Username is already in use" Then
                LogOnAccounts = ex.Message
                Exit Function
            Else
                ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
                LogOnAccounts = ""
                Exit Function
            End If

        End Try


    End Function


    ''' <summary>
    ''' Releases the workspace and engine and clears both connection flags. Calling it before
    ''' LogOnAccounts skips both release steps and only clears the flags.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try
            ' If Disconnect throws, oWS and oSDO are left set and iConnected and Connected do not change.
            If oWS IsNot Nothing Then
                ' The workspace is disconnected before the engine reference is dropped, because
                ' the workspace belongs to that engine.
                oWS.Disconnect()
                oWS = Nothing
            End If
            If oSDO IsNot Nothing Then
                oSDO = Nothing
            End If
            iConnected = False
            Connected = False
        Catch ex As Exception
            ctErrorBox(ex.Message & " in sg27Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try


    End Sub
End Class
