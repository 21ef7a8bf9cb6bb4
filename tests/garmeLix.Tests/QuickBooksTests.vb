Imports System.ComponentModel
Imports System.Net.Http
Imports System.Reflection
Imports System.Runtime.Serialization
Imports ctxCore.Models
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.QueryFilter
Imports Intuit.Ipp.Security
Imports Data = Intuit.Ipp.Data

''' <summary>
''' QuickBooks Online through galretiaQuickBooks against the web stand-in (VALROLIA_TEST_WEB): its
''' OAuth server, the consent step taken as a browser would, and the demo realm's company store
''' (items named by nominal code, classes by department, tax codes by VAT description).
''' </summary>
Public Class QuickBooksTests

    ''' <summary>
    ''' Paths such as "qbo/" are appended straight to this value, so it ends in a slash.
    ''' </summary>
    Private Shared ReadOnly Web As String = Environment.GetEnvironmentVariable("VALROLIA_TEST_WEB")
    ' Names differ per run: the realm's store keeps what every test adds.
    Private ReadOnly Tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Private Shared Function Config() As QBOConfig
        ' The company and redirect addresses both sit under the web address's qbo/ path, so
        ' consent, token and company calls all go there.
        Return New QBOConfig With {.ClientId = "qbo-demo-client", .ClientSecret = "qbo-demo-secret", .AppEnviroment = "sandbox",
            .CompanyURL = Web & "qbo/", .RedirectURL = Web & "qbo/redirect"}
    End Function

    ''' <summary>Connects a new object: consent (Connect pressed), code exchange, company.</summary>
    Private Shared Function Connect() As galretiaQuickBooks
        Dim qb As New galretiaQuickBooks(Config()) With {.ProjectId = "demo-project", .ActiveCompanyId = 1}
        Dim url As String = qb.GetAuthURL()
        ' The authorisation URL's query becomes the consent form's fields; each pair is split at
        ' its first "=" only, and its value is unescaped.
        Dim form = url.Substring(url.IndexOf("?"c) + 1).Split("&"c).Select(Function(p) p.Split({"="c}, 2)).
            ToDictionary(Function(p) p(0), Function(p) Uri.UnescapeDataString(p(1)))
        ' action=connect answers the consent page as pressing Connect would.
        form("action") = "connect"
        Dim back As Uri
        ' Redirects are turned off so that the Location header carrying the code can be read
        ' rather than followed.
        Using http As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
            back = http.PostAsync(url.Substring(0, url.IndexOf("?"c)), New FormUrlEncodedContent(form)).Result.Headers.Location
        End Using
        ' state must come back as the ProjectId sent; code and realmId are passed on to the token
        ' exchange.
        Dim reply = back.Query.TrimStart("?"c).Split("&"c).Select(Function(p) p.Split({"="c}, 2)).ToDictionary(Function(p) p(0), Function(p) p(1))
        Assert.Equal("demo-project", reply("state"))
        ' Oops is shown as the assertion message if the exchange fails.
        Assert.True(qb.DownloadProjectToken(reply("code"), reply("realmId")).Result, qb.Oops)
        Assert.True(qb.PrepareForUse())
        Assert.Equal("Demo Transport Ltd", qb.ConnectToProjectCompany())
        Return qb
    End Function

    ''' <summary>Another object on the same stored tokens, as a later start makes it.</summary>
    Private Shared Function FromStored(qb As galretiaQuickBooks, Optional token As String = Nothing) As galretiaQuickBooks
        ' The realm, refresh token and access token are copied, with the access token replaced
        ' when one is given; PrepareForUse's result is not checked here.
        Dim again As New galretiaQuickBooks(Config()) With {.ProjectId = "demo-project", .ActiveCompanyId = 1,
            .ProjectRealm = qb.ProjectRealm, .ProjectRefreshToken = qb.ProjectRefreshToken, .ProjectToken = If(token, qb.ProjectToken)}
        again.PrepareForUse()
        Return again
    End Function

    Private Shared Function Query(Of T As Data.IntuitEntity)(qb As galretiaQuickBooks, text As String) As T
        ' A separate Intuit SDK context, on the same realm, token and qbo/ base URL, reads back
        ' what galretiaQuickBooks wrote; FirstOrDefault gives Nothing when the query matches
        ' nothing.
        Dim context As New ServiceContext(qb.ProjectRealm, IntuitServicesType.QBO, New OAuth2RequestValidator(qb.ProjectToken))
        context.IppConfiguration.BaseUrl.Qbo = Web & "qbo/"
        Return New QueryService(Of T)(context).ExecuteIdsQuery(text).FirstOrDefault()
    End Function

    Private Function Inv(accRef As String, Optional type As Integer = 0, Optional nominal As String = "4000") As Invoice
        ' AccName carries the run's Tag, so each test's customers are new to the store.
        Dim cust As New Customer With {.AccRef = accRef, .AccName = $"{accRef} {Tag}", .Address1 = "1 High Street", .Email = "a@example.org"}
        ' Nominal becomes the item name, Department the class, and VATDesc the tax code; the
        ' nominal argument replaces only the first line's code.
        Dim lines As New BindingList(Of InvoiceLine) From {
            New InvoiceLine With {.Details = "Journey", .Net = 10D, .VAT = 2D, .Gross = 12D, .Nominal = nominal, .Department = "TRANS", .VATDesc = "Standard"},
            New InvoiceLine With {.Details = "Wait", .Net = 5D, .VAT = 1D, .Gross = 6D, .Nominal = "4010", .Department = "DAR", .VATDesc = "Standard"}}
        Return New Invoice With {.AccRef = accRef, .AccName = cust.AccName, .Customer = cust, .InvoiceType = type, .CompanyId = 1, .Lines = lines}
    End Function

    <Fact>
    Public Sub Connect_NamesTheCompany_AndDisconnectRevokesTheTokens()
        Dim qb = Connect()
        Assert.True(qb.Connected)
        Assert.Equal("Demo Transport Ltd", qb.CompanyName)
        Dim stored = FromStored(qb)
        Assert.Equal("Demo Transport Ltd", stored.ConnectToProjectCompany())

        ' Disconnect revokes both tokens, so the copy built earlier on the same tokens gets
        ' "retry" and can no longer refresh.
        Assert.True(qb.Disconnect().Result)

        Assert.False(qb.Connected)
        Assert.Equal("retry", stored.ConnectToProjectCompany())
        Assert.False(stored.RefreshTokens().Result)
    End Sub

    <Fact>
    Public Sub ExpiredToken_IsRefreshed()
        ' An access token the server refuses makes ConnectToProjectCompany answer "retry", the cue
        ' to refresh.
        Dim qb = FromStored(Connect(), "expired-access-token")
        Assert.Equal("retry", qb.ConnectToProjectCompany())

        Assert.True(qb.RefreshTokens().Result, qb.Oops)
        ' PrepareForUse runs again so that calls use the new access token.
        qb.PrepareForUse()

        Assert.Equal("Demo Transport Ltd", qb.ConnectToProjectCompany())
    End Sub

    <Fact>
    Public Sub CheckAndAdd_CreateTheMissingCustomersOnce()
        Dim qb = Connect()
        Dim ins = {Inv("NEW01"), Inv("NEW01"), Inv("NEW02")}.ToList()
        ' CheckInvoices counts the invoices whose customer is not linked (3), but queues one
        ' customer per account (2).
        Assert.Equal(3, qb.CheckInvoices(ins))
        Assert.Equal(2, qb.CustomersToAdd.Count)

        ' AddNewCustomers creates the two customers, empties the queue, and writes each new Id
        ' into the invoices' LinkedRef.
        Assert.Equal(2, qb.AddNewCustomers())

        Assert.Empty(qb.CustomersToAdd)
        Dim made = Query(Of Data.Customer)(qb, $"select * from Customer where DisplayName = 'NEW02 {Tag}'")
        Assert.Equal(ins(2).Customer.LinkedRef, made.Id)
        Assert.Equal("a@example.org", made.PrimaryEmailAddr.Address)
        ' All three invoices are now linked, so nothing is counted.
        Assert.Equal(0, qb.CheckInvoices(ins))
        Dim later = Inv("NEW02")
        ' A later object finds the existing customer by name and links it, queuing nothing, so no
        ' customer is made twice.
        Assert.Equal(0, FromStored(qb).CheckInvoices({later}.ToList()))
        Assert.Equal(made.Id, later.Customer.LinkedRef)
        Assert.Null(qb.ErrorList)
    End Sub

    <Fact>
    Public Sub Check_WithARefusedToken_LinksNoCustomer()
        Dim qb = FromStored(Connect(), "expired-access-token")
        Dim ins = {Inv("OLD01")}.ToList()

        ' The check still counts the invoice, but a 401 links nothing, queues nothing
        ' (CustomersToAdd stays Nothing) and records one error.
        Assert.Equal(1, qb.CheckInvoices(ins))

        Assert.Equal("", ins(0).Customer.LinkedRef)
        Assert.False(ins(0).HasValidCustomer)
        Assert.Null(qb.CustomersToAdd)
        Assert.Equal({"Unauthorized-401 in CheckCustomer"}, qb.ErrorList)

        ' A company server that can't be reached queues no customer either, so none is made twice.
        Dim down As New galretiaQuickBooks(New QBOConfig With {.CompanyURL = "https://127.0.0.1:9/qbo/"}) With {
            .ProjectRealm = qb.ProjectRealm, .ProjectToken = qb.ProjectToken, .ActiveCompanyId = 1}
        down.PrepareForUse()
        ' The invoice is again counted but not queued.
        Assert.Equal(1, down.CheckInvoices({Inv("OLD02")}.ToList()))
        Assert.Null(down.CustomersToAdd)
    End Sub

    <Fact>
    Public Sub Post_InvoiceAndCreditMemo_WithTheProgramsLines()
        Dim qb = Connect()
        Dim inv1 = Inv("POST01"), credit = Inv("POST01", 2)
        qb.CheckInvoices({inv1, credit}.ToList())
        qb.AddNewCustomers()
        ' The credit note takes the customer object linked for inv1, so both documents post
        ' against the same QuickBooks customer.
        credit.Customer = inv1.Customer

        ' Each post returns the new Id and marks its document with status 3; the invoice also
        ' takes the Id as InvoiceRef.
        Dim id = qb.PostOneInvoice(inv1)
        Dim creditId = qb.PostOneCreditMemo(credit)

        Assert.Equal(3, inv1.InvoiceStatus)
        Assert.Equal(id, inv1.InvoiceRef)
        Assert.Equal(3, credit.InvoiceStatus)
        Dim posted = Query(Of Data.Invoice)(qb, $"select * from Invoice where Id = '{id}'")
        Assert.Equal(inv1.Customer.LinkedRef, posted.CustomerRef.Value)
        Assert.Equal("Net 30", posted.SalesTermRef.Name)
        Dim detail = posted.Line.Select(Function(l) CType(l.AnyIntuitObject, Data.SalesItemLineDetail)).ToList()
        ' Lines keep the program's order, each mapped by nominal, department and VAT description.
        Assert.Equal({"4000", "4010"}, detail.Select(Function(d) d.ItemRef.Name))
        Assert.Equal({"TRANS", "DAR"}, detail.Select(Function(d) d.ClassRef.Name))
        Assert.Equal({"Standard", "Standard"}, detail.Select(Function(d) d.TaxCodeRef.Name))
        ' Each line's Amount is its net, not its gross.
        Assert.Equal({10D, 5D}, posted.Line.Select(Function(l) l.Amount))
        Assert.NotNull(Query(Of Data.CreditMemo)(qb, $"select * from CreditMemo where Id = '{creditId}'"))
        ' The credit note's Id is found among credit memos and not among invoices.
        Assert.Null(Query(Of Data.Invoice)(qb, $"select * from Invoice where Id = '{creditId}'"))
        Assert.Null(qb.ErrorList)
    End Sub

    <Fact>
    Public Sub Post_UnknownNominal_IsRefused()
        Dim qb = Connect()
        Dim bad = Inv("BAD01", nominal:="9999")
        qb.CheckInvoices({bad}.ToList())
        qb.AddNewCustomers()

        ' Nominal 9999 has no item, so the post returns "", leaves status at 0, and records "
        ' Invalid Nominal", leading space included.
        Assert.Equal("", qb.PostOneInvoice(bad))

        Assert.Equal(0, bad.InvoiceStatus)
        Assert.Equal({" Invalid Nominal"}, qb.ErrorList)
    End Sub

    <Fact>
    Public Sub Wizard_Cancel_TellsTheCallerTheUserCancelled()
        ' The form is made without its constructor; SuppressFinalize keeps its finalizer from
        ' running on an object that was never constructed.
        Dim wiz = CType(FormatterServices.GetUninitializedObject(GetType(frmWizQBConfig)), frmWizQBConfig)
        GC.SuppressFinalize(wiz)
        ' Made without its constructor too: a control's needs a display.
        Dim control = CType(FormatterServices.GetUninitializedObject(GetType(DevExpress.XtraWizard.WizardControl)), DevExpress.XtraWizard.WizardControl)
        GC.SuppressFinalize(control)
        ' A WithEvents field: set through its property, which joins the form's handlers.
        GetType(frmWizQBConfig).GetProperty("WizardControl1", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(wiz, control)

        ' Cancel reaches the form's handler joined through WizardControl1, which leaves
        ' UserCancelled True.
        control.Cancel()

        Assert.True(wiz.UserCancelled)
    End Sub
End Class
