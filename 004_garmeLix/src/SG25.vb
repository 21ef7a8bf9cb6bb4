' Posts sales invoices and credit notes and creates customer records through a data-objects
' workspace that LogOnAccounts opens. LogOnAccounts must run first: it creates oSDO and oWS, and
' every other member builds its records through oWS. Disconnect releases both. PostOneInvoice
' turns an Invoice's lines and totals into one InvoicePost, copies account details from the
' matching sales record, and writes it only when Trial is False. AddNewCustomers walks the shared
' CustomersToAdd list and calls AddOneCustomer for each entry. Failures are reported through
' AddError or message boxes rather than thrown, with the engine's last error text added when there
' is any.
Imports garmeLix.Module1
Imports SageDataObject250

Public Class SG25
    Inherits SageBase

    Dim iConnected As Boolean
    ''' <summary>
    ''' Engine created by LogOnAccounts and released by Disconnect; the posting methods read its
    ''' LastError.Text after a failed write to add the engine's own reason to the logged error.
    ''' </summary>
    Dim oSDO As SDOEngine
    ''' <summary>
    ''' Workspace that every CreateObject call goes through; until LogOnAccounts connects it is
    ''' Nothing, so the first call on it throws and the calling method's Catch turns that into its
    ''' failure value.
    ''' </summary>
    Dim oWS As WorkSpace

    ''' <summary>
    ''' Only clears the local flag; no engine or workspace is opened until LogOnAccounts.
    ''' </summary>
    Public Sub New()
        iConnected = False
    End Sub

    ''' <summary>
    ''' Returns the number from GetNextNumber whether or not Update succeeds and also in Trial mode;
    ''' only the changes to i's reference and status depend on a successful write, and 0 comes back
    ''' when an exception is caught.
    ''' </summary>
    Public Overrides Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As Invoice) As Integer

        Dim oPurchInv As InvoicePost
        Dim oLine As InvoiceItem
        Dim x As SalesRecord
        Dim Invoiceref As Integer = 0
        Dim lCount As Integer = 0

        Try

            ' InvoiceType 0 or 1 takes this invoice branch; 2 or above takes the credit-note
            ' branch, which repeats the same steps with different codes and positive totals.
            If i.InvoiceType < 2 Then 'invoice

                oPurchInv = oWS.CreateObject("InvoicePost")

                ' The posting type is set from a numeric value cast to InvoiceType; the credit
                ' branch uses a different value, so this cast decides what kind of document Update
                ' creates.
                oPurchInv.Type = CType(264, InvoiceType)
                ' The number is fetched before any lines are added and written into the header, so
                ' the header and the returned value are the same number.
                Invoiceref = oPurchInv.GetNextNumber
                oPurchInv.Header("INVOICE_NUMBER").Value = Invoiceref

                For lCount = 0 To i.Lines.Count - 1

                    With i.Lines.Item(lCount)


                        ' Each source line adds exactly one item, in list order; here Text takes
                        ' the whole Details, while the credit branch cuts it to 150 characters.
                        oLine = oPurchInv.Items.Add
                        oLine.Text = .Details
                        ' DescMode decides whether DESCRIPTION comes from the line type or the
                        ' details; Mid keeps at most the first 50 characters, so a 60-character
                        ' Details keeps characters 1 to 50 and a shorter one is kept whole.
                        If DescMode = 0 Then
                            oLine.Fields.Item("DESCRIPTION").Value = Mid(.ctLineType, 1, 50)
                        Else
                            oLine.Fields.Item("DESCRIPTION").Value = Mid(.Details, 1, 50)
                        End If

                        oLine.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(.Quantity)
                        ' UnitPrice is given the whole line object rather than a single field.
                        oLine.Fields.Item("UNIT_PRICE").Value = UnitPrice(i.Lines.Item(lCount))
                        oLine.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(.Net)
                        oLine.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(.Net)
                        oLine.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(.VAT)
                        oLine.Fields.Item("NOMINAL_CODE").Value = .Nominal
                        ' VATDesc must hold a number; text such as "T1" makes CShort throw, the
                        ' Catch logs it and the method returns 0 with nothing posted.
                        oLine.Fields.Item("TAX_CODE").Value = CShort(.VATDesc)
                        oLine.Fields.Item("TAX_RATE").Value = CDbl(.VATRate)
                        oLine.Fields.Item("DEPT_NUMBER").Value = CDbl(.Department)

                    End With

                Next

                ' Header fields are filled after the lines; every invoice in a run gets the shared
                ' PostingDate rather than a date of its own.
                oPurchInv.Header("INVOICE_DATE").Value = PostingDate
                oPurchInv.Header("NOTES_1").Value = ""
                oPurchInv.Header("NOTES_2").Value = ""
                oPurchInv.Header("NOTES_3").Value = ""
                oPurchInv.Header("TAKEN_BY").Value = ""
                oPurchInv.Header("ORDER_NUMBER").Value = i.OrderNumber
                oPurchInv.Header("CUST_ORDER_NUMBER").Value = i.CustomerOrderNumber
                oPurchInv.Header("PAYMENT_REF").Value = ""
                oPurchInv.Header("GLOBAL_NOM_CODE").Value = ""
                oPurchInv.Header("GLOBAL_DETAILS").Value = ""
                oPurchInv.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                ' Totals are copied as given, with their sign, unlike the credit branch.
                oPurchInv.Header("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oPurchInv.Header("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)

                ' A new SalesRecord is keyed on AccRef and Find loads its fields; when it
                ' succeeds, name, both addresses, contact, telephone and default tax code are
                ' copied into the header.
                x = oWS.CreateObject("SalesRecord")
                x.Fields.Item("ACCOUNT_REF").Value = i.AccRef

                If x.Find = True Then
                    oPurchInv.Header("ACCOUNT_REF").Value = CStr(x.Fields.Item("ACCOUNT_REF").Value)
                    oPurchInv.Header("NAME").Value = CStr(x.Fields.Item("NAME").Value)
                    oPurchInv.Header("ADDRESS_1").Value = CStr(x.Fields.Item("ADDRESS_1").Value)
                    oPurchInv.Header("ADDRESS_2").Value = CStr(x.Fields.Item("ADDRESS_2").Value)
                    oPurchInv.Header("ADDRESS_3").Value = CStr(x.Fields.Item("ADDRESS_3").Value)
                    oPurchInv.Header("ADDRESS_4").Value = CStr(x.Fields.Item("ADDRESS_4").Value)
                    oPurchInv.Header("ADDRESS_5").Value = CStr(x.Fields.Item("ADDRESS_5").Value)
                    oPurchInv.Header("DEL_ADDRESS_1").Value = CStr(x.Fields.Item("DEL_ADDRESS_1").Value)
                    oPurchInv.Header("DEL_ADDRESS_2").Value = CStr(x.Fields.Item("DEL_ADDRESS_2").Value)
                    oPurchInv.Header("DEL_ADDRESS_3").Value = CStr(x.Fields.Item("DEL_ADDRESS_3").Value)
                    oPurchInv.Header("DEL_ADDRESS_4").Value = CStr(x.Fields.Item("DEL_ADDRESS_4").Value)
                    oPurchInv.Header("DEL_ADDRESS_5").Value = CStr(x.Fields.Item("DEL_ADDRESS_5").Value)
                    oPurchInv.Header("CUST_TEL_NUMBER").Value = CStr(x.Fields.Item("TELEPHONE").Value)
                    oPurchInv.Header("CONTACT_NAME").Value = CStr(x.Fields.Item("CONTACT_NAME").Value)
                    oPurchInv.Header("GLOBAL_TAX_CODE").Value = CShort(x.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    ' A missing customer is only logged; the invoice is still built and, outside
                    ' Trial mode, still sent to Update without those header fields.
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If

                ' Trial mode runs every step, including the customer lookup and its error, but
                ' skips Update, so i keeps its old reference and status.
                If Trial = False Then
                    If oPurchInv.Update Then
                        ' On success the caller's InvoiceRef is overwritten with the new number
                        ' and the status is changed, which is how the caller learns the invoice
                        ' was sent.
                        i.InvoiceRef = Invoiceref
                        i.InvoiceStatus = ctEnums.ctInvoiceStatus.SentByCt
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)

                        ' The engine's error text is added as a second entry only when it is not
                        ' empty.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If

                    End If
                End If
            Else
                'create oPurchInv for credit note

                oPurchInv = oWS.CreateObject("InvoicePost")

                oPurchInv.Type = CType(279, InvoiceType)
                Invoiceref = oPurchInv.GetNextNumber
                oPurchInv.Header("INVOICE_NUMBER").Value = Invoiceref

                For lCount = 0 To i.Lines.Count - 1

                    With i.Lines.Item(lCount)



                        oLine = oPurchInv.Items.Add
                        ' Text is cut to 150 characters here, whereas the invoice branch passes
                        ' Details whole.
                        oLine.Text = Mid(.Details, 1, 150)

                        If DescMode = 0 Then
                            oLine.Fields.Item("DESCRIPTION").Value = Mid(.ctLineType, 1, 50)
                        Else
                            oLine.Fields.Item("DESCRIPTION").Value = Mid(.Details, 1, 50)
                        End If

                        oLine.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(.Quantity)
                        oLine.Fields.Item("UNIT_PRICE").Value = UnitPrice(i.Lines.Item(lCount))
                        oLine.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(.Net)
                        oLine.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(.Net)
                        oLine.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(.VAT)
                        oLine.Fields.Item("NOMINAL_CODE").Value = .Nominal
                        oLine.Fields.Item("TAX_CODE").Value = CShort(.VATDesc)
                        oLine.Fields.Item("TAX_RATE").Value = CDbl(.VATRate)
                        oLine.Fields.Item("DEPT_NUMBER").Value = CInt(.Department)

                    End With

                Next

                oPurchInv.Header("INVOICE_DATE").Value = PostingDate
                oPurchInv.Header("NOTES_1").Value = ""
                oPurchInv.Header("NOTES_2").Value = ""
                oPurchInv.Header("NOTES_3").Value = ""
                oPurchInv.Header("TAKEN_BY").Value = ""
                ' Order numbers are blanked for credit notes instead of being copied from the
                ' invoice.
                oPurchInv.Header("ORDER_NUMBER").Value = ""
                oPurchInv.Header("CUST_ORDER_NUMBER").Value = ""

                oPurchInv.Header("PAYMENT_REF").Value = ""
                oPurchInv.Header("GLOBAL_NOM_CODE").Value = ""
                oPurchInv.Header("GLOBAL_DETAILS").Value = ""
                oPurchInv.Header("INVOICE_TYPE_CODE").Value = CByte(4)

                ' Math.Abs makes the totals positive, so an InvoiceNet of -120.50 is posted as
                ' 120.5; the line amounts above are copied with their original sign.
                oPurchInv.Header("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oPurchInv.Header("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))

                x = oWS.CreateObject("SalesRecord")
                x.Fields.Item("ACCOUNT_REF").Value = i.AccRef

                If x.Find = True Then

                    oPurchInv.Header("ACCOUNT_REF").Value = CStr(x.Fields.Item("ACCOUNT_REF").Value)
                    oPurchInv.Header("NAME").Value = CStr(x.Fields.Item("NAME").Value)
                    oPurchInv.Header("ADDRESS_1").Value = CStr(x.Fields.Item("ADDRESS_1").Value)
                    oPurchInv.Header("ADDRESS_2").Value = CStr(x.Fields.Item("ADDRESS_2").Value)
                    oPurchInv.Header("ADDRESS_3").Value = CStr(x.Fields.Item("ADDRESS_3").Value)
                    oPurchInv.Header("ADDRESS_4").Value = CStr(x.Fields.Item("ADDRESS_4").Value)
                    oPurchInv.Header("ADDRESS_5").Value = CStr(x.Fields.Item("ADDRESS_5").Value)
                    oPurchInv.Header("DEL_ADDRESS_1").Value = CStr(x.Fields.Item("DEL_ADDRESS_1").Value)
                    oPurchInv.Header("DEL_ADDRESS_2").Value = CStr(x.Fields.Item("DEL_ADDRESS_2").Value)
                    oPurchInv.Header("DEL_ADDRESS_3").Value = CStr(x.Fields.Item("DEL_ADDRESS_3").Value)
                    oPurchInv.Header("DEL_ADDRESS_4").Value = CStr(x.Fields.Item("DEL_ADDRESS_4").Value)
                    oPurchInv.Header("DEL_ADDRESS_5").Value = CStr(x.Fields.Item("DEL_ADDRESS_5").Value)
                    oPurchInv.Header("CUST_TEL_NUMBER").Value = CStr(x.Fields.Item("TELEPHONE").Value)
                    oPurchInv.Header("CONTACT_NAME").Value = CStr(x.Fields.Item("CONTACT_NAME").Value)
                    oPurchInv.Header("GLOBAL_TAX_CODE").Value = CShort(x.Fields.Item("DEF_TAX_CODE").Value)

                Else
                    AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)

                End If


                If Trial = False Then
                    If oPurchInv.Update Then
                        i.InvoiceRef = Invoiceref
                        i.InvoiceStatus = ctEnums.ctInvoiceStatus.SentByCt
                    Else
                        AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If
            End If
            Return Invoiceref

        Catch ex As Exception
            AddError(ex.Message)
            ' Any exception, including one from a conversion or an unconnected workspace, ends
            ' here with 0.
            Return 0
        End Try



    End Function

    ''' <summary>
    ''' Returns 1 only when the new record is written and 0 on every failure path; i is passed ByRef
    ''' but is not changed.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer

        Try
            Dim ctSup As SalesRecord

            ctSup = oWS.CreateObject("SalesRecord")

            ' AddNew prepares an empty record; if it fails, no fields are set and the same error
            ' as a failed Update is logged.
            If ctSup.AddNew Then


                ctSup.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                ctSup.Fields.Item("NAME").Value = i.AccName
                ctSup.Fields.Item("ADDRESS_1").Value = i.Address1
                ctSup.Fields.Item("ADDRESS_2").Value = i.Address2
                ctSup.Fields.Item("ADDRESS_3").Value = i.Address3
                ctSup.Fields.Item("ADDRESS_4").Value = i.Address4
                ctSup.Fields.Item("ADDRESS_5").Value = i.Address5
                ctSup.Fields.Item("CONTACT_NAME").Value = i.ContactName
                ' Telephone and fax are cut to 40 characters; the other customer fields are passed
                ' unchanged.
                ctSup.Fields.Item("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                ctSup.Fields.Item("FAX").Value = Mid(i.Fax, 1, 40)

                ctSup.Fields.Item("ANALYSIS_1").Value = ""
                ctSup.Fields.Item("ANALYSIS_2").Value = ""
                ctSup.Fields.Item("ANALYSIS_3").Value = ""
                ' Terms, agreement flag, country and opening date come from shared settings rather
                ' than from the customer, and the nominal code and department get fixed defaults.
                ctSup.Fields.Item("TERMS").Value = DefTerms
                ctSup.Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                ctSup.Fields.Item("DEF_NOM_CODE").Value = "0"
                ctSup.Fields.Item("DEPT_NUMBER").Value = 0
                ctSup.Fields.Item("VAT_REG_NUMBER").Value = ""
                ctSup.Fields.Item("COUNTRY_CODE").Value = CountryCode
                ctSup.Fields.Item("ACCOUNT_OPENED").Value = PostingDate

                If ctSup.Update Then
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
            ' i is checked for Nothing because reading i.AccRef on a null customer would throw
            ' again inside the handler.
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
    ''' Returns how many customers were written; ones that fail stay in CustomersToAdd for a later
    ''' call, and a Nothing list returns 0.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer

        Dim iCount As Integer = 0
        Dim x As Integer = 0

        Try

            If CustomersToAdd Is Nothing Then Return 0

            ' The loop runs backwards so removing the current entry does not shift the entries
            ' still to be visited; with three customers, removing index 2 leaves indexes 0 and 1
            ' where they were.
            For x = CustomersToAdd.Count - 1 To 0 Step -1
                If AddOneCustomer(CustomersToAdd(x)) = 1 Then
                    iCount += 1
                    CustomersToAdd.Remove(CustomersToAdd(x))
                End If

            Next

            Return iCount

        Catch ex As Exception
            AddError(ex.Message)
            ' An exception returns 0 even if some customers were already written and removed from
            ' the list earlier in the loop.
            Return 0

        End Try



    End Function

    ''' <summary>
    ''' Only the first 8 characters of accref are used as the key, so "ABCDEFGHIJ" is looked up as
    ''' "ABCDEFGH"; any exception gives False, the same as not found.
    ''' </summary>
    Public Overrides Function CheckCustomer(ByVal accref As String) As Boolean

        Try

            Dim ctSup As SalesRecord
            ctSup = oWS.CreateObject("SalesRecord")
            ctSup.Fields.Item("ACCOUNT_REF").Value = Mid(accref, 1, 8)

            If ctSup.Find = False Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Return False
        Finally

        End Try


    End Function

    ''' <summary>
    ''' Creates a new engine and workspace on each call; returns the company name on success, ""
    ''' when the path is empty or Connect fails, and the exception text in the one case handled
    ''' below.
    ''' </summary>
    Public Overrides Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String

        Dim OpenCoSetup As SetupData
        Dim WorkSpaceName As String
        Dim TestCoName As String = ""

        Try

            oSDO = New SDOEngine
            ' The workspace name is "TRE" plus the current date and time, so it changes with the
            ' time of each call.
            WorkSpaceName = "TRE" + Format(Now, "ddMMyyyhhmmss")

            oWS = oSDO.Workspaces.Add(WorkSpaceName)


            ' An empty data path shows a message and never tries to connect.
            If szDataPath <> "" Then
                If oWS.Connect(szDataPath, User, Pwd, WorkSpaceName) = True Then
                    ' After connecting, the company setup record is read; its NAME field sets
                    ' CompanyName and becomes the return value.
                    OpenCoSetup = oWS.CreateObject("SetUpData")
                    CompanyName = OpenCoSetup.Fields.Item("NAME").Value
                    TestCoName = CompanyName
                    Connected = True
                Else
                    Connected = False
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    TestCoName = ""
                    Connected = False
                End If
            Else
                Connected = False
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                TestCoName = ""
                Connected = False
            End If

            Return TestCoName

        Catch ex As Exception
            ' This message is returned without a box; any other exception is shown and gives "".
            If ex.Message = "Username is already in use" Then
                Return ex.Message
            Else
                ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
                Return ""
            End If

        End Try


    End Function

    ''' <summary>
    ''' Can be called before LogOnAccounts because each reference is checked for Nothing first; it
    ''' clears both connection flags.
    ''' </summary>
    Public Overrides Sub Disconnect()
        Try

            If Not oWS Is Nothing Then
                oWS.Disconnect()
                oWS = Nothing
            End If
            If Not oSDO Is Nothing Then
                oSDO = Nothing
            End If

            iConnected = False
            Connected = False

        Catch ex As Exception
            ' If the workspace's Disconnect throws, the lines after it are skipped, so oWS, oSDO
            ' and both flags keep their values and the error is only shown.
            ctErrorBox(ex.Message & " in sg25Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

End Class
