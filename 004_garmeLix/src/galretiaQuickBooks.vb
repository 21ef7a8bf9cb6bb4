' Connects the application to a QuickBooks Online company through the Intuit IPP SDK, then pushes
' customers, invoices and credit memos into it. The expected order of calls is GetAuthURL, then
' DownloadProjectToken (or RefreshTokens), then PrepareForUse and ConnectToProjectCompany. After
' that come CheckInvoices, AddNewCustomers and PostOneInvoice or PostOneCreditMemo. Every query
' and post goes through the shared serviceContext, so nothing works until PrepareForUse has built
' it. Name lookups for terms, items, classes and tax codes are cached on the instance. Posting
' failures collect in ErrorList, while connection and token failures leave their message in Oops.
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.Security
Imports Intuit.Ipp.OAuth2PlatformClient
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Data = Intuit.Ipp.Data
Imports Intuit.Ipp.QueryFilter

Imports ctxCore.Models

Public Class galretiaQuickBooks

  Property RedirectUrl As String = "https://base.example/api/QuickBooksOnline"
  Property QBOConfig As QBOConfig

  ''' <summary>
  ''' Filled by DownloadProjectToken and RefreshTokens, read by PrepareForUse and the revoke calls,
  ''' and emptied by Disconnect and DisconnectTotally once a service context exists.
  ''' </summary>
  Property ProjectToken As String = ""
  Property ProjectRefreshToken As String = ""
  Property ProjectRealm As String = ""

  ''' <summary>
  ''' Created by GetAuthURL, DownloadProjectToken or RefreshTokens. serviceContext stays Nothing
  ''' until PrepareForUse succeeds, and every query below depends on it.
  ''' </summary>
  Dim auth2Client As OAuth2Client = Nothing
  Dim serviceContext As ServiceContext = Nothing
  Dim qbData As DataService = Nothing
  Dim Validator As OAuth2RequestValidator = Nothing

  Property CompanyName As String = ""
  ''' <summary>
  ''' Holds the last connection or token error text; ConnectToProjectCompany seeds it with a default
  ''' message when it is empty.
  ''' </summary>
  Property Oops As String = ""
  Property Connected As Boolean = False

  Property ProjectId As String = ""
  Property LastCode As String = ""

  ''' <summary>
  ''' Tried first by GetTerms, before its fixed fallbacks.
  ''' </summary>
  Property DefTermsName As String = "Net 30"
  ''' <summary>
  ''' Queued by CheckInvoices and drained by AddNewCustomers; entries that fail to post remain
  ''' queued.
  ''' </summary>
  Overridable Property CustomersToAdd As List(Of Customer) = Nothing
  ''' <summary>
  ''' CheckInvoices skips invoices whose CompanyId differs from this value.
  ''' </summary>
  Public ActiveCompanyId As Integer = 0
  Overridable Property ErrorList As List(Of String)
  ''' <summary>
  ''' Evaluated when the instance is created, so a long-lived instance keeps that day unless the
  ''' property is set again; used as TxnDate for every posted invoice and credit memo.
  ''' </summary>
  Property PostingDate As Date = Now.Date

  Sub New(config As QBOConfig)
    _QBOConfig = config
  End Sub

  ''' <summary>
  ''' Per-instance caches that only grow; lookups match names exactly and case-sensitively, and
  ''' names the company does not have are never cached, so they are queried again each time.
  ''' </summary>
  Dim ServiceItems As List(Of Item) = Nothing
  Dim TaxItems As List(Of Item) = Nothing
  Dim ClassItems As List(Of Data.Class) = Nothing

  ''' <summary>
  ''' Caches whichever term GetTerms resolved, which need not be the one named Net 30.
  ''' </summary>
  Dim Net30 As ReferenceType = Nothing

  ''' <summary>
  ''' Escapes single quotes with a backslash so a name can sit inside a quoted query literal, e.g.
  ''' O'Neil becomes O\'Neil; Nothing becomes an empty string.
  ''' </summary>
  Private Function QueryText(vl As String) As String
    If vl Is Nothing Then Return ""
    Return vl.Replace("'", "\'")
  End Function

  ''' <summary>
  ''' Resolves the sales term once per instance, trying DefTermsName, then the literal name Net 30,
  ''' then the first term the company returns. Any exception is logged to ErrorList and gives
  ''' Nothing, which callers then assign as the terms reference.
  ''' </summary>
  Private Function GetTerms() As ReferenceType
    Try
      If Net30 Is Nothing Then

        Dim qs As New QueryService(Of Term)(serviceContext)
        Dim rval As Term = qs.ExecuteIdsQuery($"select * from Term where Name ='{QueryText(DefTermsName)}'").FirstOrDefault
        If rval IsNot Nothing Then
          Net30 = New ReferenceType
          Net30.Name = rval.Name
          Net30.Value = rval.Id
        Else
          rval = qs.ExecuteIdsQuery("select * from Term where Name ='Net 30'").FirstOrDefault

          If rval IsNot Nothing Then
            Net30 = New ReferenceType
            Net30.Name = rval.Name
            Net30.Value = rval.Id
          Else
            ' Last fallback takes whatever term comes back first, with no filter.
            rval = qs.ExecuteIdsQuery("select * from Term").FirstOrDefault
            Net30 = New ReferenceType
            Net30.Name = rval.Name
            Net30.Value = rval.Id
          End If
        End If
      End If
      Return Net30
    Catch ex As Exception
      AddError(ex.Message & " in GetTerms")
      Return Nothing
    End Try
  End Function
  ''' <summary>
  ''' Returns a cached class with this exact name or queries one, adding a found class to the cache;
  ''' errors are logged and give Nothing.
  ''' </summary>
  Private Function GetClassItem(nme As String) As Data.Class
    Try
      Dim rval As Data.Class = Nothing

      If ClassItems IsNot Nothing Then
        For Each itm As Data.Class In ClassItems
          If itm.Name = nme Then
            Return itm
          End If
        Next
      End If
      Dim itms As QueryService(Of Data.Class) = New QueryService(Of Data.Class)(serviceContext)
      rval = itms.ExecuteIdsQuery($"select * from Class where Name ='{QueryText(nme)}'").FirstOrDefault

      If rval IsNot Nothing Then
        If ClassItems Is Nothing Then ClassItems = New List(Of Data.Class)
        ClassItems.Add(rval)
      End If
      Return rval
    Catch ex As Exception
      AddError(ex.Message & " in LoadTheItems")
      Return Nothing
    End Try

  End Function
  ''' <summary>
  ''' Same cache-then-query pattern as GetClassItem, looking up an Item by name for use as a line's
  ''' product or service.
  ''' </summary>
  Private Function GetNominalItem(nme As String) As Item
    Try
      Dim rval As Item = Nothing

      If ServiceItems IsNot Nothing Then
        For Each itm As Item In ServiceItems
          If itm.Name = nme Then
            Return itm
          End If
        Next
      End If
      Dim itms As QueryService(Of Item) = New QueryService(Of Item)(serviceContext)
      rval = itms.ExecuteIdsQuery($"select * from Item where Name ='{QueryText(nme)}'").FirstOrDefault

      If rval IsNot Nothing Then
        If ServiceItems Is Nothing Then ServiceItems = New List(Of Item)
        ServiceItems.Add(rval)
      End If
      Return rval
    Catch ex As Exception
      AddError(ex.Message & " in LoadTheItems")
      Return Nothing
    End Try
  End Function
  ''' <summary>
  ''' Looks up a TaxCode by name but returns it wrapped in an Item whose Id and Name are the tax
  ''' code's, so callers can build tax references from it the same way as from other items.
  ''' IncomeAccountRef also points at the tax code.
  ''' </summary>
  Private Function GetTaxItem(nme As String) As Item
    Try
      Dim rval As Item = Nothing

      If TaxItems IsNot Nothing Then
        For Each itm As Item In TaxItems
          If itm.Name = nme Then
            Return itm
          End If
        Next
      End If

      Dim itms As QueryService(Of TaxCode) = New QueryService(Of TaxCode)(serviceContext)
      Dim itm1 As TaxCode = itms.ExecuteIdsQuery($"select * from taxCode where Name ='{QueryText(nme)}'").FirstOrDefault
      If itm1 IsNot Nothing Then
        If TaxItems Is Nothing Then TaxItems = New List(Of Item)
        rval = New Item
        rval.Name = itm1.Name
        rval.Id = itm1.Id
        rval.IncomeAccountRef = New ReferenceType() With {.name = itm1.Name, .Value = itm1.Id}
        rval.Type = ItemTypeEnum.OtherCharge
        rval.TypeSpecified = True
        TaxItems.Add(rval)
      End If
      Return rval
    Catch ex As Exception
      AddError(ex.Message & " in LoadTheItems")
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Builds one invoice from the local Invoice and adds it through a new DataService. On success
  ''' the returned Id is written back to i through ByRef. An empty string means nothing was saved
  ''' and the reason is in ErrorList.
  ''' </summary>
  Public Function PostOneInvoice(ByRef i As Invoice) As String
    Try
      Dim savedInvoice As Data.Invoice = Nothing
      Dim lin As Data.Line = Nothing
      Dim svls As SalesItemLineDetail = Nothing
      Dim itm As Item = Nothing
      Dim cls As Data.Class = Nothing
      Dim lst As List(Of Data.Line) = Nothing
      Dim ns As DataService = New DataService(serviceContext)

      Dim newInvoice As New Data.Invoice

      newInvoice.CustomerRef = New ReferenceType()
      ' LinkedRef must already hold the company's customer Id, set by CheckInvoices or
      ' AddOneCustomer.
      newInvoice.CustomerRef.Name = i.Customer.AccName 'customer name
      newInvoice.CustomerRef.Value = i.Customer.LinkedRef

      newInvoice.TxnDate = PostingDate
      newInvoice.TxnDateSpecified = True
      ' If GetTerms failed, this is Nothing and the invoice is sent without terms.
      newInvoice.SalesTermRef = GetTerms()

      For Each vl As InvoiceLine In i.Lines
        ' The list is created on the first line. With no lines it stays Nothing, so ToArray below
        ' throws and the error is logged as from PostOneInvoice.
        If lst Is Nothing Then lst = New List(Of Data.Line)
        ' The line amount is the net figure; VAT goes separately into TaxInclusiveAmt.
        lin = New Data.Line With {.DetailType = LineDetailTypeEnum.SalesItemLineDetail,
                                  .DetailTypeSpecified = True,
                                  .Description = vl.Details, .Amount = vl.Net, .AmountSpecified = True}
        svls = New SalesItemLineDetail
        itm = GetNominalItem(vl.Nominal)
        If itm IsNot Nothing Then
          svls.ItemRef = New ReferenceType
          svls.ItemRef.Value = itm.Id
          svls.ItemRef.Name = itm.Name

          ' A department is optional, and an unknown one leaves the line without a class rather
          ' than failing it.
          If Not String.IsNullOrEmpty(vl.Department) Then
            cls = GetClassItem(vl.Department)
            If cls IsNot Nothing Then
              svls.ClassRef = New ReferenceType
              svls.ClassRef.Value = cls.Id
              svls.ClassRef.Name = cls.Name
            End If
          End If
        Else
          ' One unknown nominal abandons the whole invoice before anything is sent, so earlier
          ' good lines are not posted either.
          AddError($" Invalid Nominal")
          Return ""
        End If

        ' A VAT description matching no tax code leaves the line without tax references and the
        ' line still posts.
        itm = GetTaxItem(vl.VATDesc)
        If itm IsNot Nothing Then
          svls.TaxClassificationRef = New ReferenceType() With {.Name = itm.Name, .Value = itm.Id}
          svls.TaxInclusiveAmt = vl.VAT
          svls.TaxInclusiveAmtSpecified = True
          svls.TaxCodeRef = New ReferenceType() With {.Name = itm.Name, .Value = itm.Id}
        End If

        ' The SDK carries line details through AnyIntuitObject, so the detail is attached here
        ' rather than through a typed property.
        lin.AnyIntuitObject = svls
        lst.Add(lin)
      Next

      newInvoice.Line = lst.ToArray()

      ' Add returns the stored entity including its assigned Id.
      savedInvoice = ns.Add(newInvoice)

      If savedInvoice IsNot Nothing Then
        i.InvoiceRef = savedInvoice.Id
        i.InvoiceStatus = 3
        Return savedInvoice.Id
      End If
      Return ""
    Catch ex As Exception
      AddError(ex.Message & " in PostOneInvoice")
      Return ""
    End Try
  End Function
  ''' <summary>
  ''' Mirrors PostOneInvoice step for step but creates a CreditMemo. Its Id is written into the same
  ''' InvoiceRef field, with the same status value.
  ''' </summary>
  Public Function PostOneCreditMemo(ByRef i As Invoice) As String
    Try
      Dim savedCredit As Data.CreditMemo = Nothing
      Dim lin As Data.Line = Nothing
      Dim svls As SalesItemLineDetail = Nothing
      Dim itm As Item = Nothing
      Dim cls As Data.Class = Nothing
      Dim lst As List(Of Data.Line) = Nothing
      Dim ns As DataService = New DataService(serviceContext)

      Dim newCredit As New Data.CreditMemo

      newCredit.CustomerRef = New ReferenceType()
      newCredit.CustomerRef.Name = i.Customer.AccName 'customer name
      newCredit.CustomerRef.Value = i.Customer.LinkedRef

      newCredit.TxnDate = PostingDate
      newCredit.TxnDateSpecified = True
      newCredit.SalesTermRef = GetTerms()

      For Each vl As InvoiceLine In i.Lines
        If lst Is Nothing Then lst = New List(Of Data.Line)
        lin = New Data.Line With {.DetailType = LineDetailTypeEnum.SalesItemLineDetail,
                                  .DetailTypeSpecified = True,
                                  .Description = vl.Details, .Amount = vl.Net, .AmountSpecified = True}
        svls = New SalesItemLineDetail
        itm = GetNominalItem(vl.Nominal)
        If itm IsNot Nothing Then
          svls.ItemRef = New ReferenceType
          svls.ItemRef.Value = itm.Id
          svls.ItemRef.Name = itm.Name

          If Not String.IsNullOrEmpty(vl.Department) Then
            cls = GetClassItem(vl.Department)
            If cls IsNot Nothing Then
              svls.ClassRef = New ReferenceType
              svls.ClassRef.Value = cls.Id
              svls.ClassRef.Name = cls.Name
            End If
          End If
        Else
          AddError($" Invalid Nominal")
          Return ""
        End If

        itm = GetTaxItem(vl.VATDesc)
        If itm IsNot Nothing Then
          svls.TaxClassificationRef = New ReferenceType() With {.Name = itm.Name, .Value = itm.Id}
          svls.TaxInclusiveAmt = vl.VAT
          svls.TaxInclusiveAmtSpecified = True
          svls.TaxCodeRef = New ReferenceType() With {.Name = itm.Name, .Value = itm.Id}
        End If

        lin.AnyIntuitObject = svls
        lst.Add(lin)
      Next

      newCredit.Line = lst.ToArray()

      savedCredit = ns.Add(newCredit)

      If savedCredit IsNot Nothing Then
        i.InvoiceRef = savedCredit.Id
        i.InvoiceStatus = 3
        Return savedCredit.Id
      End If
      Return ""
    Catch ex As Exception
      AddError(ex.Message & " in PostOneCredit")
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Creates a company customer from the local record. DisplayName is AccName, which is what
  ''' CheckCustomer searches, so a later check finds this customer. On success the local record gets
  ''' the new Id and sync status through ByRef.
  ''' </summary>
  Public Function AddOneCustomer(ByRef i As Customer) As String
    Try

      Dim savedCustomer As Data.Customer = Nothing
      Dim ns As DataService = New DataService(serviceContext)

      Dim newCustomer As New Data.Customer

      newCustomer.DisplayName = i.AccName ' Customer Name

      newCustomer.CompanyName = i.AccName
      newCustomer.FullyQualifiedName = i.AccName

      newCustomer.Title = i.Title
      newCustomer.GivenName = i.Forename 'First Name
      newCustomer.FamilyName = i.Surname ' Last Name
      newCustomer.Organization = True

      newCustomer.PrimaryEmailAddr = New EmailAddress() ' Creating Email Address object
      newCustomer.PrimaryEmailAddr.Address = i.Email
      newCustomer.PrimaryEmailAddr.Default = True

      newCustomer.BillAddr = New PhysicalAddress() ' Billing Address of the customer
      newCustomer.BillAddr.Line1 = i.Address1 ' Street Address
      newCustomer.BillAddr.Line2 = i.Address2
      ' Address3 and Address4 are used as city and region code, while Address5 goes to a free
      ' address line.
      newCustomer.BillAddr.City = i.Address3
      newCustomer.BillAddr.CountrySubDivisionCode = i.Address4
      newCustomer.BillAddr.Line5 = i.Address5
      newCustomer.BillAddr.PostalCode = i.PostCode ' postcode 

      newCustomer.PrimaryPhone = New TelephoneNumber() ' creating object of phone number
      newCustomer.PrimaryPhone.FreeFormNumber = i.Telephone ' landline phone

      newCustomer.AlternatePhone = New TelephoneNumber()
      newCustomer.AlternatePhone.FreeFormNumber = i.Mobile ' mobile number
      newCustomer.ContactName = i.ContactName

      newCustomer.SalesTermRef = GetTerms()

      ' Call IPP to Add Customer in QBO
      savedCustomer = ns.Add(newCustomer)

      If savedCustomer IsNot Nothing Then
        i.SyncStatus = 2
        i.LinkedRef = savedCustomer.Id
        Return savedCustomer.Id
      End If
      Return ""
    Catch ex As Exception
      AddError(ex.Message & " in AddOneCustomer")
      Return ""
    End Try
  End Function
  ''' <summary>
  ''' Returns how many queued customers were created.
  ''' </summary>
  Public Function AddNewCustomers() As Integer
    Dim rval As Integer = 0
    Dim ib As Integer = 0
    Dim afs As String = ""
    Try
      If CustomersToAdd Is Nothing Then Return 0

      ' Each call catches its own failures into ErrorList, so one rejected customer does not stop
      ' the rest. Created customers leave the list; the ones that failed stay for another try.
      For ib = CustomersToAdd.Count - 1 To 0 Step -1
        afs = AddOneCustomer(CustomersToAdd(ib))
        If afs <> "" Then
          rval += 1
          CustomersToAdd.RemoveAt(ib)
        End If
      Next

      Return rval
    Catch ex As Exception
      AddError(ex.Message)
      Return 0
    End Try

  End Function
  ''' <summary>
  ''' Counts the selected, unlocked invoices of the active company that still lack a usable
  ''' customer. It queues unknown customers along the way and marks each invoice's HasValidCustomer.
  ''' For example, one invoice with a linked customer and two whose customer is missing return 2,
  ''' with the second queue attempt for a shared AccRef skipped.
  ''' </summary>
  Public Function CheckInvoices(ins As List(Of Invoice)) As Integer
    Try
      Dim vin As Invoice, rval As Integer = 0, afs As String = ""
      If ins IsNot Nothing Then
        For Each vin In ins
          If vin.isSelected AndAlso vin.CompanyId = ActiveCompanyId AndAlso vin.ctStatus < Constants.cStatus50Locked Then
            ' Below 1 is treated as not yet linked; otherwise the existing link is trusted without
            ' a query.
            If vin.Customer.SyncStatus < 1 Then ' If does not Exist
              ' A customer already queued by AccRef is not queried again, and the invoice is
              ' counted as still lacking a customer.
              If Not CheckNotInCustomerToAddListAlready(vin.AccRef) Then
                afs = CheckCustomer(vin.AccName)
                If afs = "retry" Then ' refused (401): neither linked nor queued
                  AddError("Unauthorized-401 in CheckCustomer")
                  vin.HasValidCustomer = False
                  rval += 1
                ElseIf afs = "" Then ' If Still Not Present
                  ' ADD the Customer
                  If CustomersToAdd Is Nothing Then CustomersToAdd = New List(Of Customer)
                  CustomersToAdd.Add(vin.Customer)
                  vin.HasValidCustomer = False
                  rval += 1
                Else
                  ' A match found by name is linked in memory only, using the same status value
                  ' AddOneCustomer sets.
                  vin.Customer.SyncStatus = 2
                  vin.Customer.LinkedRef = afs
                  vin.HasValidCustomer = True
                End If
              Else
                vin.HasValidCustomer = False
                rval += 1
              End If
            Else
              vin.HasValidCustomer = True
            End If
          End If
        Next
      End If

      Return rval
    Catch ex As Exception
      ' Any exception stops the loop and returns 0, even if some invoices were already marked or
      ' queued.
      ctErrorBox(ex.Message & "in CheckInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
      Return 0
    End Try
  End Function
  ''' <summary>
  ''' Returns True when a queued customer has the same AccRef, and False when none does, when the
  ''' queue is empty or on error.
  ''' </summary>
  Function CheckNotInCustomerToAddListAlready(accref As String) As Boolean
    Try
      If CustomersToAdd Is Nothing Then Return False
      For i = 0 To CustomersToAdd.Count - 1
        If CustomersToAdd(i).AccRef = accref Then Return True
      Next
      Return False
    Catch ex As Exception
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Exact DisplayName match returning the customer Id, or an empty string when no customer has
  ''' that name.
  ''' </summary>
  Function CheckCustomer(AccName As String) As String

    Try

      Dim rval As String = ""

      Dim Customers As QueryService(Of Data.Customer) = New QueryService(Of Data.Customer)(serviceContext)
      Dim cust As Data.Customer = Nothing
      cust = Customers.ExecuteIdsQuery($"select * from Customer where DisplayName = '{QueryText(AccName)}'").FirstOrDefault

      If cust IsNot Nothing Then
        rval = cust.Id
      Else
        rval = ""
      End If
      Return rval
    Catch ex As Exception
      ' A 401 returns the text "retry" instead of an Id, which CheckInvoices tests for before using
      ' the result as a customer reference. Other failures also return "retry", not "", so they are
      ' not taken for a missing customer, with the message left in Oops.
      If ex.Message = "Unauthorized-401" Then Return "retry"
      Oops = ex.Message
      Return "retry"
    End Try
  End Function

  ''' <summary>
  ''' Builds the service context from the current ProjectToken and ProjectRealm. The token string is
  ''' captured at this point, so after RefreshTokens this must run again for queries to use the new
  ''' token.
  ''' </summary>
  Public Function PrepareForUse() As Boolean

    Try

      Validator = New OAuth2RequestValidator(ProjectToken)
      serviceContext = New ServiceContext(ProjectRealm, IntuitServicesType.QBO, Validator)
      serviceContext.UseDataServices()
      ' The company endpoint comes from the configuration rather than the SDK default.
      serviceContext.IppConfiguration.BaseUrl.Qbo = QBOConfig.CompanyURL
      ' Pins the API minor version sent with every request.
      serviceContext.IppConfiguration.MinorVersion.Qbo = "75"

      qbData = New DataService(serviceContext)
      Return True

    Catch ex As Exception
      Oops = ex.Message
      Connected = False
      Return False
    End Try

  End Function
  ''' <summary>
  ''' Confirms the context works by reading CompanyInfo and stores its name in CompanyName with
  ''' Connected set. A 401 returns "retry", other exceptions return an empty string with Oops set,
  ''' and an empty result returns "No Company Found".
  ''' </summary>
  Public Function ConnectToProjectCompany() As String
    Try
      Dim rval As String = ""

      If Oops = "" Then
        Oops = "Failed to Connect"
      End If

      If serviceContext Is Nothing Then
        Return ""
      End If

      Dim _CompanyInfo As CompanyInfo = New CompanyInfo
      Dim companyInfoQs = New QueryService(Of Data.CompanyInfo)(serviceContext)
      _CompanyInfo = companyInfoQs.ExecuteIdsQuery("Select * from CompanyInfo").FirstOrDefault
      If _CompanyInfo IsNot Nothing Then
        rval = _CompanyInfo.CompanyName
        CompanyName = rval
        Connected = True
      Else
        rval = "No Company Found"
      End If

      Return rval
    Catch ex As Exception
      If ex.Message = "Unauthorized-401" Then Return "retry"
      Oops = ex.Message
      Return ""
    End Try

  End Function

  ''' <summary>
  ''' ProjectId is passed as the authorization state value, and an empty one is refused. Building
  ''' the URL also leaves auth2Client created, which the disconnect methods rely on.
  ''' </summary>
  Public Function GetAuthURL() As String
    Try

      If String.IsNullOrEmpty(ProjectId) Then
        Oops = "You must set a valid ProjectId"
        Return ""
      End If
      Dim scopes As List(Of OidcScopes) = New List(Of OidcScopes)
      scopes.Add(OidcScopes.Accounting)
      scopes.Add(OidcScopes.OpenId)
      scopes.Add(OidcScopes.Profile)
      auth2Client = New OAuth2Client(QBOConfig.ClientId, QBOConfig.ClientSecret, QBOConfig.RedirectURL, QBOConfig.AppEnviroment)

      Return auth2Client.GetAuthorizationURL(scopes, ProjectId)
    Catch ex As Exception
      Oops = ex.Message
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Failures while recording an error are swallowed so logging never throws into the callers'
  ''' catch blocks.
  ''' </summary>
  Sub AddError(imsg As String)
    Try
      If ErrorList Is Nothing Then ErrorList = New List(Of String)
      ErrorList.Add(imsg)
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Exchanges the authorization code for access and refresh tokens. The realm is stored before the
  ''' exchange, so it is set even when the exchange fails.
  ''' </summary>
  Public Async Function DownloadProjectToken(cd As String, rlm As String) As Task(Of Boolean)
    Try
      auth2Client = New OAuth2Client(QBOConfig.ClientId, QBOConfig.ClientSecret, QBOConfig.RedirectURL, QBOConfig.AppEnviroment)

      ProjectRealm = rlm
      Dim tokenResp As TokenResponse = Await auth2Client.GetBearerTokenAsync(cd, Nothing)

      If tokenResp.AccessToken IsNot Nothing Then
        ProjectToken = tokenResp.AccessToken
        ProjectRefreshToken = tokenResp.RefreshToken
        Return True
      Else
        Oops = tokenResp.Error
        Return False
      End If
    Catch ex As Exception
      Oops = ex.Message
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Both tokens are replaced, since the refresh token in the response supersedes the old one; Oops
  ''' is cleared only on success.
  ''' </summary>
  Public Async Function RefreshTokens() As Task(Of Boolean)
    Try
      auth2Client = New OAuth2Client(QBOConfig.ClientId, QBOConfig.ClientSecret, QBOConfig.RedirectURL, QBOConfig.AppEnviroment)
      Dim tokenResp As TokenResponse = Await auth2Client.RefreshTokenAsync(ProjectRefreshToken)

      If tokenResp.AccessToken IsNot Nothing Then
        ProjectToken = tokenResp.AccessToken
        ProjectRefreshToken = tokenResp.RefreshToken
        Oops = ""
        Return True
      Else
        Oops = tokenResp.ErrorDescription
        Return False
      End If
    Catch ex As Exception
      Oops = ex.Message
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Revokes both tokens, building a client through GetAuthURL when none exists, which needs
  ''' ProjectId. Revocation responses are not examined, so True only means no exception. Local
  ''' tokens and realm are cleared only when a service context existed.
  ''' </summary>
  Public Async Function Disconnect() As Task(Of Boolean)
    Try
      Dim rval As TokenRevocationResponse

      If auth2Client IsNot Nothing Then
        rval = Await auth2Client.RevokeTokenAsync(ProjectToken)
        rval = Await auth2Client.RevokeTokenAsync(ProjectRefreshToken)
      Else
        If String.IsNullOrEmpty(GetAuthURL()) Then Return False

        rval = Await auth2Client.RevokeTokenAsync(ProjectRefreshToken)
        rval = Await auth2Client.RevokeTokenAsync(ProjectToken)
      End If

      If serviceContext IsNot Nothing Then
        serviceContext = Nothing
        auth2Client = Nothing
        ProjectToken = ""
        ProjectRefreshToken = ""
        ProjectRealm = ""
        Connected = False
      End If
      Return True

    Catch ex As Exception
      Oops = ex.Message
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Same as Disconnect except that the refresh token is revoked before the access token in both
  ''' branches.
  ''' </summary>
  Public Async Function DisconnectTotally() As Task(Of Boolean)
    Try
      Dim rval As TokenRevocationResponse
      If auth2Client IsNot Nothing Then
        rval = Await auth2Client.RevokeTokenAsync(ProjectRefreshToken)
        rval = Await auth2Client.RevokeTokenAsync(ProjectToken)
      Else
        If String.IsNullOrEmpty(GetAuthURL()) Then Return False

        rval = Await auth2Client.RevokeTokenAsync(ProjectRefreshToken)
        rval = Await auth2Client.RevokeTokenAsync(ProjectToken)
      End If

      If serviceContext IsNot Nothing Then
        serviceContext = Nothing
        auth2Client = Nothing
        ProjectToken = ""
        ProjectRefreshToken = ""
        ProjectRealm = ""
        Connected = False
      End If
      Return True

    Catch ex As Exception
      Oops = ex.Message
      Return False
    End Try
  End Function
End Class
