' Abstract base for the accounting connectors. It holds connection settings and state as plain
' properties and declares the logon, customer, invoice-posting and disconnect operations each
' version implements. It also supplies the shared pre-posting customer check. CheckInvoices goes
' through the selected, unlocked invoices of ActiveCompanyId and validates each account through
' CheckCustomer. It queues unknown customers in CustomersToAdd. AddError collects messages in
' ErrorList, which is created on first use.
Imports System.ComponentModel

Public MustInherit Class SageBase
    Private iAggreeTerms As Boolean
    Private iCountryCode As String
    Private iDefTerms As String
    Private iFullVatCode As String
    Private iZeroVatCode As String
    Private iConnected As Boolean
    Private iVersion As Integer
    Private iPostingDate As Date
    ''' <summary>
    ''' Sage copies this and the settings below onto its inner object before logging on, so values
    ''' set here reach the posting code.
    ''' </summary>
    Public Property PostingDate As Date
        Get
            Return iPostingDate
        End Get
        Set(ByVal value As Date)
            iPostingDate = value
        End Set
    End Property

    Public Property AggreeTerms As Boolean
        Get
            Return iAggreeTerms
        End Get
        Set(ByVal value As Boolean)
            iAggreeTerms = value
        End Set
    End Property
    Public Property CountryCode As String
        Get
            Return iCountryCode
        End Get
        Set(ByVal value As String)
            iCountryCode = value
        End Set
    End Property
    Public Property DefTerms As String
        Get
            Return iDefTerms
        End Get
        Set(ByVal value As String)
            iDefTerms = value
        End Set
    End Property
    Public Property FullVatCode As String
        Get
            Return iFullVatCode
        End Get
        Set(ByVal value As String)
            iFullVatCode = value
        End Set
    End Property
    Public Property ZeroVatCode As String
        Get
            Return iZeroVatCode
        End Get
        Set(ByVal value As String)
            iZeroVatCode = value
        End Set
    End Property
    Public Property Connected As Boolean
        Get
            Return iConnected
        End Get
        Set(ByVal value As Boolean)
            iConnected = value
        End Set
    End Property
    Public Property Version As Integer
        Get
            Return iVersion
        End Get
        Set(ByVal value As Integer)
            iVersion = value
        End Set
    End Property
    Private iCompanyName As String

    Public Property CompanyName As String
        Get
            Return iCompanyName
        End Get
        Set(ByVal value As String)
            iCompanyName = value
        End Set
    End Property
    Private iszDataPath As String

    Public Property szDataPath As String
        Get
            Return iszDataPath
        End Get
        Set(ByVal value As String)
            iszDataPath = value
        End Set
    End Property
    ''' <summary>
    ''' Overridable so a wrapper can redirect both lists to another instance instead of this
    ''' object's own storage.
    ''' </summary>
    Public Overridable Property CustomersToAdd As List(Of Customer)
    Public Overridable Property ErrorList As List(Of String)
    ''' <summary>
    ''' Only invoices whose CompanyId equals this value are checked by CheckInvoices; the default is
    ''' 0.
    ''' </summary>
    Public ActiveCompanyId As Integer = 0

    Public MustOverride Sub Disconnect()

    ''' <summary>
    ''' The UNIT_PRICE every version posts: the line net per unit, or the whole line net when the
    ''' quantity is zero. A line with quantity 3 and net 30 gives 10.
    ''' </summary>
    Protected Shared Function UnitPrice(l As InvoiceLine) As Double
        Return If(CDbl(l.Quantity) <> 0, CDbl(l.Net) / CDbl(l.Quantity), CDbl(l.Net))
    End Function
    Public MustOverride Function LogOnAccounts(ByVal User As String, ByVal Pwd As String) As String
    Public MustOverride Function CheckCustomer(accref As String) As Boolean
    Public MustOverride Function AddNewCustomers() As Integer
    Public MustOverride Function PostOneInvoice(ByVal Trial As Boolean, ByRef i As Invoice) As Integer

    ''' <summary>
    ''' Returns the number of checked invoices left without a valid customer and sets
    ''' HasValidCustomer on each one. An exception shows an error box and returns 0, the same result
    ''' as "all valid". A Nothing list also returns 0.
    ''' </summary>
    Function CheckInvoices(ByRef ins As BindingList(Of Invoice)) As Integer
        Dim iVal As Integer = 0
        Try
            If ins IsNot Nothing Then
                For Each iHdr As Invoice In ins
                    ' Skips invoices that are unselected, belong to another company, or have a
                    ' status at or above cStatus50Locked.
                    If iHdr.isSelected AndAlso iHdr.CompanyId = ActiveCompanyId AndAlso iHdr.ctStatus < Constants.cStatus50Locked Then
                        ' Without a customer record there is nothing to add: valid only when the
                        ' account is already in the accounts.
                        If iHdr.Customer Is Nothing Then
                            iHdr.HasValidCustomer = CheckCustomer(iHdr.AccRef)
                            If Not iHdr.HasValidCustomer Then iVal = iVal + 1
                            Continue For
                        End If
                        ' With linked account references off, any earlier sync status is ignored
                        ' and every customer is checked again.
                        If Me.UseLinkedAccRef = False Then
                            iHdr.Customer.SyncStatus = 0
                        End If
                        ' A SyncStatus of 1 or more counts as valid without asking the accounts.
                        If iHdr.Customer.SyncStatus < 1 Then
                            'has the account been already checked
                            If CheckNotInCustomerToAddListAlready(iHdr.AccRef) = False Then
                                If CheckCustomer(iHdr.AccRef) = False Then
                                    ' The queue is created lazily, so it stays Nothing until the
                                    ' first unknown customer appears.
                                    If CustomersToAdd Is Nothing Then CustomersToAdd = New List(Of Customer)
                                    CustomersToAdd.Add(iHdr.Customer)
                                    iHdr.HasValidCustomer = False
                                    iVal = iVal + 1
                                Else
                                    iHdr.HasValidCustomer = True
                                End If
                            Else
                                iHdr.HasValidCustomer = False
                                iVal = iVal + 1
                            End If
                        Else
                            iHdr.HasValidCustomer = True
                        End If
                    End If
                Next
            End If
            Return iVal
        Catch ex As Exception
            ctErrorBox(ex.Message & "in CheckInvoices", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns True when a queued customer has the same AccRef. It returns False for an empty queue
    ''' or on any exception, which leads the caller to query the accounts instead.
    ''' </summary>
    Function CheckNotInCustomerToAddListAlready(accref As String) As Boolean
        Try
            If Me.CustomersToAdd Is Nothing Then Return False
            For Each c As Customer In CustomersToAdd
                If c.AccRef = accref Then Return True
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates ErrorList on first use; any exception while adding is swallowed, so the message can
    ''' be lost silently.
    ''' </summary>
    Public Sub AddError(imsg As String)
        Try
            If ErrorList Is Nothing Then
                ErrorList = New List(Of String)
            End If
            ErrorList.Add(imsg)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Sage copies this value onto its versioned object at logon; the default is 0.
    ''' </summary>
    Public Property DescMode As Integer = 0
    ''' <summary>
    ''' True by default, which lets a customer's SyncStatus mark it as already checked in
    ''' CheckInvoices.
    ''' </summary>
    Public Property UseLinkedAccRef As Boolean = True
End Class
