' Handles several Form1 events: it colours invoice-line cells that fail validation, reacts to menu
' and split-panel changes, stores user preferences (grid colours and auto sign-in), and connects
' the selected company to QuickBooks Online. The colour editors write the shared colour fields
' that GridView3_RowCellStyle reads, then refresh the grids so the new colours are painted. The
' connect path loads stored tokens for a company, builds a ctxQuickBooks and calls
' ConnectToProjectCompany. A "retry" result leads to one token refresh, a save of the new tokens
' and one more attempt; if the refresh fails, ConnectWithWizard runs the sign-up wizard and tries
' again with the settings it produces.
Imports DevExpress.Utils
Imports System.Configuration
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraSplashScreen
Imports ctxCompanyDB
Imports Intuit.Ipp.Data
Imports ctxCore
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.DataService
Imports ctxCore.CtxModels
Imports ctxCore.Models

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm
    ' Core variables -----------------------------------------------------------------------

#Region "Grid Control"

    ''' <summary>
    ''' Runs for each cell as it is painted. It only sets a background colour for invalid cells;
    ''' valid cells keep the default appearance.
    ''' </summary>
    Private Sub GridView3_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridView3.RowCellStyle
        Try
            ' For Oops and QuickBooksOL, a line is only flagged when its Details are empty. Every
            ' other accounts application also needs a Nominal code and a numeric Department.
            Select Case InvSettings.AccountsApplication
                Case AppType.Oops
                    Select Case e.Column.FieldName
                        Case "Details"
                            ' GetDataSourceRowIndex turns the visible row handle into an index in
                            ' ActiveInvoice.Lines, so the check stays on the right line after the
                            ' grid is sorted or filtered.
                            If String.IsNullOrWhiteSpace(ActiveInvoice.Lines(GridView3.GetDataSourceRowIndex(e.RowHandle)).Details) Then
                                If CentralApp.IsDarkMode Then
                                    e.Appearance.BackColor = InvalidInvColor
                                Else
                                    e.Appearance.BackColor = InvalidInvColor
                                End If
                            End If
                    End Select
                Case AppType.QuickBooksOL
                    Select Case e.Column.FieldName
                        Case "Details"
                            If String.IsNullOrWhiteSpace(ActiveInvoice.Lines(GridView3.GetDataSourceRowIndex(e.RowHandle)).Details) Then
                                If CentralApp.IsDarkMode Then
                                    e.Appearance.BackColor = InvalidInvColor
                                Else
                                    e.Appearance.BackColor = InvalidInvColor
                                End If
                            End If
                    End Select
                Case Else
                    Select Case e.Column.FieldName
                        Case "Details"
                            If String.IsNullOrWhiteSpace(ActiveInvoice.Lines(GridView3.GetDataSourceRowIndex(e.RowHandle)).Details) Then
                                If CentralApp.IsDarkMode Then
                                    e.Appearance.BackColor = InvalidInvColor
                                Else
                                    e.Appearance.BackColor = InvalidInvColor
                                End If
                            End If
                        ' Nominal is only checked for accounts applications other than Oops and
                        ' QuickBooksOL, so those two never flag this column.
                        Case "Nominal"
                            If String.IsNullOrWhiteSpace(ActiveInvoice.Lines(GridView3.GetDataSourceRowIndex(e.RowHandle)).Nominal) Then
                                If CentralApp.IsDarkMode Then
                                    e.Appearance.BackColor = InvalidInvColor
                                Else
                                    e.Appearance.BackColor = InvalidInvColor
                                End If
                            End If
                        Case "Department"
                            ' IsNumeric rejects empty or alphabetic values. For example, "12"
                            ' passes and "Sales" is flagged, so only a department given as a
                            ' number counts as valid.
                            If Not IsNumeric(ActiveInvoice.Lines(GridView3.GetDataSourceRowIndex(e.RowHandle)).Department) Then
                                If CentralApp.IsDarkMode Then
                                    e.Appearance.BackColor = InvalidInvColor
                                Else
                                    e.Appearance.BackColor = InvalidInvColor
                                End If
                            End If
                    End Select
            End Select

        Catch ex As Exception

        End Try

    End Sub

    Private Sub cboOptMenu_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboOptMenu.SelectedIndexChanged
        Try
            Dim thecombo As DevExpress.XtraEditors.ComboBoxEdit
            thecombo = DirectCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
            ' The selected item's Tag is read late-bound and becomes the current definition.
            ' SetCriteria runs afterwards, so it works with the new selection.
            CurrentDefv3 = thecombo.EditValue.Tag
            SetCriteria()
        Catch ex As Exception
            ctErrorBox(ex.Message & "In SelecReportChange", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


#Region "legacy customisation code"

    Private Sub SplitContainerControl1_SplitGroupPanelCollapsed(sender As Object, e As SplitGroupPanelCollapsedEventArgs) Handles SplitContainerControl1.SplitGroupPanelCollapsed
        Try
            ' Keeps RibbonPageGroup3 visible only while the panel is expanded, so its commands are
            ' hidden whenever the panel they act on is collapsed.
            If e.Collapsed Then
                RibbonPageGroup3.Visible = False
            Else
                RibbonPageGroup3.Visible = True
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region
#End Region
#Region "Rib and BackStage"
#Region "Ribbon bar Strip Items"
    Private Sub btnPrivacy_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnPrivacy.ItemClick
        Try
            Dim psi = New ProcessStartInfo("https://ixrolor.example/privacy")
            psi.UseShellExecute = True
            ' Under Mono on Linux, xdg-open is given the URL.
            If Environment.OSVersion.Platform = PlatformID.Unix Then psi = New ProcessStartInfo("xdg-open", psi.FileName)
            ' Process.Start with UseShellExecute opens the address in the default browser. Any
            ' failure is reported in an error box.
            Process.Start(psi)
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ShowPrivacyClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub


    Private Sub btnAutoSignIn_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnAutoSignIn.ItemClick
        Try
            ' AllowSilentLogIn uses 1 for allowed and any value above 1 for disabled. Each branch
            ' offers the opposite state: a stored 2 offers to allow (set 1), and a stored 1 offers
            ' to disable (set 2).
            If My.Settings.AllowSilentLogIn > 1 Then ' DISabled
                ' A user setting of "no" for SignInAuto blocks re-enabling, whatever the case of
                ' the stored text. Disabling is never blocked, because this check only guards the
                ' enable branch.
                If CentralApp.Manager.GetUserSettingValue(ctxConstants.ctxUserSettingTypes.SignInAuto).ToLower = "no" Then
                    ctMsgBox("This setting is managed by your administrator", MsgBoxStyle.ApplicationModal, "valroLia")
                    Exit Sub
                End If
                If ctMsgBox("Are you sure you wish to ALLOW auto sign in on this machine ?", MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                    My.Settings.AllowSilentLogIn = 1
                    ' The new value is saved right away, so the choice lasts on this machine even
                    ' if the application ends abnormally.
                    My.Settings.Save()
                End If

            Else 'enabled
                If ctMsgBox("Are you sure you wish to DISABLE auto sign in on this machine ?", MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                    My.Settings.AllowSilentLogIn = 2
                    My.Settings.Save()
                End If
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in AutoSignInClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

#End Region

#Region "Colour Editors"
    Private Sub beColCancInv_EditValueChanged(sender As Object, e As EventArgs) Handles beColCancInv.EditValueChanged
        ' The chosen colour goes into the shared field that the row styling reads, and into
        ' My.Settings so it can be restored later.
        CanceledInvColor = beColCancInv.EditValue
        My.Settings.CancColor = CanceledInvColor
        ' RefreshData makes the grid repaint, so the style handlers draw the existing rows in the
        ' new colour.
        GridView1.RefreshData()
        ' GridView3 is only refreshed while its panel is expanded. When collapsed, it picks up the
        ' current field value the next time it is painted.
        If SplitContainerControl1.IsPanelCollapsed = False Then
            GridView3.RefreshData()
        End If
    End Sub
    Private Sub beColInvalidInv_EditValueChanged(sender As Object, e As EventArgs) Handles beColInvalidInv.EditValueChanged
        InvalidInvColor = beColInvalidInv.EditValue
        My.Settings.InvalidColor = InvalidInvColor
        GridView1.RefreshData()
        If SplitContainerControl1.IsPanelCollapsed = False Then
            GridView3.RefreshData()
        End If
    End Sub

    Private Sub beColPosted_EditValueChanged(sender As Object, e As EventArgs) Handles beColPosted.EditValueChanged
        PostedInvColor = beColPosted.EditValue
        My.Settings.PostColor = PostedInvColor
        ' Only GridView1 is refreshed here, unlike the other colour editors, which also refresh
        ' GridView3.
        GridView1.RefreshData()
    End Sub

    Private Sub beColWarnText_EditValueChanged(sender As Object, e As EventArgs) Handles beColWarnText.EditValueChanged
        WarningTextColor = beColWarnText.EditValue
        My.Settings.WarningTextColor = WarningTextColor
        GridView1.RefreshData()
        If SplitContainerControl1.IsPanelCollapsed = False Then
            GridView3.RefreshData()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns True only when the wizard finished, stored settings with a refresh token were found,
    ''' and a connection gave a result that is neither empty nor "retry". Every other outcome,
    ''' including an exception, returns False. Error messages for configuration loading and
    ''' exceptions are shown here; other failures are left to the caller to report.
    ''' </summary>
    Private Async Function ConnectWithWizard(theCompany As ctxCompany) As Task(Of Boolean)
        Try
            Dim ThisWiz As New frmWizQBConfig
            ThisWiz.ShowQBSignUp()

            ' A cancelled wizard ends the attempt before any database or network call.
            If ThisWiz.UserCancelled Then
                Return False
            End If
            'We have provided the signup information successfully so we can try again now.
            Dim theQBSettings As QuickBooksSettings = Await GetQBSettingsFromDB(ThisWiz.CompanyId)
            If theQBSettings IsNot Nothing AndAlso Not String.IsNullOrEmpty(theQBSettings.ProjectRefreshToken) Then ' We have everything we need from the database
                ' qboConfig is loaded on first use and then reused. Connecting without it is not
                ' attempted.
                If qboConfig Is Nothing Then
                    If Not Await GetQBConfig(False) Then
                        ctErrorBox("Something went wrong getting the QuickBooks configuration - contact ixrolor", MsgBoxStyle.ApplicationModal, "valroLia Error")
                        Return False
                    End If

                End If
                ' Each attempt builds a new ctxQuickBooks from the stored realm and tokens,
                ' replacing any earlier instance in ctxQB.
                ctxQB = New ctxQuickBooks(qboConfig)
                ctxQB.ActiveCompanyId = theCompany.CompanyId
                ctxQB.ProjectRealm = theQBSettings.ProjectRealm
                ctxQB.ProjectRefreshToken = theQBSettings.ProjectRefreshToken
                ctxQB.ProjectToken = theQBSettings.ProjectToken
                ctxQB.ProjectId = CentralApp.ProjectId
                ctxQB.LastCode = theQBSettings.LastCode
                ctxQB.DefTermsName = InvSettings.QBNetTerms
                ' PrepareForUse must succeed before ConnectToProjectCompany is called. A False
                ' result ends the attempt.
                If ctxQB.PrepareForUse Then
                    Dim stat = ctxQB.ConnectToProjectCompany()
                    ' "retry" means the stored tokens were not accepted. The tokens are refreshed
                    ' once and then saved before reconnecting, so the new tokens are kept even if
                    ' the second attempt fails.
                    If stat = "retry" Then
                        If Await ctxQB.RefreshTokens Then
                            Await SaveQBSettings(New QuickBooksSettings With {.ProjectRealm = ctxQB.ProjectRealm, .ProjectBaseUrl = qboConfig.CompanyURL,
                                                 .ProjectToken = ctxQB.ProjectToken, .ProjectRefreshToken = ctxQB.ProjectRefreshToken})
                            ctxQB.PrepareForUse()
                            stat = ctxQB.ConnectToProjectCompany()
                            If String.IsNullOrEmpty(stat) Then
                                Return False
                            End If
                            ' Only one refresh is made, so a second "retry" counts as failure and
                            ' does not loop.
                            If stat = "retry" Then
                                Return False
                            End If
                        Else

                            Return False
                        End If

                    End If
                    ' A result that is not empty (and not "retry") counts as signed in. That
                    ' string is passed to ManageQBButtons as the connected label.
                    If Not String.IsNullOrEmpty(stat) Then
                        'We are signed in
                        ManageQBButtons(1, stat)
                        Return True
                    Else
                        Return False
                    End If

                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in ConnectWithWizard", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try
    End Function
    Private Async Sub btnQBConnect_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnQBConnect.ItemClick

        Try
            ' The configuration is loaded before anything else. If it cannot be loaded, the
            ' handler stops before the button is disabled.
            If qboConfig Is Nothing Then
                If Not Await GetQBConfig(False) Then
                    ctErrorBox("Something went wrong getting the QuickBooks configuration - contact ixrolor", MsgBoxStyle.ApplicationModal, "valroLia Error")
                    Exit Sub
                End If
            End If
            ' Nothing shown here turns the button back on. That is left to ManageQBButtons or
            ' other form code.
            btnQBConnect.Enabled = False ' Don't allow it again until finished
            Dim selectedCompany As ctxCompany = cboCompanies.EditValue
            If selectedCompany Is Nothing Then
                ctMsgBox("You must select a valid company", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
            If ctxQB IsNot Nothing Then
                If ctxQB.Connected Then
                    ' An existing live connection to the same company is reused without reading
                    ' tokens again. A connection to another company is dropped, so a new one is
                    ' built below.
                    If ctxQB.ActiveCompanyId = selectedCompany.CompanyId Then '  present is fine
                        ManageQBButtons(1, ctxQB.CompanyName)
                        DisplayAlert("Signed in successfully", True)
                        Exit Sub
                    Else
                        ctxQB = Nothing
                    End If
                End If

            End If
            ' ShowBusy(False) in Finally ends the busy state on every exit path, including each
            ' Exit Sub and any exception.
            ShowBusy(True)
            ' Resets the QuickBooks buttons to the not-connected state before trying, so a failed
            ' attempt doesn't leave the previous company shown as connected.
            ManageQBButtons(0, "")
            ' Settings are looked up by the company path here, while the wizard path looks them up
            ' by the company id the wizard returns.
            Dim theQBSettings As QuickBooksSettings = Await GetQBSettingsFromDB(selectedCompany.CompanyPath)
            If theQBSettings IsNot Nothing AndAlso Not String.IsNullOrEmpty(theQBSettings.ProjectRefreshToken) Then ' We have everything we need from the database
                ctxQB = New ctxQuickBooks(qboConfig)
                ctxQB.ActiveCompanyId = selectedCompany.CompanyId
                ctxQB.ProjectRealm = theQBSettings.ProjectRealm
                ctxQB.ProjectRefreshToken = theQBSettings.ProjectRefreshToken
                ctxQB.ProjectToken = theQBSettings.ProjectToken
                ctxQB.ProjectId = CentralApp.ProjectId
                ctxQB.DefTermsName = InvSettings.QBNetTerms
                ctxQB.LastCode = theQBSettings.LastCode
                If ctxQB.PrepareForUse Then
                    Dim stat = ctxQB.ConnectToProjectCompany()
                    If stat = "retry" Then
                        ' A failed refresh falls back to the sign-up wizard. If the wizard
                        ' connects, it has already set the buttons, so this handler exits without
                        ' showing its own alert.
                        If Await ctxQB.RefreshTokens Then
                            Await SaveQBSettings(New QuickBooksSettings With {.ProjectRealm = ctxQB.ProjectRealm, .ProjectBaseUrl = qboConfig.CompanyURL,
                                                 .ProjectToken = ctxQB.ProjectToken, .ProjectRefreshToken = ctxQB.ProjectRefreshToken})
                            ctxQB.PrepareForUse()
                            stat = ctxQB.ConnectToProjectCompany()
                            If String.IsNullOrEmpty(stat) Then
                                ' ctxQB.Oops is added to the message so the reason reported by the
                                ' connection object is shown to the user.
                                ctMsgBox("Couldn't configure your connection, contact ixrolor for advice" & vbCrLf & ctxQB.Oops, MsgBoxStyle.ApplicationModal, "valroLia")

                                Exit Sub
                            End If
                            If stat = "retry" Then
                                ctMsgBox("Couldn't configure your connection, contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")

                                Exit Sub
                            End If
                        Else
                            If Await ConnectWithWizard(selectedCompany) Then
                                Exit Sub
                            Else
                                ctMsgBox("Couldn't configure your connection, contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                                Exit Sub
                            End If
                        End If

                    End If
                    If Not String.IsNullOrEmpty(stat) Then
                        'We are signed in
                        ManageQBButtons(1, stat)
                        DisplayAlert("Signed in successfully", True)
                    Else
                        ctMsgBox("Couldn't configure your connection, contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                        Exit Sub
                    End If

                Else
                    ctMsgBox("Couldn't configure your connection, contact ixrolor for advice", MsgBoxStyle.ApplicationModal, "valroLia")
                    Exit Sub
                End If

            Else
                ' Reached when no settings or no refresh token are stored for the selected
                ' company, so no connection is attempted.
                ctMsgBox("Your QuickBooks Online connection isn't configured properly ", MsgBoxStyle.ApplicationModal, "valroLia")
                Exit Sub
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in QBConnectClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ShowBusy(False)
        End Try
    End Sub


#End Region

End Class
