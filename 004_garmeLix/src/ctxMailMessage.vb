''' <summary>
''' One merged e-mail held for review before it is sent. Body is the message's RTF text.
''' </summary>
Public Class ctxMailMessage
    Public Property From As String = ""
    Public Property Address As String = ""
    Public Property DisplayName As String = ""
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public Property Sent As Boolean = False
End Class
