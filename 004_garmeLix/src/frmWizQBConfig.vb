' Runs a QuickBooks Online connection wizard. The connect button makes sure a QuickBooksConfig
' table exists, loads the QuickBooks configuration if it is missing and opens the authorisation
' address in the system browser. On the first page, Next then polls the database until settings
' whose ProjectToken matches the current project id appear. CompleteConnection then exchanges the
' stored code for tokens, connects to the company and saves the tokens back. Timer1_Tick offers
' the same poll-then-complete path and shares the Trying, ticker and NextTryTime fields with the
' Next handler.
Imports DevExpress.XtraEditors.Filtering.Templates
Imports Intuit.Ipp.Security
Imports System.Runtime.CompilerServices

Public Class frmWizQBConfig
    ''' <summary>
    ''' Set only when the wizard's Cancel button is clicked; it stays False if the form is closed
    ''' any other way.
    ''' </summary>
    Public UserCancelled As Boolean = False

    ''' <summary>
    ''' Filled with the realm of the connected company once CompleteConnection has downloaded
    ''' tokens; empty otherwise.
    ''' </summary>
    Public Property CompanyId As String = ""


    ''' <summary>
    ''' Earliest time Timer1_Tick will poll again; each failed timer poll moves it 5 seconds ahead,
    ''' and leaving page one sets it 5 seconds out.
    ''' </summary>
    Dim NextTryTime As Date = Now


    ''' <summary>
    ''' Shows the wizard modally, so the caller resumes only after the form closes; any exception is
    ''' reported in an error box rather than thrown.
    ''' </summary>
    Public Sub ShowQBSignUp()

        Try

            Me.ShowDialog()


        Catch ex As Exception
            ctErrorBox(ex.Message & " in ShowQBSignUp", MsgBoxStyle.ApplicationModal, "valroLia Error")

        End Try

    End Sub

    ''' <summary>
    ''' Builds the authorisation address from the shared qboConfig and the current project id. After
    ''' reporting an error it returns an empty string, which the connect button treats as failure.
    ''' </summary>
    Private Function GetQBURL() As String

        Try

            GetQBURL = New ctxQuickBooks(qboConfig) With {.ProjectId = CentralApp.ProjectId}.GetAuthURL()


        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetQBURL", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' True while CheckForSettingChange is awaiting the database, so a timer tick that lands during
    ''' that wait exits instead of starting an overlapping check.
    ''' </summary>
    Dim Trying As Boolean = False


    Private Sub WizardControl1_FinishClick(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles WizardControl1.FinishClick


    End Sub

    Private Sub WizardControl1_CancelClick(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles WizardControl1.CancelClick
        UserCancelled = True
    End Sub


    ''' <summary>
    ''' Returns an empty string on success, otherwise a message to show. QBSettings must already be
    ''' set by CheckForSettingChange, because the token download uses its LastCode and ProjectRealm.
    ''' </summary>
    Private Async Function CompleteConnection() As Task(Of String)

        Try
            If qboConfig Is Nothing Then
                If Not Await GetQBConfig(False) Then Return "Something went wrong getting the QuickBooks configuration - contact ixrolor"
            End If

            Dim qb As New ctxQuickBooks(qboConfig)
            If Await qb.DownloadProjectToken(Me.QBSettings.LastCode, Me.QBSettings.ProjectRealm) Then
                qb.PrepareForUse()
                Me.CompanyId = qb.ProjectRealm
                ' The company name doubles as a status: empty means the connection failed with the
                ' reason in qb.Oops, and the literal "retry" means authorisation should be tried
                ' again later.
                QBCompanyName = qb.ConnectToProjectCompany()

                If String.IsNullOrEmpty(QBCompanyName) Then
                    Return $"Error: {qb.Oops}"
                End If

                If QBCompanyName = "retry" Then
                    Return "Couldn't Authorise - please retry in a few minutes"
                End If


                ' The base URL and tokens are saved only after a real company name comes back, so
                ' a failed connect leaves the stored settings as they were.
                QBSettings.ProjectBaseUrl = qb.QBOConfig.CompanyURL
                QBSettings.ProjectRefreshToken = qb.ProjectRefreshToken
                QBSettings.ProjectToken = qb.ProjectToken
                Await SaveQBSettings(QBSettings)
                Return "" ' no error
            End If

            ' The token download failed; the message comes from qb.Oops.
            Return qb.Oops
        Catch ex As Exception
            Return ex.Message

        End Try


    End Function


    ''' <summary>
    ''' Creates the QuickBooksConfig table on first use, in which case there are no earlier
    ''' settings; otherwise it loads the existing settings into OldQBSettings. It returns False only
    ''' when an exception occurs, after showing it.
    ''' </summary>
    Private Async Function PrepareDB() As Task(Of Boolean)



        Try

            Dim sSql As String = ""
            Dim res As Integer

            If Not Await CentralApp.MyDataFactory.DoesTableExistAsync("QuickBooksConfig") Then
                sSql = "CREATE TABLE QuickBooksConfig ("
                ' ProjectRealm is the primary key, so the table holds at most one row per realm.
                sSql += " " & vbTab & "[ProjectRealm] [varchar](50) PRIMARY KEY,"
                sSql += " " & vbTab & "[ProjectBaseURL] [varchar](5000) NULL,"
                sSql += " " & vbTab & "[ProjectToken] [text] NULL,"
                sSql += " " & vbTab & "[ProjectRefreshToken] [text] NULL,"
                sSql += " " & vbTab & "[LastCode] [varchar](5000) NULL,"
                sSql += " " & vbTab & "[DateCreated] [datetime] NULL,"
                sSql += " " & vbTab & "[LastEdit] [datetime] NULL,"
                sSql += " " & vbTab & "[ctStaff] [varchar](50) NULL,"
                sSql += " " & vbTab & "[LastRefresh] [datetime] NULL"
                sSql += " )"

                res = Await CentralApp.MyDataFactory.ExecuteCommandSQLAsync(sSql)

                OldQBSettings = Nothing 'haven't got one

            Else

                OldQBSettings = Await GetQBSettingsFromDB("")
            End If

            Return True


        Catch ex As Exception
            ctErrorBox(ex.Message & " PrepareDBforQB", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Set once the authorisation page has been opened; it makes a second connect click only beep
    ''' and is required before Next leaves page one.
    ''' </summary>
    Dim TheyClickedTheButton As Boolean = False
    Private OldQBSettings As QuickBooksSettings = Nothing
    Dim QBSettings As QuickBooksSettings = Nothing
    Dim QBCompanyName As String = ""
    Private Async Sub btnQBConnect_Click(sender As Object, e As EventArgs) Handles btnQBConnect.Click

        Try

            If TheyClickedTheButton Then
                Beep()
                Exit Sub

            End If

            ' prepare the DB

            Dim DBResult As Boolean = Await PrepareDB()


            'get the qbsettings config 
            If qboConfig Is Nothing Then
                If Not Await GetQBConfig(False) Then
                    ctErrorBox("Something went wrong getting the QuickBooks configuration - contact ixrolor", MsgBoxStyle.ApplicationModal, "valroLia Error")
                    Exit Sub
                End If
            End If

            ' The configuration check runs before DBResult is tested, so a missing configuration
            ' stops the flow even when the table was prepared.
            If DBResult Then

                Dim URL As String = GetQBURL()
                If String.IsNullOrEmpty(URL) Then
                    ctMsgBox("Something went wrong getting the address for your QuickBooks Online - contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                    Me.Close()
                    Exit Sub
                End If


                Dim psi As New ProcessStartInfo(URL) With {.UseShellExecute = True}
                ' Mono's shell execute finds no handler for a URL: there the desktop's opener takes it.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then psi = New ProcessStartInfo("xdg-open", $"""{URL}""")
                Process.Start(psi)

                ' Set only after the browser is launched, so a failure before this point still
                ' lets the user click again.
                TheyClickedTheButton = True

            Else
                ctMsgBox("Something went wrong configuring your CTX for QuickBooks Online - contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                Me.Close()

            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in ConnectClick", MsgBoxStyle.ApplicationModal, "valroLia Error")

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a row for this project exists and its ProjectToken equals the project
    ''' id, ignoring case; that row then becomes QBSettings for CompleteConnection. Errors are shown
    ''' and count as False.
    ''' </summary>
    Private Async Function CheckForSettingChange() As Task(Of Boolean)
        Dim GotOne As Boolean = False

        Try

            Trying = True
            Dim NewQBSettings As QuickBooksSettings = Await GetNewQBSettingsFromDB(CentralApp.ProjectId)

            If NewQBSettings IsNot Nothing Then
                If NewQBSettings.ProjectToken.ToUpper = CentralApp.ProjectId.ToUpper Then
                    'means something has changed, hopefully we are in the new connection
                    QBSettings = NewQBSettings
                    GotOne = True
                Else
                    GotOne = False

                End If

            End If

            Return GotOne


        Catch ex As Exception
            ctErrorBox(ex.Message, MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        Finally
            ' Cleared in Finally so an exception cannot leave later timer ticks blocked.
            Trying = False
        End Try


    End Function
    Dim ticker As Integer = 0

    ''' <summary>
    ''' Timer-driven version of the page-one wait: ticks are ignored while a check runs or before
    ''' NextTryTime, giving at most four checks about 5 seconds apart before failure is shown.
    ''' </summary>
    Private Async Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Try

            If Trying Then Exit Sub
            If Now < NextTryTime Then Exit Sub


            ' ticker counts failed checks; values 0 to 3 allow a check, so after the fourth
            ' failure the next eligible tick reports failure.
            If ticker < 4 Then 'check it for 4 times before we throw in the towel

                If Await CheckForSettingChange() Then ' well we got a response, so get the process moving

                    Dim res As String = Await CompleteConnection()

                    If res = "" Then
                        lbSuccess.Text = $"Success - Connected to {QBCompanyName}"
                    Else
                        lbSuccess.Text = $"Something went wrong contact ixrolor - {vbCrLf}{res}"
                    End If
                    ' Stopping the timer and resetting ticker readies the form for another
                    ' attempt; the wizard is re-enabled because page one disabled it.
                    Timer1.Enabled = False
                    Trying = False
                    lbSuccess.Visible = True
                    prog.Visible = False
                    ticker = 0
                    WizardControl1.Enabled = True
                    Exit Sub
                Else
                    'so didn't get one, - it happens, so set up for the next try
                    ticker += 1
                    NextTryTime = Now.AddSeconds(5)
                End If
            Else 'we have done the 4 tries,
                WizardControl1.Enabled = True
                lbSuccess.Text = $"Failed to connect - try again later or contact ixrolor for advice"
                Timer1.Enabled = False
                Trying = False
                lbSuccess.Visible = True
                prog.Visible = False
                ticker = 0


            End If


        Catch ex As Exception
            ' Stops the timer so the same exception is not shown again on every tick.
            Timer1.Enabled = False
            Trying = False
            ctErrorBox(ex.Message & " in TimerTick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    ''' <summary>
    ''' Only page one has logic: Next is refused there until the connect button was used, then the
    ''' handler waits for the authorised settings and completes the connection in place.
    ''' </summary>
    Private Async Sub WizardControl1_NextClick(sender As Object, e As DevExpress.XtraWizard.WizardCommandButtonClickEventArgs) Handles WizardControl1.NextClick


        Try


            Select Case e.Page.Name

                Case "WizardPage1"

                    'check to make sure the button has been clicked
                    If Not TheyClickedTheButton Then
                        Beep()
                        ' Marking the event handled keeps the wizard on page one.
                        e.Handled = True
                        Exit Sub
                    End If

                    lbSuccess.Visible = False
                    prog.Visible = True
                    NextTryTime = Now.AddSeconds(5)
                    WizardControl1.Enabled = False ' stop them if they click finish to be patient

                    'first time round we need to wait just a short while so we aren't hammering 
                    Dim Origional As Boolean = False
                    ticker = 0

                    ' Checks up to six times, waiting 5 seconds after each of the first five
                    ' failures: failures raise ticker from 1 to 6, and the sixth exits before
                    ' waiting, so about 25 seconds pass before giving up.
                    Do Until Origional

                        Origional = Await CheckForSettingChange()

                        If Origional = False Then
                            ticker += 1
                            If ticker > 5 Then Exit Do

                            Await Task.Delay(5000)
                        End If
                    Loop

                    ' Same failure display as the timer path, with the wizard re-enabled so the
                    ' user can retry.
                    If Origional = False Then
                        WizardControl1.Enabled = True
                        lbSuccess.Text = $"Failed to connect - try again later or contact ixrolor for advice"
                        Trying = False
                        lbSuccess.Visible = True
                        prog.Visible = False
                        ticker = 0
                        Exit Sub
                    End If

                    ' Reached only after CheckForSettingChange returned True, so QBSettings holds
                    ' the matching row.
                    Dim res As String = Await CompleteConnection()


                    If res = "" Then
                        lbSuccess.Text = $"Success - Connected to {QBCompanyName}"
                    Else
                        lbSuccess.Text = $"Something went wrong contact ixrolor - {vbCrLf}{res}"
                    End If
                    Trying = False


                    lbSuccess.Visible = True
                    prog.Visible = False
                    ticker = 0
                    WizardControl1.Enabled = True


            End Select


        Catch ex As Exception
            ctErrorBox(ex.Message & " in PageChange", MsgBoxStyle.ApplicationModal, "valroLia Error")

        End Try

    End Sub

End Class
