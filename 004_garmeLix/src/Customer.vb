''' <summary>
''' Holds one customer account's details as plain read-write properties, with no logic or validation
''' of its own. Every text property starts as an empty string rather than Nothing, and each integer
''' property starts at zero. A new instance can therefore be read field by field without null checks
''' before anything is assigned.
''' </summary>
Public Class Customer
    Public Property AccRef As String = ""
    Public Property AccName As String = ""
    Public Property ContactName As String = ""
    Public Property PostAddress As String = ""
    Public Property Address1 As String = ""
    Public Property Address2 As String = ""
    Public Property Address3 As String = ""
    Public Property Address4 As String = ""
    Public Property Address5 As String = ""
    Public Property Telephone As String = ""
    Public Property Email As String = ""
    Public Property Mobile As String = ""
    Public Property Fax As String = ""
    Public Property PostCode As String = ""
    Public Property PersonId As Integer = 0
    Public Property PlaceId As Integer = 0
    Public Property DefDept As String = ""
    Public Property DefNominal As String = ""
    Public Property CompanyId As Integer = 0
    Public Property SyncStatus As Integer = 0
    Public Property ctStatus As Integer = 0
    Public Property LinkedRef As String = ""
    Public Property Title As String = ""
    Public Property Forename As String = ""
    Public Property Surname As String = ""
End Class
