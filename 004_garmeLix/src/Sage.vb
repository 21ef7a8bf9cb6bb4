''' <summary>
''' Stands in front of a versioned SageBase implementation and forwards work to it. LogOnAccounts
''' must run first. It builds the inner object that matches Version and copies this object's data
''' path, terms, VAT codes, country, posting date and description mode onto it. It then logs on and
''' mirrors Connected and CompanyName back. CustomersToAdd, ErrorList and the customer calls use the
''' inner object directly, so they depend on that logon. Disconnect drops the inner object and
''' resets the connection flag and company name. Failures in logon and customer calls show an error
''' box and return "", 0 or False.
''' </summary>
Public Class Sage
    Inherits SageBase
    Private SG As SageBase
    Public OnTrial As Boolean


    Public Sub ClearErrors()
        Try
            If SG IsNot Nothing Then
                SG.ErrorList = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub ClearCustomersToAdd()
        Try
            If SG IsNot Nothing Then
                SG.CustomersToAdd = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Property CustomersToAdd As List(Of Customer)
        Get
            Return SG.CustomersToAdd
        End Get
        Set(ByVal value As List(Of Customer))
            SG.CustomersToAdd = value
        End Set
    End Property

    Public Overrides Property ErrorList As List(Of String)
        Get
            Return SG.ErrorList
        End Get
        Set(ByVal value As List(Of String))
            SG.ErrorList = value
        End Set
    End Property


    Public Overrides Function AddNewCustomers() As Integer
        Try
            Return SG.AddNewCustomers
        Catch ex As Exception
            ctErrorBox(ex.Message & "in AddNewCustomers", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return 0
        End Try
    End Function

    Public Overrides Function CheckCustomer(accref As String) As Boolean
        Try
            Return SG.CheckCustomer(accref)
        Catch ex As Exception
            ctErrorBox(ex.Message & "in CheckCustomer", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try
    End Function

    Public Overrides Sub Disconnect()
        If SG IsNot Nothing Then
            SG.Disconnect()
        End If
        Me.Connected = False
        Me.CompanyName = ""
        SG = Nothing
    End Sub

    Public Overrides Function LogOnAccounts(User As String, Pwd As String) As String
        Try
            Select Case Me.Version
                Case 1
                    SG = New SG24
                Case 2
                    SG = New SG25
                Case 3
                    SG = New SG23
                Case 4
                    SG = New SG19
                Case 6
                    SG = New SG22
                Case 8
                    SG = New SG26
                Case 9
                    SG = New SG27
                Case 10
                    SG = New SG28
                Case 11
                    SG = New SG29
                Case 12
                    SG = New SG30
                Case 13
                    SG = New SG31
                Case 14
                    SG = New SG32
            End Select
            SG.szDataPath = Me.szDataPath
            SG.AggreeTerms = Me.AggreeTerms
            SG.FullVatCode = Me.FullVatCode
            SG.ZeroVatCode = Me.ZeroVatCode
            SG.DefTerms = Me.DefTerms
            SG.CountryCode = Me.CountryCode
            SG.PostingDate = Me.PostingDate
            SG.DescMode = Me.DescMode
            Dim ds As String
            ds = SG.LogOnAccounts(User, Pwd)
            Me.Connected = SG.Connected
            Me.CompanyName = SG.CompanyName
            Return ds
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LogOnAccounts", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""
        End Try
    End Function

    Public Overrides Function PostOneInvoice(Trial As Boolean, ByRef i As Invoice) As Integer
        If SG IsNot Nothing Then
            Return SG.PostOneInvoice(Trial, i)
        Else
            Return 0
        End If
    End Function
End Class
