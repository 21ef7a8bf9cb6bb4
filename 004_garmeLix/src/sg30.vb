' Posts service invoices and credit notes, adds customer accounts and checks account references
' against an accounts company reached through the SageDataObject300 engine, as one implementation
' of SageBase. LogOnAccounts creates the engine and a workspace and stores them in oSDO and oWS,
' which every other method uses, so it must succeed before anything else is called; Disconnect
' releases both. Invoice posting copies each invoice line into an InvoicePost item, fills the
' header from the invoice totals and the customer's stored sales record, then saves only when the
' run is not a trial. Failures are mostly reported through AddError rather than thrown, and a
' return of zero signals them to the caller.
Imports System.Runtime.InteropServices
Imports garmeLix.Module1
Imports garmeLix.StringFunctions

Public Class SG30
    Inherits SageBase

    ''' <summary>
    ''' Cleared by Disconnect together with the inherited Connected flag.
    ''' </summary>
    Dim iConnected As Boolean = False
    ''' <summary>
    ''' Engine created on each logon; its LastError text is read after failed saves to add detail to
    ''' the logged errors.
    ''' </summary>
    Private oSDO As SageDataObject300.SDOEngine
    ''' <summary>
    ''' Workspace opened by LogOnAccounts; every record and posting object is created through it, so
    ''' it is Nothing until a logon has run.
    ''' </summary>
    Private oWS As SageDataObject300.WorkSpace

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds one service invoice or credit note from i and, unless Trial is True, saves it. An
    ''' InvoiceType below 2 (for example 0 or 1) takes the invoice branch; 2 or more takes the
    ''' credit branch. Returns the number from GetNextNumber whether or not the save ran or
    ''' succeeded; success is marked on i itself by InvoiceRef and InvoiceStatus 3. Any exception is
    ''' logged with AddError and gives 0.
    ''' </summary>
    Public Overrides Function PostOneInvoice(Trial As Boolean, ByRef i As Invoice) As Integer

        Dim oInvoice As SageDataObject300.InvoicePost
        Dim oItem As SageDataObject300.InvoiceItem
        Dim oSalesRec As SageDataObject300.SalesRecord


        Dim iInvID As Integer = 0
        Dim iCount As Integer = 0

        Try

            If i.InvoiceType < 2 Then
                oInvoice = oWS.CreateObject("InvoicePost")
                oInvoice.Type = SageDataObject300.InvoiceType.sdoServiceInvoice
                ' The next number is fetched before any lines are added and written into the
                ' header, so the same value can be copied into i.InvoiceRef after a successful
                ' Update.
                iInvID = oInvoice.GetNextNumber
                oInvoice.Header("INVOICE_NUMBER").Value = iInvID


                For iCount = 0 To i.Lines.Count - 1

                    Dim sLine As InvoiceLine
                    sLine = i.Lines(iCount)
                    oItem = oInvoice.Items.Add()
                    ' The full details text goes into the item text, while DESCRIPTION keeps only
                    ' the first 50 characters: a 70-character string keeps characters 1 to 50.
                    oItem.Text = sLine.Details
                    ' DescMode 0 describes each item by its line type, and any other value
                    ' describes it by its details text.
                    If DescMode = 0 Then
                        oItem.Fields.Item("DESCRIPTION").Value = Mid(sLine.ctLineType, 1, 50)
                    Else
                        oItem.Fields.Item("DESCRIPTION").Value = Mid(sLine.Details, 1, 50)
                    End If

                    oItem.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(sLine.Quantity)
                    oItem.Fields.Item("UNIT_PRICE").Value = UnitPrice(sLine)
                    oItem.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(sLine.Net)
                    oItem.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(sLine.Net)
                    oItem.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(sLine.VAT)
                    oItem.Fields.Item("NOMINAL_CODE").Value = sLine.Nominal
                    ' VATDesc is converted to a 16-bit tax code, so it must hold numeric text;
                    ' otherwise the conversion throws and the whole call returns 0 through the
                    ' Catch.
                    oItem.Fields.Item("TAX_CODE").Value = CType(sLine.VATDesc, Int16)
                    oItem.Fields.Item("TAX_RATE").Value = CDbl(sLine.VATRate)
                    oItem.Fields.Item("DEPT_NUMBER").Value = CType(sLine.Department, Double)

                    sLine = Nothing
                Next

                ' PostingDate is the same value used as the account-opened date when new customers
                ' are added.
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

                ' Type code 2 here goes with sdoServiceInvoice; the credit branch uses 4 with
                ' sdoServiceCredit.
                oInvoice.Header("INVOICE_TYPE_CODE").Value = CByte(2)
                oInvoice.Header("ITEMS_NET").Value = Convert.ToDouble(i.InvoiceNet)
                oInvoice.Header("ITEMS_TAX").Value = Convert.ToDouble(i.InvoiceVAT)
                ' The customer is looked up by AccRef so that the header carries the stored name,
                ' addresses, telephone, contact and default tax code rather than values from the
                ' invoice.
                oSalesRec = oWS.CreateObject("SalesRecord")
                oSalesRec.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If oSalesRec.Find(False) Then
                    oInvoice.Header("ACCOUNT_REF").Value = CStr(oSalesRec.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header("NAME").Value = CStr(oSalesRec.Fields.Item("NAME").Value)
                    oInvoice.Header("ADDRESS_1").Value = CStr(oSalesRec.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header("ADDRESS_2").Value = CStr(oSalesRec.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header("ADDRESS_3").Value = CStr(oSalesRec.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header("ADDRESS_4").Value = CStr(oSalesRec.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header("ADDRESS_5").Value = CStr(oSalesRec.Fields.Item("ADDRESS_5").Value)

                    oInvoice.Header("DEL_ADDRESS_1").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header("DEL_ADDRESS_2").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header("DEL_ADDRESS_3").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header("DEL_ADDRESS_4").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header("DEL_ADDRESS_5").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_5").Value)

                    oInvoice.Header("CUST_TEL_NUMBER").Value = CStr(oSalesRec.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header("CONTACT_NAME").Value = CStr(oSalesRec.Fields.Item("CONTACT_NAME").Value)
                    oInvoice.Header("GLOBAL_TAX_CODE").Value = CShort(oSalesRec.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    ' When no record matches, the error is logged but posting continues with these
                    ' header fields left unset.
                    Me.AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                ' In trial mode nothing is saved and i is left unchanged, though a number was
                ' still fetched and is returned.
                If Trial = False Then
                    If oInvoice.Update = True Then
                        i.InvoiceRef = iInvID
                        i.InvoiceStatus = 3
                    Else
                        Me.AddError("Couldn't Create the invoice for " & i.AccRef)
                        ' The engine's LastError text is added as a second error only when it is
                        ' not empty.
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If

            Else

                'CREDIT NOTE
                oInvoice = oWS.CreateObject("InvoicePost")
                ' Credit notes follow the same steps as invoices with three differences: item text
                ' is cut to 150 characters, both order numbers are cleared, and the header totals
                ' are made positive.
                oInvoice.Type = SageDataObject300.InvoiceType.sdoServiceCredit
                iInvID = oInvoice.GetNextNumber
                oInvoice.Header("INVOICE_NUMBER").Value = iInvID


                For iCount = 0 To i.Lines.Count - 1

                    Dim sLine As InvoiceLine
                    sLine = i.Lines(iCount)
                    oItem = oInvoice.Items.Add()
                    oItem.Text = Mid(sLine.Details, 1, 150)
                    If DescMode = 0 Then
                        oItem.Fields.Item("DESCRIPTION").Value = Mid(sLine.ctLineType, 1, 50)
                    Else

                        oItem.Fields.Item("DESCRIPTION").Value = Mid(sLine.Details, 1, 50)
                    End If
                    oItem.Fields.Item("QTY_ORDER").Value = Convert.ToDouble(sLine.Quantity)
                    oItem.Fields.Item("UNIT_PRICE").Value = UnitPrice(sLine)
                    oItem.Fields.Item("NET_AMOUNT").Value = Convert.ToDouble(sLine.Net)
                    oItem.Fields.Item("FULL_NET_AMOUNT").Value = Convert.ToDouble(sLine.Net)
                    oItem.Fields.Item("TAX_AMOUNT").Value = Convert.ToDouble(sLine.VAT)
                    oItem.Fields.Item("NOMINAL_CODE").Value = sLine.Nominal
                    oItem.Fields.Item("TAX_CODE").Value = CType(sLine.VATDesc, Int16)
                    oItem.Fields.Item("TAX_RATE").Value = CDbl(sLine.VATRate)
                    oItem.Fields.Item("DEPT_NUMBER").Value = CType(sLine.Department, Integer)

                    sLine = Nothing
                Next

                oInvoice.Header("INVOICE_DATE").Value = PostingDate
                oInvoice.Header("NOTES_1").Value = ""
                oInvoice.Header("NOTES_2").Value = ""
                oInvoice.Header("NOTES_3").Value = ""
                oInvoice.Header("TAKEN_BY").Value = ""
                oInvoice.Header("ORDER_NUMBER").Value = ""
                oInvoice.Header("CUST_ORDER_NUMBER").Value = ""
                oInvoice.Header("PAYMENT_REF").Value = ""
                oInvoice.Header("GLOBAL_NOM_CODE").Value = ""
                oInvoice.Header("GLOBAL_DETAILS").Value = ""

                oInvoice.Header("INVOICE_TYPE_CODE").Value = CByte(4)
                ' Credit totals may arrive negative; Math.Abs turns an InvoiceNet of -120.50 into
                ' 120.50, so the credit note header holds positive amounts.
                oInvoice.Header("ITEMS_NET").Value = Convert.ToDouble(Math.Abs(i.InvoiceNet))
                oInvoice.Header("ITEMS_TAX").Value = Convert.ToDouble(Math.Abs(i.InvoiceVAT))



                oSalesRec = oWS.CreateObject("SalesRecord")
                oSalesRec.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                If oSalesRec.Find(False) Then
                    oInvoice.Header("ACCOUNT_REF").Value = CStr(oSalesRec.Fields.Item("ACCOUNT_REF").Value)
                    oInvoice.Header("NAME").Value = CStr(oSalesRec.Fields.Item("NAME").Value)
                    oInvoice.Header("ADDRESS_1").Value = CStr(oSalesRec.Fields.Item("ADDRESS_1").Value)
                    oInvoice.Header("ADDRESS_2").Value = CStr(oSalesRec.Fields.Item("ADDRESS_2").Value)
                    oInvoice.Header("ADDRESS_3").Value = CStr(oSalesRec.Fields.Item("ADDRESS_3").Value)
                    oInvoice.Header("ADDRESS_4").Value = CStr(oSalesRec.Fields.Item("ADDRESS_4").Value)
                    oInvoice.Header("ADDRESS_5").Value = CStr(oSalesRec.Fields.Item("ADDRESS_5").Value)
                    oInvoice.Header("DEL_ADDRESS_1").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_1").Value)
                    oInvoice.Header("DEL_ADDRESS_2").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_2").Value)
                    oInvoice.Header("DEL_ADDRESS_3").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_3").Value)
                    oInvoice.Header("DEL_ADDRESS_4").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_4").Value)
                    oInvoice.Header("DEL_ADDRESS_5").Value = CStr(oSalesRec.Fields.Item("DEL_ADDRESS_5").Value)
                    oInvoice.Header("CUST_TEL_NUMBER").Value = CStr(oSalesRec.Fields.Item("TELEPHONE").Value)
                    oInvoice.Header("CONTACT_NAME").Value = CStr(oSalesRec.Fields.Item("CONTACT_NAME").Value)
                    oInvoice.Header("GLOBAL_TAX_CODE").Value = CShort(oSalesRec.Fields.Item("DEF_TAX_CODE").Value)
                Else
                    Me.AddError("Couldn't find full customer record for " & i.AccRef & " for invoice " & i.InvoiceRef)
                End If
                If Trial = False Then
                    If oInvoice.Update = True Then
                        i.InvoiceRef = iInvID
                        i.InvoiceStatus = 3
                    Else
                        Me.AddError("Couldn't Create the invoice for " & i.AccRef)
                        If oSDO.LastError.Text.Length > 0 Then
                            AddError(oSDO.LastError.Text)
                        End If
                    End If
                End If
            End If

            Return iInvID
        Catch ex As Exception
            Me.AddError(ex.Message)
            Return 0
        End Try


    End Function

    ''' <summary>
    ''' Creates one sales record from i and saves it. Returns 1 only when both AddNew and Update
    ''' succeed; every failure path logs the account reference and any engine error and returns 0,
    ''' so the caller keeps the customer queued for another attempt.
    ''' </summary>
    Private Function AddOneCustomer(ByRef i As Customer) As Integer

        Try
            Dim oSalesRecord As SageDataObject300.SalesRecord

            oSalesRecord = oWS.CreateObject("SalesRecord")

            If oSalesRecord.AddNew Then

                oSalesRecord.Fields.Item("ACCOUNT_REF").Value = i.AccRef
                oSalesRecord.Fields.Item("NAME").Value = i.AccName
                oSalesRecord.Fields.Item("ADDRESS_1").Value = i.Address1
                oSalesRecord.Fields.Item("ADDRESS_2").Value = i.Address2
                oSalesRecord.Fields.Item("ADDRESS_3").Value = i.Address3
                oSalesRecord.Fields.Item("ADDRESS_4").Value = i.Address4
                oSalesRecord.Fields.Item("ADDRESS_5").Value = i.Address5


                oSalesRecord.Fields.Item("CONTACT_NAME").Value = i.ContactName
                ' Telephone and fax keep only their first 40 characters; the other text fields are
                ' passed whole.
                oSalesRecord.Fields.Item("TELEPHONE").Value = Mid(i.Telephone, 1, 40)
                oSalesRecord.Fields.Item("FAX").Value = Mid(i.Fax, 1, 40)
                oSalesRecord.Fields.Item("E_MAIL").Value = i.Email
                oSalesRecord.Fields.Item("ANALYSIS_1").Value = ""
                oSalesRecord.Fields.Item("ANALYSIS_2").Value = ""
                oSalesRecord.Fields.Item("ANALYSIS_3").Value = ""
                ' Terms, the agreed-terms flag and the country code are not declared in this
                ' class, and every customer added in a run gets the same values.
                oSalesRecord.Fields.Item("TERMS").Value = DefTerms
                oSalesRecord.Fields.Item("TERMS_AGREED_FLAG").Value = AggreeTerms
                ' The default nominal code "0" and department 0 are fixed for every new record.
                oSalesRecord.Fields.Item("DEF_NOM_CODE").Value = "0"
                oSalesRecord.Fields.Item("DEPT_NUMBER").Value = 0
                oSalesRecord.Fields.Item("VAT_REG_NUMBER").Value = ""
                oSalesRecord.Fields.Item("COUNTRY_CODE").Value = CountryCode
                oSalesRecord.Fields.Item("ACCOUNT_OPENED").Value = PostingDate


                If oSalesRecord.Update Then
                    Return 1
                Else
                    Me.AddError("Couldn't Create the customer record for " & i.AccRef)
                    If oSDO.LastError.Text.Length > 0 Then
                        AddError(oSDO.LastError.Text)
                    End If
                    Return 0
                End If
            Else
                Me.AddError("Couldn't Create the customer record for " & i.AccRef)
                If oSDO.LastError.Text.Length > 0 Then
                    AddError(oSDO.LastError.Text)
                End If
                Return 0
            End If


        Catch ex As Exception
            ' i is checked for Nothing before AccRef is read, so the handler itself cannot throw
            ' on a missing customer.
            If Not i Is Nothing Then
                Me.AddError("Couldn't Create the customer record for " & i.AccRef)
                Me.AddError(ex.Message)
            Else
                Me.AddError(ex.Message)
            End If
            Return 0
        End Try


    End Function

    ''' <summary>
    ''' Adds each queued customer and returns how many were added. Returns 0 when the queue is
    ''' Nothing or when an exception escapes the loop.
    ''' </summary>
    Public Overrides Function AddNewCustomers() As Integer
        Dim i As Integer = 0
        Dim x As Integer = 0


        Try
            If CustomersToAdd Is Nothing Then Return 0


            ' The loop runs from the last index down to 0, so removing an added customer does not
            ' shift the ones still to visit: with three queued, removing index 2 leaves indexes 1
            ' and 0 where they were. Customers that fail stay in the queue.
            For x = CustomersToAdd.Count - 1 To 0 Step -1
                If AddOneCustomer(CustomersToAdd(x)) = 1 Then
                    i = i + 1
                    Me.CustomersToAdd.Remove(CustomersToAdd(x))
                End If

            Next
            Return i


        Catch ex As Exception
            Me.AddError(ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reports whether a sales record exists for the account reference, using only its first 8
    ''' characters, so "ABCDEFGHIJ" is looked up as "ABCDEFGH". Any exception, including one from a
    ''' workspace that was never opened, also gives False, so a failed lookup cannot be told apart
    ''' from an absent account.
    ''' </summary>
    Public Overrides Function CheckCustomer(accref As String) As Boolean
        Try
            Dim oSalesRec As SageDataObject300.SalesRecord
            oSalesRec = oWS.CreateObject("SalesRecord")
            oSalesRec.Fields.Item("ACCOUNT_REF").Value = Mid(accref, 1, 8)
            If oSalesRec.Find(False) Then
                Return True
            End If
            Return False
        Catch exp As Exception
            Return False
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Returns the company name on success. A failed connect or an empty data path returns an empty
    ''' string, as does an exception other than "Username is already in use" (returned as it is).
    ''' </summary>
    Public Overrides Function LogOnAccounts(User As String, Pwd As String) As String

        Dim oSetupData As SageDataObject300.SetupData
        Dim x As String
        Dim z As String = ""
        Try
            ' A fresh engine and workspace replace whatever the fields held before, so a second
            ' logon does not reuse the earlier connection.
            oSDO = New SageDataObject300.SDOEngine
            ' The workspace name is "TRE" followed by the current date and time, and the same name
            ' is passed to Connect.
            x = "TRE" & CType(Format(Now(), "ddMMyyyhhmmss"), String)
            oWS = oSDO.Workspaces.Add(x)


            ' An empty szDataPath skips Connect entirely.
            If szDataPath <> "" Then
                If oWS.Connect(szDataPath, User, Pwd, x) Then
                    ' The company name is read from the setup record right after a successful
                    ' Connect and is both stored and returned.
                    oSetupData = oWS.CreateObject("SetUpData")
                    Me.CompanyName = oSetupData.Fields.Item("NAME").Value
                    z = Me.CompanyName
                    Me.Connected = True
                Else
                    Me.Connected = False
                    ' On a failed Connect the engine's own error text is shown in a modal box, and
                    ' Connected stays False.
                    ctMsgBox(oSDO.LastError.Text & " LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia")
                    z = ""
                    Me.Connected = False
                End If
            Else
                Me.Connected = False
                ctMsgBox("Invalid accounts path", MsgBoxStyle.ApplicationModal, "valroLia")
                z = ""
                Me.Connected = False
            End If
            Return z
        Catch ex As Exception
            ' A username already in use is returned without showing a box. Every other exception
            ' is shown and gives "".
            If ex.Message = "Username is already in use" Then
                Return ex.Message
            Else
                Call ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
                Return ""
            End If
        End Try

    End Function

    ''' <summary>
    ''' Disconnects the workspace before releasing the engine, then clears both connection flags. An
    ''' exception from oWS.Disconnect skips the remaining steps and is only shown in an error box,
    ''' so oWS and the flags keep their values.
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
            Me.Connected = False

        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in sg29Disconnect", MsgBoxStyle.ApplicationModal, "valroLia Error")

        End Try

    End Sub


End Class
