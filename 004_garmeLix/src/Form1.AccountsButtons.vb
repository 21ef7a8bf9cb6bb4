' Drives the accounting-integration controls on the main form's ribbon. Two stage-based routines
' enable or disable the QuickBooks Online and Sage button sets so that only the next step in the
' workflow can be clicked, and an alert helper shows a single ribbon message. The Sage sign-in
' handler does four things in order: it checks the selected company and its data folder, collects
' credentials from a dialog, builds and configures a Sage object in the form-level field sg, and
' moves the Sage buttons to stage 1 only when the logon reply reads as a company name rather than
' an error. Sign-out disconnects, clears sg and returns the buttons to stage 0. The stage numbers
' are 0 initialise, 1 connected, 2 customers added, 3 trial posted (Sage only) and 4 posting.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports System.IO
Imports galretiaCloudStorage
Imports galretiaAccounts
Imports galretiaDBLib


Partial Public Class Form1
    Inherits RibbonForm

    ''' <summary>
    ''' Clears earlier ribbon messages first so only this one shows; happy=False (the default) gives
    ''' the warning icon and colour, True the info ones.
    ''' </summary>
    Private Sub DisplayAlert(msg As String, Optional happy As Boolean = False)
        Try
            RibbonControl1.Messages.Clear()
            ' Only two levels are used: 1 selects the warning style and 0 the info style.
            Dim level As Integer = 1
            If happy Then
                level = 0
            End If
            Dim ra As New DevExpress.XtraBars.Ribbon.RibbonMessageArgs With {
                    .Caption = "valroLia",
                    .Text = msg
                }
            If level = 1 Then
                ra.Icon = MessageBoxIcon.Warning
                ra.Color = CentralApp.GenProfile.WarningColor
            Else
                ra.Icon = MessageBoxIcon.Information
                ra.Color = CentralApp.GenProfile.InfoColor
            End If
            ' The message offers a single OK button.
            ra.Buttons = New DialogResult() {DialogResult.OK}
            RibbonControl1.ShowMessage(ra)
        Catch ex As Exception
            ' A failure while showing the ribbon message is routed to ctErrorBox, so the user
            ' still sees an error.
            Call ctErrorBox(ex.Message & " in DisplayAltert", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    ''' <summary>
    ''' Sets which QuickBooks Online buttons are usable for a stage. CompNme is used only by stage
    ''' 1, to label the group. There is no case for 3, so stage 3 or any other number only makes the
    ''' page visible and leaves the buttons as they were.
    ''' </summary>
    Private Sub ManageQBButtons(stage As Integer, Optional CompNme As String = "")
        Try
            ' The page is revealed the first time any stage is set, and it is never hidden here.
            If RibbonPage5.Visible = False Then
                RibbonPageGroup5.Text = "QuickBooks Online"
                RibbonPage5.Visible = True
            End If
            Select Case stage
                Case 0 ' initialise
                    RibbonPageGroup5.Text = "QuickBooks Online"
                    btnQBConnect.Enabled = True
                    btnQBCheckCustomers.Enabled = False
                    btnQBAddCustomers.Enabled = False
                    btnQBPostInvoices.Enabled = False
                    cboCompanies.Enabled = True
                    btnDisconnectQB.Enabled = False

                Case 1 ' connected
                    cboCompanies.Enabled = False
                    RibbonPageGroup5.Text = "QuickBooks Online - " & CompNme
                    btnQBConnect.Enabled = False
                    btnQBCheckCustomers.Enabled = True
                    btnQBAddCustomers.Enabled = False
                    btnQBPostInvoices.Enabled = False
                    btnDisconnectQB.Enabled = True
                ' Stage 2 keeps the group caption that stage 1 set, so the company name stays
                ' visible.
                Case 2 ' add customers
                    btnQBConnect.Enabled = False
                    btnQBCheckCustomers.Enabled = False
                    btnQBAddCustomers.Enabled = False
                    btnQBPostInvoices.Enabled = True
                    cboCompanies.Enabled = False
                    btnDisconnectQB.Enabled = True
                ' During posting every button except disconnect is disabled, so no other step can
                ' be started from the ribbon.
                Case 4 ' Posting Invoices!
                    btnQBConnect.Enabled = False
                    btnQBCheckCustomers.Enabled = False
                    btnQBAddCustomers.Enabled = False
                    btnQBPostInvoices.Enabled = False
                    cboCompanies.Enabled = False
                    btnDisconnectQB.Enabled = True
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sage counterpart of the QuickBooks routine. The extra stage 3 is the only stage that enables
    ''' invoice posting, so real posting opens only after a trial post. Stage 2 does not touch
    ''' cboCompanies and leaves it as stage 1 set it.
    ''' </summary>
    Private Sub ManageSageButtons(stage As Integer, Optional CompNme As String = "")
        Try
            If RibbonPage4.Visible = False Then
                RibbonPageGroup4.Text = "Sage Accounts"
                RibbonPage4.Visible = True
            End If
            Select Case stage
                Case 0 ' initialise
                    RibbonPageGroup4.Text = "Sage Accounts"
                    btnSignIntoSage.Enabled = True
                    btnSignOutOfSage.Enabled = False
                    btnCheckCustomersSage.Enabled = False
                    btnAddCustomersSage.Enabled = False
                    btnTrialPostSage.Enabled = False
                    btnPostInvoicesSage.Enabled = False
                    cboCompanies.Enabled = True
                Case 1 ' connected
                    cboCompanies.Enabled = False
                    RibbonPageGroup4.Text = "Sage Accounts - " & CompNme
                    btnSignIntoSage.Enabled = False
                    btnSignOutOfSage.Enabled = True
                    btnCheckCustomersSage.Enabled = True
                    btnAddCustomersSage.Enabled = False
                    btnTrialPostSage.Enabled = False
                    btnPostInvoicesSage.Enabled = False
                Case 2 ' add customers
                    btnSignIntoSage.Enabled = False
                    btnSignOutOfSage.Enabled = True
                    btnCheckCustomersSage.Enabled = False
                    btnAddCustomersSage.Enabled = False
                    btnTrialPostSage.Enabled = True
                    btnPostInvoicesSage.Enabled = False
                ' Trial post stays enabled after a trial, so it can be run again before the real
                ' post.
                Case 3 '  Did Trial Post
                    btnSignIntoSage.Enabled = False
                    btnSignOutOfSage.Enabled = True
                    btnCheckCustomersSage.Enabled = False
                    btnAddCustomersSage.Enabled = False
                    btnTrialPostSage.Enabled = True
                    btnPostInvoicesSage.Enabled = True
                Case 4 ' Posting Invoices!
                    btnSignIntoSage.Enabled = False
                    btnSignOutOfSage.Enabled = True
                    btnCheckCustomersSage.Enabled = False
                    btnAddCustomersSage.Enabled = False
                    btnTrialPostSage.Enabled = False
                    btnPostInvoicesSage.Enabled = False
            End Select
        Catch ex As Exception

        End Try
    End Sub


    Private Sub btnSignIntoSage_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnSignIntoSage.ItemClick
        Try
            ' If a session is already connected, the click only beeps, so a second logon is never
            ' attempted on top of it.
            If sg IsNot Nothing Then
                If sg.Connected = True Then
                    Beep()
                    Exit Sub
                End If
            End If

            ' EditValue is expected to hold a galretiaCompany; when no company is selected it is
            ' Nothing, which is caught on the next check.
            Dim sc As galretiaCompany = cboCompanies.EditValue

            If sc Is Nothing Then
                Call ctMsgBox("You must select a valid company", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            ' SagePath is stored only once the company folder is confirmed to exist; it is handed
            ' to the Sage object as szDataPath below.
            If Directory.Exists(sc.CompanyPath) = True Then
                SagePath = sc.CompanyPath
            Else
                Call ctMsgBox("The Sage path does not exist for this company " & vbCrLf & sc.CompanyPath, MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If

            Dim SagerId As String
            Dim Spwd As String
            ' The Using block disposes the dialog on every exit path, including the early Exit Sub
            ' validations.
            Using af As New frmAccountsSignIn
            ' Any dialog result other than Cancel is treated as confirmation.
            If af.ShowDialog <> DialogResult.Cancel Then
                SagerId = af.UserName
                Spwd = af.UserPassword
                If String.IsNullOrWhiteSpace(SagerId) Then
                    Call ctMsgBox("You must enter a valid Sage User Name", MsgBoxStyle.ApplicationModal, "valroLia")
                    Exit Sub
                End If
                If String.IsNullOrWhiteSpace(Spwd) Then
                    Call ctMsgBox("You must enter a valid Sage Password", MsgBoxStyle.ApplicationModal, "valroLia")
                    Exit Sub
                End If

                ' A new Sage object replaces whatever sg held and is fully configured before logon
                ' is called.
                sg = New Sage
                sg.AggreeTerms = True
                sg.FullVatCode = "0"
                sg.ZeroVatCode = "0"
                ' The QuickBooks net terms setting is shared with Sage; when it is blank, "30
                ' Days" is used.
                If String.IsNullOrWhiteSpace(InvSettings.QBNetTerms) Then
                    sg.DefTerms = "30 Days"
                Else
                    sg.DefTerms = InvSettings.QBNetTerms
                End If
                sg.CountryCode = "GB"
                ' CDate throws if the posting date editor is empty or not a date, and the outer
                ' handler reports that error.
                sg.PostingDate = CDate(bePostingDate.EditValue)

                sg.Version = InvSettings.AccountsApplication
                sg.szDataPath = SagePath
                sg.ActiveCompanyId = sc.CompanyId
                sg.DescMode = sc.DescMode
                sg.UseLinkedAccRef = UseLinkRef

                ' The reply text decides the outcome. A blank reply, the "already in use" reply,
                ' or any reply containing "invalid" resets to stage 0. Any other text is taken as
                ' the company name: a reply such as "Invalid password" goes to stage 0, while a
                ' plain name becomes the caption at stage 1.
                Dim s = sg.LogOnAccounts(SagerId, Spwd)
                If String.IsNullOrWhiteSpace(s) Then
                    ManageSageButtons(0)
                ElseIf s.ToLower = "username is already in use" Then
                    Call ctMsgBox("Your account is already logged into Sage, log out and try again", MsgBoxStyle.ApplicationModal, "valroLia")
                    ManageSageButtons(0)
                Else
                    If s.ToLower.Contains("invalid") Then
                        ManageSageButtons(0)
                    Else
                        ManageSageButtons(1, s)
                    End If
                End If
            Else
                ' When the dialog is cancelled, an existing connected session is disconnected and
                ' cleared, and the buttons are reset.
                If sg IsNot Nothing Then
                    If sg.Connected = True Then
                        sg.Disconnect()
                        sg = Nothing
                        ManageSageButtons(0)
                    End If
                End If
            End If
            End Using
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in SageSignIn", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when there is no session or it is not connected. Otherwise it disconnects,
    ''' drops the object, resets the buttons to stage 0 and confirms with an info-style alert.
    ''' </summary>
    Private Sub btnSignOutOfSage_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnSignOutOfSage.ItemClick
        Try
            If sg IsNot Nothing Then
                If sg.Connected = True Then
                    sg.Disconnect()
                    sg = Nothing
                    ManageSageButtons(0)
                    Call DisplayAlert("Signed out", True)
                End If
            End If
        Catch ex As Exception
            Call ctErrorBox(ex.Message & " in SignOutOfSageClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub



End Class
