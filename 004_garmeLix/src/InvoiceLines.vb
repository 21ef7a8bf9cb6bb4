''' <summary>
''' InvoiceLine is a flat record for one invoice line: amounts, accounting codes, external link ids,
''' status fields and customer or order details. Every property starts at a default, so a new
''' instance is usable before any value is set. Net, VAT, Gross and VATRate are stored
''' independently, and nothing here keeps them consistent. InvoiceLines only wraps a list of these
''' records.
''' </summary>
Public Class InvoiceLine
    Public Property ctLineType As String = ""

    Public Property LineId As Integer = 0
    Public Property InvoiceKey As Integer = 0
    Public Property LineType As Integer = 0
    Public Property Details As String = ""
    Public Property AccRef As String = ""
    Public Property InvoiceNumber As Integer = 0
    Public Property Net As Decimal = 0
    Public Property VAT As Decimal = 0
    Public Property Gross As Decimal = 0
    Public Property Quantity As Decimal = 1.0
    Public Property Nominal As String = ""
    Public Property Department As String = "0"
    Public Property Objective As String = ""
    Public Property Subjective As String = ""
    Public Property VATRate As Double = 0.00
    Public Property VATDesc As String = "0"
    Public Property ExternalLink1 As Integer = 0
    Public Property ExternalLink2 As Integer = 0
    Public Property ExternalLink3 As Integer = 0
    Public Property Ref As String = ""
    Public Property CompanyId As Integer = 0
    Public Property ctRules As String = ""
    Public Property ctIcon As Integer = 0
    Public Property CtId As String = ""
    ''' <summary>
    ''' Now is read each time an instance is constructed. LastEdit, DateCreated and LineDate
    ''' therefore hold that instance's creation time until they are assigned.
    ''' </summary>
    Public Property LastEdit As Date = Now
    Public Property DateCreated As Date = Now
    Public Property ctStatus As Integer = 0
    Public Property ctStaff As String = ""
    Public Property ctReason As String = ""
    Public Property Score As Integer = 0
    Public Property LineDate As Date = Now()
    Public Property LineIndex As Integer = 0

    Public Property CustName As String = ""
    Public Property InvoiceGroup As String = ""
    Public Property UserId As Integer = 0
    Public Property CompanyName As String = ""
    Public Property ThisIsNew As Boolean = True
    Public Property OrderNumber As String = ""
    Public Property CustomerOrderNumber As String = ""

End Class

Public Class InvoiceLines
    Public Property Lines As List(Of InvoiceLine) = Nothing


    Sub New()
        ' Replaces the Nothing initializer, so Lines is an empty, non-null list straight after
        ' construction.
        Lines = New List(Of InvoiceLine)
    End Sub


End Class
