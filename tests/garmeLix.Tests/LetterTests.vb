Imports System.Net.Http
Imports ctxCore.Models
Imports DevExpress.XtraBars
Imports DevExpress.XtraRichEdit
Imports Microsoft.Graph
Imports Microsoft.Kiota.Abstractions.Authentication
Imports nordaTec

''' <summary>
''' The letters window's own logic on a frmWriteRib made without its constructor (no window): the
''' document variables of a merge, the template paths, and the e-mails of a merge sent through
''' the web stand-in's SMTP listener (VALROLIA_TEST_WEB's port + 1, as the test command starts it)
''' and its Microsoft Graph.
''' </summary>
Public Class LetterTests

    ''' <summary>
    ''' Paths are appended straight to this value, so it ends in a slash; the SMTP listener is on
    ''' its port plus one.
    ''' </summary>
    Private Shared ReadOnly Web As String = Environment.GetEnvironmentVariable("VALROLIA_TEST_WEB")

    Private Shared Function Letters() As frmWriteRib
        ' The form gets a dataset with one InvoiceLines table: key 7 has nets of 10 and 20.5, and
        ' key 8 has 5. The document-variable handler reads from this dataset.
        Dim frm = NewForm(Of frmWriteRib)()
        Dim t As New DataTable("InvoiceLines")
        t.Columns.Add("InvoiceKey", GetType(Integer))
        t.Columns.Add("Net", GetType(Double))
        For Each r In {({7, 10.0}), ({7, 20.5}), ({8, 5.0})}
            t.Rows.Add(r(0), r(1))
        Next
        Dim ds As New DataSet
        ds.Tables.Add(t)
        SetF(frm, "v3DataSet", ds)
        Return frm
    End Function

    Private Shared Function Calc(frm As frmWriteRib, name As String, ParamArray args As String()) As CalculateDocumentVariableEventArgs
        Dim e As New CalculateDocumentVariableEventArgs(name, args)
        ' The handler is called directly with a Nothing sender. The arguments are, in order, the
        ' key value, the key column, the table, and the column to sum or read.
        Run(frm, "rtfResults_CalculateDocumentVariable", Nothing, e)
        Return e
    End Function

    <Fact>
    Public Sub DocVariables_SumCountAndReadTheKeysRows()
        Dim frm = Letters()
        ' For key 7's nets, the total is 10 + 20.5 = 30.5, there are two rows, the first is 10 and
        ' the last is 20.5.
        Assert.Equal(30.5, Calc(frm, "TOTAL", "7", "InvoiceKey", "InvoiceLines", "Net").Value)
        Assert.Equal(2, Calc(frm, "RECORDCOUNT", "7", "InvoiceKey", "InvoiceLines").Value)
        Assert.Equal(10.0, Calc(frm, "FIRSTVALUE", "7", "InvoiceKey", "InvoiceLines", "Net").Value)
        ' Names are matched regardless of case, so the lowercase name is still handled.
        Dim last = Calc(frm, "lastvalue", "7", "InvoiceKey", "InvoiceLines", "Net")
        Assert.True(last.Handled)
        Assert.Equal(20.5, last.Value)
    End Sub

    <Fact>
    Public Sub DocVariables_WithoutRowsGiveZeroOrEmpty_AndWithoutArgumentsAreNotHandled()
        Dim frm = Letters()
        ' With no rows for key 9, the total is the text "0" and the first value is "", while the
        ' count stays the number 0.
        Assert.Equal("0", Calc(frm, "TOTAL", "9", "InvoiceKey", "InvoiceLines", "Net").Value)
        Assert.Equal(0, Calc(frm, "RECORDCOUNT", "9", "InvoiceKey", "InvoiceLines").Value)
        Assert.Equal("", Calc(frm, "FIRSTVALUE", "9", "InvoiceKey", "InvoiceLines", "Net").Value)
        ' With no arguments, the handler leaves the event unhandled and the value Nothing.
        Dim bare = Calc(frm, "RECORDCOUNT")
        Assert.False(bare.Handled)
        Assert.Null(bare.Value)
    End Sub

    <Fact>
    Public Sub DocVariables_ParametersComeFromTheCriteria()
        Dim frm = Letters()
        ' RecId and UserId supply @ID and @UD.
        frm.RecId = 42
        frm.UserId = 5
        Dim sd As New BarEditItem With {.EditValue = New Date(2026, 3, 1, 14, 30, 0)}
        SetF(frm, "bedtpSD", sd)
        Assert.Equal("42", Calc(frm, "@ID").Value)
        Assert.Equal("5", Calc(frm, "@UD").Value)
        ' The start date is shown day first without its time; a first argument, as in the next
        ' line, is used as the format.
        Assert.Equal("01/03/2026", Calc(frm, "@SD").Value)
        Assert.Equal("2026-03", Calc(frm, "@SD", "yyyy-MM").Value)
        Assert.Equal("", Calc(frm, "@PP").Value)
        ' Not a parameter, not a table, not a sum: left to the document.
        Assert.False(Calc(frm, "Unknown").Handled)
    End Sub

    <Fact>
    Public Sub Templates_FilesAndFoldersOfTheDefinitionsAreLookedForInTheReportsFolder()
        ' A fresh folder under the temp path, removed with its contents in Finally.
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(dir, "Statements"))
        File.WriteAllText(Path.Combine(dir, "Invoice.docx"), "")
        Try
            Dim frm = Letters()
            SetF(frm, "TheReportsFolder", dir)
            Dim defs As New List(Of ctxReportDef) From {New ctxReportDef With {.ReportFileName = "Invoice.docx"}, New ctxReportDef With {.ReportFileName = "Statements"}}
            ' A definition's ReportFileName may name a file or a folder in the reports folder; the
            ' method returns True while each one exists and False once one is absent.
            Assert.True(CBool(Run(frm, "AreThereFilesMissing", defs)))
            defs.Add(New ctxReportDef With {.ReportFileName = "CustomerLetter.RTF"})
            Assert.False(CBool(Run(frm, "AreThereFilesMissing", defs)))

            SetF(frm, "SubReportDefs", New List(Of ctxReportDef) From {New ctxReportDef With {.ReportFileName = "Lines.rtf", .WorkingTableName = "InvoiceLines"}})
            ' The sub-report is found by its WorkingTableName, and its file name is joined to the
            ' reports folder with a backslash; an unknown table gives "".
            Assert.Equal(dir & "\Lines.rtf", Run(frm, "GetSubReportPathFromDef", "InvoiceLines"))
            Assert.Equal("", Run(frm, "GetSubReportPathFromDef", "Other"))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    Private Shared Function Mail(toAddress As String) As Net.Mail.MailMessage
        Dim m As New Net.Mail.MailMessage With {.Subject = "Timetable " & toAddress, .Body = "<p>Dear Ann</p>", .IsBodyHtml = True}
        ' Nothing leaves the message without a recipient, which is the message the Graph test
        ' expects to be refused.
        If toAddress IsNot Nothing Then m.To.Add(New Net.Mail.MailAddress(toAddress, "Ann Lee"))
        Return m
    End Function

    <Fact>
    Public Sub Emails_GoThroughSmtp_AndLeaveTheQueue()
        ' The port is given as text: the web address's port plus one.
        Dim bulk As New BulkEmailer With {.EmailHost = "127.0.0.1", .EmailPort = CStr(New Uri(Web).Port + 1),
            .DefFromAddress = "office@demo-transport.test", .EmailUserName = "office", .EmailPassword = "x"}
        bulk.Mails.Add(Mail("ann@example.org"))
        bulk.Mails.Add(Mail("bob@example.org"))
        ' Both messages go out, so 2 is returned and the queue is emptied, with none counted
        ' unsent.
        Assert.Equal(2, bulk.SendTheMails(False).Result)
        Assert.Equal(0, bulk.MessageCount)
        Assert.Equal(0, bulk.NotSentCount)
    End Sub

    <Fact>
    Public Sub Emails_GoThroughMicrosoft365_AndOneGraphRefusesIsCountedNotSent()
        Dim man As New OfficeManager(Nothing)
        ' A Graph client aimed at the web address's v1.0 path with a bearer token; it is placed in
        ' OfficeManager's GraphClient property by reflection.
        Dim client As New GraphServiceClient(New HttpClient(), New BaseBearerTokenAuthenticationProvider(New OfficeTokenProvider With {.OfficeToken = DemoToken()}), Web & "v1.0")
        GetType(OfficeManager).GetProperty("GraphClient").SetValue(man, client)
        ' Reading the user's name checks that the client reaches the service before any mail is
        ' sent.
        Assert.Equal("Demo User", man.GetUsersName().Result)
        Dim bulk As New BulkEmailer(man) With {.UseMS365 = True, .DefFromAddress = "office@demo-transport.test", .CopyToAddress = "copy@demo-transport.test"}
        bulk.Mails.Add(Mail("ann@example.org"))
        bulk.Mails.Add(Mail(Nothing))
        bulk.Mails.Add(Mail("bob@example.org"))
        ' Of the three messages, the one with no recipient is refused: 2 are sent and 1 is counted
        ' as not sent, both on the emailer and on the manager.
        Assert.Equal(2, bulk.SendTheMails(True).Result)
        Assert.Equal(1, bulk.NotSentCount)
        ' Only the refused message stays queued, so a second send does not repeat the others.
        Assert.Equal(1, bulk.MessageCount)
        Assert.Equal(1, man.FailedMailCount)

        ' Sent again, nothing goes out twice, and the queued message keeps one copy and one reply-to address.
        Assert.Equal(0, bulk.SendTheMails(True).Result)
        ' Mails(0) is the refused message, the only one left in the queue.
        Assert.Equal(1, bulk.Mails(0).CC.Count)
        Assert.Equal(1, bulk.Mails(0).ReplyToList.Count)
    End Sub

End Class
