' Invoicing settings held as plain defaulted properties. The company list starts as Nothing until
' assigned.
Imports ctxCore

Public Class InvoiceSettings
    Public Property AccountsApplication As Integer = 0
    Public Property LastDayOfMonth As Integer = 0
    Public Property Companies As ComponentModel.BindingList(Of ctxCompany) = Nothing
    Public Property CombineLines As Boolean = False
    Public Property QBNetTerms As String = "Net 30"
    End Class
