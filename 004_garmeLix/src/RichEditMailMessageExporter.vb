Imports System.Net.Mail
Imports System.Net.Mime

''' <summary>
''' Puts a RichEdit document into a MailMessage as its HTML body, as an HTML alternate view so
''' the caller can add a plain-text view beside it.
''' </summary>
Public Class RichEditMailMessageExporter
    Protected ReadOnly Control As DevExpress.XtraRichEdit.RichEditControl
    Protected ReadOnly Message As MailMessage

    Public Sub New(control As DevExpress.XtraRichEdit.RichEditControl, message As MailMessage)
        Me.Control = control
        Me.Message = message
    End Sub

    Public Overridable Sub Export()
        Dim html As String = Control.HtmlText
        Message.AlternateViews.Add(AlternateView.CreateAlternateViewFromString(html, System.Text.Encoding.UTF8, MediaTypeNames.Text.Html))
        Message.IsBodyHtml = True
    End Sub
End Class

''' <summary>
''' The Microsoft 365 path: Graph sends the message body itself, so the HTML goes into Body.
''' </summary>
Public Class RichEditMailMessageExporter365
    Inherits RichEditMailMessageExporter

    Public Sub New(control As DevExpress.XtraRichEdit.RichEditControl, message As MailMessage)
        MyBase.New(control, message)
    End Sub

    Public Overrides Sub Export()
        Message.Body = Control.HtmlText
        Message.IsBodyHtml = True
    End Sub
End Class
