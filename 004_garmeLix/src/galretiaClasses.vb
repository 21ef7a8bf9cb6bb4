' Holds the data types for companies, bulk email and combo box items, with BulkEmailer as the one
' class that does real work. BulkEmailer queues MailMessage objects in Mails and sends them in a
' single pass, either over SMTP or through an OfficeManager when UseMS365 is set. Its counters
' describe only the latest run. The combo item classes override ToString so that list controls
' display their Text, and galretiaCompany does the same with its name.
Imports telriNex
Imports nordaTec
Imports galretiaDBS
''' <summary>
''' A company record whose ToString returns CompanyName, so a list control bound to these objects
''' shows the name.
''' </summary>
Public Class galretiaCompany

    Public Property CompanyId As Integer
    Public Property CompanyName As String
    Public Property CompanyPath As String
    Public Property InvCounter As Integer
    Public Property CredCounter As Integer
    Public Property BatchCounter As Integer
    Public Property ctRules As String
    Public Property CtId As String
    Public Property LastEdit As Date
    Public Property DateCreated As Date
    Public Property ctStatus As Integer ' 0 = ACTIVE , 1 - WORK IN PROGRESS, 2 = TO BE DELETED , 3 = DELETED
    Public Property ctReason As String
    Public Property Score As Integer
    Public Property DescMode As Integer
    Public Overrides Function ToString() As String
        Return CompanyName
    End Function
    ''' <summary>
    ''' Numeric fields start at zero and strings start empty, never Nothing. Both timestamps take
    ''' the current local time, and the status takes the enum's active member.
    ''' </summary>
    Public Sub New()
        CompanyId = 0
        CompanyName = ""
        CompanyPath = ""
        InvCounter = 0
        CredCounter = 0
        BatchCounter = 0
        ctRules = ""
        CtId = ""
        LastEdit = Now
        DateCreated = Now
        ctStatus = En_ctStatus.En_Active
        ctReason = ""
        Score = 0
        DescMode = 0
    End Sub

End Class
''' <summary>
''' SendTheMails is the entry point for sending. It sets StartedCount and then picks the Microsoft
''' 365 path or the SMTP path.
''' </summary>
Public Class BulkEmailer

    Public Property EmailHost() As String = ""
    Public Property EmailPort() As String = ""
    Public Property EmailUserName() As String = ""
    Public Property EmailPassword() As String = ""
    Public Property DefFromAddress() As String = ""
    Public Property CopyToAddress() As String = ""
    Public Property NotSentCount As Integer = 0
    Public Property StartedCount As Integer = 0
    Public Property SentCount As Integer = 0
    Public Property Mails() As New List(Of Net.Mail.MailMessage)
    Public Property UseOurService As Boolean = False
    Public Property SharedMailbox As Boolean = False
    Public Property ReplyToName As String = ""
    Public Property UseMS365 As Boolean = False
    ''' <summary>
    ''' Set only by the constructor that takes an OfficeManager. SendUsingMSOffice calls through it,
    ''' so an instance meant for that path must be built with that constructor.
    ''' </summary>
    Private Man As OfficeManager = Nothing
    ''' <summary>
    ''' Returns 0 when Mails is Nothing instead of throwing.
    ''' </summary>
    Public ReadOnly Property MessageCount As Integer
        Get
            Dim Rv As Integer
            If Mails Is Nothing Then
                Rv = 0
            Else
                Rv = Mails.Count
            End If
            Return Rv
        End Get

    End Property
    Public Sub New(ByRef oMan As OfficeManager)
        Man = oMan
    End Sub
    ''' <summary>
    ''' The SMTP path: no Microsoft 365 manager.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Builds one message with the body as a single plain-text alternate view and From taken from
    ''' DefFromAddress, then queues it. Any exception, such as a malformed Addy or an empty
    ''' DefFromAddress rejected by MailAddress, is swallowed and nothing is queued. Callers can only
    ''' detect this through MessageCount.
    ''' </summary>
    Public Sub AddNewMail(ByRef Addy As String, bdy As String, sb As String, stnme As String, st As System.IO.MemoryStream)

        Try
            Dim M As New System.Net.Mail.MailMessage
            Dim recepent As New System.Net.Mail.MailAddress(Addy)

            Dim html As System.Net.Mail.AlternateView = System.Net.Mail.AlternateView.CreateAlternateViewFromString(bdy, Nothing, "text/plain")
            M.AlternateViews.Add(html)
            Dim fromAddress As New System.Net.Mail.MailAddress(DefFromAddress)
            M.From = fromAddress
            M.To.Add(recepent)
            M.Subject = sb
            ' The stream is attached as given, so it must stay open until the message is sent. An
            ' empty name falls back to info.pdf.
            If st IsNot Nothing Then
                ' Create a new attachment
                If stnme.Length < 1 Then
                    stnme = "info.pdf"
                End If
                Dim attachment As New System.Net.Mail.Attachment(st, stnme)
                M.Attachments.Add(attachment)
            End If
            Mails.Add(M)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Parses a comma-separated address string into a collection and appends each address that List
    ''' lacks, so repeated sends never duplicate CC or reply-to entries. For example, if List holds
    ''' a@x and Addresses is "a@x, b@x", only b@x is added. Malformed input throws to the caller.
    ''' </summary>
    Private Shared Sub AddMissing(List As System.Net.Mail.MailAddressCollection, Addresses As String)
        Dim Parsed As New System.Net.Mail.MailAddressCollection
        Parsed.Add(Addresses)
        For Each A As System.Net.Mail.MailAddress In Parsed
            If Not List.Contains(A) Then List.Add(A)
        Next
    End Sub
    ''' <summary>
    ''' Adds the copy and reply-to addresses, then hands the whole queue to the manager, as a shared
    ''' mailbox or as the signed-in sender. It then prunes Mails according to how many messages the
    ''' manager reports as sent.
    ''' </summary>
    Public Async Function SendUsingMSOffice(Optional SaveToSentItems As Boolean = True) As Task(Of Integer)
        Try
            Dim i As Integer
            Dim mc As Integer = MessageCount
            StartedCount = mc
            NotSentCount = 0
            Dim SentCount As Integer = 0
            ' The copy and reply-to addresses are added to every queued message that does not
            ' already have them.
            If Not String.IsNullOrEmpty(CopyToAddress) Then
                For i = Mails.Count - 1 To 0 Step -1
                    AddMissing(Mails(i).CC, CopyToAddress)
                Next
            End If
            If Not String.IsNullOrEmpty(DefFromAddress) Then
                For i = Mails.Count - 1 To 0 Step -1
                    AddMissing(Mails(i).ReplyToList, DefFromAddress)
                Next
            End If
            If SharedMailbox Then
                SentCount = CInt(Await Man.SendSharedEmails(Mails, SaveToSentItems, ReplyToName, DefFromAddress))
            Else
                SentCount = CInt(Await Man.SendEmails(Mails, SaveToSentItems))
            End If
            ' Mails is cleared when every message is reported sent. When the rest were each
            ' refused (the manager's FailedMail), only those stay queued; otherwise all stay.
            If SentCount = mc Then
                Mails.Clear()
            ElseIf Man.FailedMailCount = mc - SentCount Then
                Mails.RemoveAll(Function(m) Not Man.FailedMail.Contains(m))
            End If
            ' The Me qualifier is needed because the local SentCount hides the property.
            Me.SentCount = SentCount
            Return SentCount
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Async Function SendTheMails(Optional SaveToSentItems As Boolean = True) As Task(Of Integer)
        Dim Result As Integer = 0
        Dim smtpClient As System.Net.Mail.SmtpClient = Nothing
        Try


            Dim Snt As Integer

            Dim dig = MessageCount

            StartedCount = dig
            ' An empty queue returns 0 before any connection is made, with StartedCount already
            ' set to 0.
            If dig < 1 Then Return 0


            If UseMS365 Then
                Snt = Await SendUsingMSOffice(SaveToSentItems)
                ' NotSentCount is worked out here because SendUsingMSOffice resets it to 0.
                NotSentCount = StartedCount - Snt
                Return Snt
            End If
            ' An empty port defaults to 25. A non-numeric port throws at CInt, which is caught,
            ' and the method returns 0.
            If EmailPort = "" Then EmailPort = "25"
            smtpClient = New System.Net.Mail.SmtpClient(EmailHost, CInt(EmailPort))


            smtpClient.UseDefaultCredentials = False

            Dim credentials As New System.Net.NetworkCredential(EmailUserName, EmailPassword)
            smtpClient.Credentials = credentials

            ' Only this exact host name gets TLS and the STARTTLS target name. Every other host is
            ' contacted without SSL.
            If EmailHost = "smtp.office365.com" Then
                smtpClient.EnableSsl = True
                smtpClient.TargetName = "STARTTLS/smtp.office365.com"
            End If

            Dim fromAddress As New System.Net.Mail.MailAddress(DefFromAddress)

            ' The loop runs backwards so that removing the current message does not shift the
            ' indices still to be visited. As a result, the newest queued message is sent first.
            For i = Mails.Count - 1 To 0 Step -1

                If Mails(i).From Is Nothing Then

                    Mails(i).From = fromAddress

                End If
                If Not String.IsNullOrEmpty(CopyToAddress) Then
                    AddMissing(Mails(i).CC, CopyToAddress)
                End If
                ' Send is synchronous. If it throws, the loop stops and the failed message stays
                ' queued along with every message not yet reached. For example, with 4 queued and
                ' the third send failing, Result is 2 and NotSentCount is 2.
                smtpClient.Send(Mails(i))
                Mails.Remove(Mails(i))
                Result = Result + 1

            Next
            smtpClient.Dispose()
            NotSentCount = MessageCount

            SentCount = Result
            Return Result
        Catch ex As Exception
            If smtpClient IsNot Nothing Then smtpClient.Dispose()
            NotSentCount = MessageCount
            SentCount = Result
            Return Result
        End Try
    End Function
End Class
''' <summary>
''' An immutable holder for a stream, a MIME type and a content ID. It only keeps the stream
''' reference and never closes it.
''' </summary>
Public Class AttachementInfo
    Private stream_Renamed As IO.Stream
    Private mimeType_Renamed As String
    Private contentId_Renamed As String

    Public Sub New(ByVal stream As IO.Stream, ByVal mimeType As String, ByVal contentId As String)
        stream_Renamed = stream
        mimeType_Renamed = mimeType
        contentId_Renamed = contentId
    End Sub

    Public ReadOnly Property Stream() As IO.Stream
        Get
            Return stream_Renamed
        End Get
    End Property
    Public ReadOnly Property MimeType() As String
        Get
            Return mimeType_Renamed
        End Get
    End Property
    Public ReadOnly Property ContentId() As String
        Get
            Return contentId_Renamed
        End Get
    End Property
End Class
''' <summary>
''' A plain parameter bag. StartDate and FinishDate default to Nothing, which for Date means
''' Date.MinValue.
''' </summary>
Public Class AutoCriteria
    Public Property EmailAddress As String = ""
    Public Property UserId As Integer = 0
    Public Property RecId As Integer = 0
    Public Property StartDate As Date = Nothing
    Public Property FinishDate As Date = Nothing
    Public Property CboOpt1 As String = ""
    Public Property CboOpt2 As String = ""
    Public Property RepText As String = ""
    Public Property ThisReportIndex As Integer = 0

End Class
''' <summary>
''' A batch entry for a combo box. ToString returns Text, and Tag carries any extra object the
''' caller needs.
''' </summary>
Public Class cboBatchItem

    Public Property CompanyId As Integer
    Public Property Batch As Integer = 0
    Public Property Text As String = ""
    Public Property DateCreated As Date = Nothing
    Public Property Tag As Object = Nothing
    Public Property Counter As Integer = 0


    Public Overrides Function ToString() As String
        Return Text
    End Function

End Class
''' <summary>
''' A combo box entry that carries both string and integer values plus a date. The control displays
''' Text through ToString.
''' </summary>
Public Class cboValuItem
    Public Property Value As String = ""
    Public Property IntValue As Integer = 0
    Public Property Text As String = ""
    Public Property DateValue As Date = Nothing
    Public Property Tag As Object = Nothing
    Public Property ctIndex As Integer = 0
    Public Overrides Function ToString() As String
        Return Text
    End Function

End Class
