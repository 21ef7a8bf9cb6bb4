Imports System.ComponentModel
Imports Newtonsoft.Json.Linq

''' <summary>
''' Sage posting through Sage (accounts application 14, SG32) against a copy of the demo Sage
''' company (user MANAGER, password demo, next invoice number 1001) made for each test.
''' </summary>
Public Class SageTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder and company copy,
    ''' and Dispose removes them.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "sage-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' ActiveCompanyId 1 decides which invoices CheckInvoices looks at; an invoice for company 2 is
    ''' skipped below.
    ''' </summary>
    Private ReadOnly sg As New Sage With {.Version = 14, .PostingDate = #11/30/2026#, .AggreeTerms = True,
        .DefTerms = "30 Days", .CountryCode = "GB", .ActiveCompanyId = 1}

    Public Sub New()
        ' Climbs from the test binaries until the demo company file is found. If it is never
        ' found, d becomes Nothing above the root and FullName throws.
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "stubs", "SageDataObject", "demo", "company.json"))
            d = d.Parent
        Loop
        Directory.CreateDirectory(folder)
        ' Postings go into this copy, so the file under stubs never changes.
        File.Copy(Path.Combine(d.FullName, "stubs", "SageDataObject", "demo", "company.json"), CompanyFile)
        sg.szDataPath = folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Signs out before the folder is removed, which also frees the user for any other
        ' instance.
        sg.Disconnect()
        Directory.Delete(folder, True)
    End Sub

    Private ReadOnly Property CompanyFile As String
        Get
            Return Path.Combine(folder, "company.json")
        End Get
    End Property

    ''' <summary>
    ''' Re-reads the file on every call, so the checks see what a post actually wrote to disk.
    ''' </summary>
    Private Function Company() As JObject
        Return JObject.Parse(File.ReadAllText(CompanyFile))
    End Function

    Private Shared Function Cust(accRef As String) As Customer
        Return New Customer With {.AccRef = accRef, .AccName = "Name of " & accRef, .Address1 = "1 High Street"}
    End Function

    ''' <summary>
    ''' The two lines add up to net 15 (10 + 5), VAT 3 (2 + 1) and gross 18 (12 + 6). nominal
    ''' changes only the first line.
    ''' </summary>
    Private Shared Function Inv(accRef As String, Optional type As Integer = 0, Optional nominal As String = "4000",
                                Optional companyId As Integer = 1) As Invoice
        Dim lines As New BindingList(Of InvoiceLine) From {
            New InvoiceLine With {.Details = "Journey", .Quantity = 2D, .Net = 10D, .VAT = 2D, .Gross = 12D, .Nominal = nominal, .VATDesc = "1", .VATRate = 20},
            New InvoiceLine With {.Details = "Wait", .Net = 5D, .VAT = 1D, .Gross = 6D, .Nominal = "4010", .VATDesc = "1", .VATRate = 20}}
        Return New Invoice With {.AccRef = accRef, .Customer = Cust(accRef), .InvoiceType = type, .CompanyId = companyId,
            .Lines = lines, .InvoiceNet = 15D, .InvoiceVAT = 3D, .InvoiceGross = 18D}
    End Function

    ''' <summary>Signs in and adds the customers through the program's own AddNewCustomers.</summary>
    Private Sub SignInWith(ParamArray accRefs As String())
        Assert.Equal("Demo Coaches Ltd", sg.LogOnAccounts("MANAGER", "demo"))
        sg.CustomersToAdd = accRefs.Select(AddressOf Cust).ToList()
        ' AddNewCustomers returns how many customers it created; with no accounts given it returns
        ' 0, so a test can sign in without adding any.
        Assert.Equal(accRefs.Length, sg.AddNewCustomers())
    End Sub

    <Fact>
    Public Sub SignIn_GivesCompanyName_AndSignOutFreesTheUser()
        Assert.Equal("Demo Coaches Ltd", sg.LogOnAccounts("MANAGER", "demo"))
        Assert.True(sg.Connected)
        ' A second instance on the same data is refused while the first is connected: it stays
        ' disconnected with no company name.
        Dim other As New Sage With {.Version = 14, .szDataPath = folder}
        other.LogOnAccounts("MANAGER", "demo")
        Assert.False(other.Connected)
        Assert.Null(other.CompanyName)

        ' After signing out, the same user can sign in again.
        sg.Disconnect()

        Assert.False(sg.Connected)
        Assert.Equal("Demo Coaches Ltd", sg.LogOnAccounts("MANAGER", "demo"))
    End Sub

    <Fact>
    Public Sub SignIn_WrongPasswordIsRefused()
        Assert.Equal("", sg.LogOnAccounts("MANAGER", "wrong"))
        Assert.False(sg.Connected)
    End Sub

    <Fact>
    Public Sub CheckInvoices_ListsMissingCustomersOnce_AddNewCustomersCreatesThem()
        SignInWith()
        Dim ins As New BindingList(Of Invoice) From {Inv("BAKER01"), Inv("BAKER01"), Inv("OTHER01", companyId:=2)}

        ' The count covers invoices in the active company whose customer is unknown: both BAKER01
        ' invoices, but not the company 2 one. Even so, the account is listed only once.
        Assert.Equal(2, sg.CheckInvoices(ins))
        Assert.Equal({"BAKER01"}, sg.CustomersToAdd.Select(Function(c) c.AccRef))
        Assert.False(ins(0).HasValidCustomer)

        ' The new customer is written into the company file, and a recheck then finds every
        ' invoice valid.
        Assert.Equal(1, sg.AddNewCustomers())
        Assert.Equal("Name of BAKER01", CStr(Company()("customers")("BAKER01")("NAME")))
        Assert.Equal(0, sg.CheckInvoices(ins))
        Assert.True(ins(1).HasValidCustomer)
    End Sub

    <Fact>
    Public Sub CheckInvoices_CountsAnInvoiceWithoutCustomerRecord()
        SignInWith()
        Dim ghost = Inv("GHOST01")
        ' With no Customer record at all, the invoice is counted as invalid rather than throwing.
        ghost.Customer = Nothing

        Assert.Equal(1, sg.CheckInvoices(New BindingList(Of Invoice) From {ghost}))
        Assert.False(ghost.HasValidCustomer)
    End Sub

    <Fact>
    Public Sub TrialPost_LeavesNoTrace()
        SignInWith("BAKER01")
        ' The whole file's text is compared, so any write at all would fail the test.
        Dim before = File.ReadAllText(CompanyFile)
        Dim i = Inv("BAKER01")

        sg.PostOneInvoice(True, i)

        Assert.Equal(before, File.ReadAllText(CompanyFile))
        Assert.Equal(0, i.InvoiceStatus)
        Assert.Equal("", i.InvoiceRef)
        Assert.Null(sg.ErrorList)
    End Sub

    <Fact>
    Public Sub Post_WritesInvoicesWithConsecutiveNumbers()
        SignInWith("BAKER01", "CLARK01")
        Dim a = Inv("BAKER01"), b = Inv("CLARK01")

        ' Each post returns the invoice number. Numbering starts from the file's next number and
        ' goes up by one per post, leaving 1003 after two.
        Assert.Equal(1001, sg.PostOneInvoice(False, a))
        Assert.Equal(1002, sg.PostOneInvoice(False, b))

        Assert.Equal({"1001", "1002"}, {a.InvoiceRef, b.InvoiceRef})
        ' A real post sets status 3; a trial post and a refused post both leave it at 0.
        Assert.Equal(3, a.InvoiceStatus)
        Dim co = Company()
        Assert.Equal(1003, CInt(co("nextInvoiceNumber")))
        ' Index 1 is the second invoice posted, the CLARK01 one.
        Dim posted = co("invoices")(1)
        Assert.Equal("CLARK01", CStr(posted("ACCOUNT_REF")))
        Assert.Equal("Name of CLARK01", CStr(posted("NAME")))
        Assert.Equal(2, posted("ITEMS").Count())
        ' The first item's unit price is 5: net 10 divided by quantity 2.
        Assert.Equal(5.0, CDbl(posted("ITEMS")(0)("UNIT_PRICE")))
        Assert.Equal(15.0, CDbl(posted("ITEMS_NET")))
    End Sub

    <Fact>
    Public Sub Post_CreditNoteGoesToCredits()
        SignInWith("BAKER01")
        Dim c = Inv("BAKER01", type:=2)

        ' Credit notes draw from the same number sequence, so the first one is also 1001.
        Assert.Equal(1001, sg.PostOneInvoice(False, c))

        Dim co = Company()
        Assert.Empty(co("invoices"))
        Assert.Equal(4, CInt(co("credits")(0)("INVOICE_TYPE_CODE")))
        Assert.Equal(3, c.InvoiceStatus)
    End Sub

    <Fact>
    Public Sub Post_UnknownNominalCodeIsRefused()
        SignInWith("BAKER01")
        Dim i = Inv("BAKER01", nominal:="9999")

        ' The demo company has no 9999 nominal code, so the post is refused.
        sg.PostOneInvoice(False, i)

        Assert.Equal(0, i.InvoiceStatus)
        Assert.Equal("", i.InvoiceRef)
        Assert.Contains("Couldn't Create the invoice for BAKER01", sg.ErrorList)
        Assert.Empty(Company()("invoices"))
        ' A refused post does not use up an invoice number.
        Assert.Equal(1001, CInt(Company()("nextInvoiceNumber")))
    End Sub
End Class
