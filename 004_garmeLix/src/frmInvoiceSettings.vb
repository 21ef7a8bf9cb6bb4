' Implements a modal dialog for editing invoice settings: which accounts application invoices go
' to, the default posting date, line combining, QuickBooks payment terms and per-machine display
' options. The constructor fills the combo boxes and loads the display options from My.Settings,
' then ShowSettings copies a caller's InvoiceSettings into the controls and opens the dialog. OK
' writes the controls back into that same object, to My.Settings and to the system settings store
' before closing. The QuickBooks connect and disconnect buttons are toggled by index 5 of the
' accounts combo, which is the QuickBooks Online entry.
Imports System.Data.Common
Imports ctxCore.CtxModels
Imports telriNex

Public Class frmInvoiceSettings


    ''' <summary>
    ''' Holds the object passed to ShowSettings, so edits made here through Setts land in the
    ''' caller's object; every other member assumes ShowSettings has set it.
    ''' </summary>
    Private Setts As InvoiceSettings = Nothing
    Private OldApp As Integer = -1

    Public Property DPIMode As Integer = 1
    Public Property UseDx As Boolean = False
    Public Property StartMode As Boolean = False

    Public Sub New()
        InitializeComponent()
        SetMeUp()
    End Sub

    ''' <summary>
    ''' Index 5 of cboAccounts is the QuickBooks Online entry. A numeric CompanyPath is read as a
    ''' linked QuickBooks company id, so Disconnect is shown; otherwise Connect is shown. Each
    ''' company with a non-empty path resets both buttons, so the last such company in the list
    ''' decides the result.
    ''' </summary>
    Private Sub DecidedOnQBOptions()
        Try
            If cboAccounts.SelectedIndex = 5 AndAlso Setts.Companies IsNot Nothing AndAlso Setts.Companies.Count > 0 Then
                For Each c As ctxCompany In Setts.Companies

                    If Not c.CompanyPath Is Nothing AndAlso c.CompanyPath.Length > 0 Then
                        If IsNumeric(c.CompanyPath) Then ' If it is number then code so it should be connected to qb
                            btnDisconnect.Visible = True
                            btnQBConnect.Visible = False
                        Else
                            btnDisconnect.Visible = False
                            btnQBConnect.Visible = True
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " in DecidedOnQBOptions")
        End Try
    End Sub


    ''' <summary>
    ''' The order matters here. Setting cboAccounts.SelectedIndex raises
    ''' cboAccounts_SelectedIndexChanged, which can hide Disconnect, so DecidedOnQBOptions must run
    ''' after it to restore the right button. ShowDialog blocks until the form closes.
    ''' </summary>
    Public Sub ShowSettings(ByRef sets As InvoiceSettings)
        Setts = sets

        OldApp = Setts.AccountsApplication

        txtQbTerms.Text = sets.QBNetTerms

        ' AccountsApplication and LastDayOfMonth are stored as list indexes, so they rely on the
        ' item order built in SetMeUp.
        cboAccounts.SelectedIndex = Setts.AccountsApplication
        cboDefPostDate.SelectedIndex = Setts.LastDayOfMonth
        chkDirectX.Checked = UseDx

        cboDIP.SelectedIndex = DPIMode
        chkCombine.Checked = Setts.CombineLines

        ' The grid binds directly to the companies collection, so changes to CompanyPath show
        ' after a RefreshData and are saved by SaveChanges.
        Grid.DataSource = Setts.Companies
        GridView1.OptionsView.ColumnAutoWidth = False
        GridView1.BestFitColumns()

        DecidedOnQBOptions()

        ShowDialog()
    End Sub

    ''' <summary>
    ''' Runs from the constructor, before ShowSettings. It shows the busy overlay until the Shown
    ''' event hides it, and it adds the combo items in a fixed order because their indexes are the
    ''' values saved in the settings.
    ''' </summary>
    Private Sub SetMeUp()
        Try

            prog.Dock = DockStyle.Fill
            XtraTabControl1.Dock = DockStyle.Fill
            ShowBusy(True)

            ' DPIMode, StartMode and UseDx come from the per-user My.Settings, not from
            ' InvoiceSettings, so they are loaded here, not in ShowSettings.
            StartMode = My.Settings.StartMaximised
            DPIMode = My.Settings.DPIModeSetting
            UseDx = My.Settings.UseDX

            cboDefPostDate.Properties.Items.Add("Today")
            cboDefPostDate.Properties.Items.Add("First of Current Month")
            cboDefPostDate.Properties.Items.Add("Last of Previous Month")

            ' The position of each entry is its stored code: for example, "QuickBooks Online" is
            ' added sixth and so is index 5, which the QuickBooks checks test. New entries should
            ' be appended at the end so that saved indexes keep their meaning.
            cboAccounts.Properties.Items.Add("Print Only")
            cboAccounts.Properties.Items.Add("Line 50 2018")
            cboAccounts.Properties.Items.Add("Line 50 2019")
            cboAccounts.Properties.Items.Add("Line 50 2017")
            cboAccounts.Properties.Items.Add("Line 50 2013")
            cboAccounts.Properties.Items.Add("QuickBooks Online")
            cboAccounts.Properties.Items.Add("Line 50 2016")
            cboAccounts.Properties.Items.Add("Xero")
            cboAccounts.Properties.Items.Add("Line 50 2020 (v26)")
            cboAccounts.Properties.Items.Add("Line 50 2021 (v27)")
            cboAccounts.Properties.Items.Add("Line 50 2022 (v28)")
            cboAccounts.Properties.Items.Add("Line 50 2023 (v29)")
            cboAccounts.Properties.Items.Add("Line 50 2024 (v30)")
            cboAccounts.Properties.Items.Add("Line 50 2025 (v31)")
            cboAccounts.Properties.Items.Add("Line 50 2025 (v32)")
            cboAccounts.SelectedIndex = 0

            cboDIP.Properties.Items.Add("None")
            cboDIP.Properties.Items.Add("System")
            cboDIP.Properties.Items.Add("PerMonitor Old")
            cboDIP.Properties.Items.Add("PerMonitorV2")

            cboDIP.SelectedIndex = DPIMode
            chkStartMax.Checked = StartMode
            cboDefPostDate.SelectedIndex = 0
            chkDirectX.Checked = UseDx

        Catch ex As Exception
            ctErrorBox(ex.Message & " in SetUpSettings", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Swaps the progress control and the tab control in z-order. Both are docked Fill, so only one
    ''' is visible at a time. Layout is suspended so the swap happens in one repaint, and
    ''' ResumeLayout runs in Finally even if the swap fails.
    ''' </summary>
    Private Sub ShowBusy(ShowIt As Boolean)
        Try
            SuspendLayout()
            If ShowIt Then
                XtraTabControl1.SendToBack()
                prog.BringToFront()
                prog.Visible = True
            Else
                XtraTabControl1.BringToFront()
                prog.SendToBack()
                prog.Visible = False

            End If
        Catch ex As Exception
            ctErrorBox(ex.Message, MsgBoxStyle.ApplicationModal, "valroLia Error")
        Finally
            ResumeLayout()
        End Try


    End Sub

    Private Sub cboAccounts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAccounts.SelectedIndexChanged
        Try
            If cboAccounts.SelectedIndex = 5 Then
                btnQBConnect.Visible = True
            Else
                btnQBConnect.Visible = False
                btnDisconnect.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Needs at least one company in the list, because the wizard's company id is written into the
    ''' first one. If the list is empty, the indexer throws and the error box reports it. The new
    ''' path is kept only in memory until OK saves the companies.
    ''' </summary>
    Private Sub btnQBConnect_Click(sender As Object, e As EventArgs) Handles btnQBConnect.Click
        Try
            Dim wiz As New frmWizQBConfig
            wiz.ShowQBSignUp()

            If Not wiz.UserCancelled AndAlso Not Setts.Companies Is Nothing AndAlso Not String.IsNullOrEmpty(wiz.CompanyId) Then
                ' Has to be ! its the only company attached to the customer
                Setts.Companies(0).CompanyPath = wiz.CompanyId
                GridView1.RefreshData()
                btnDisconnect.Visible = True
                btnQBConnect.Visible = False
            End If

        Catch ex As Exception
            ctErrorBox(ex.Message & " in ConnectToQBClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub

    Private Sub frmInvoiceSettings_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowBusy(False)
    End Sub

    ''' <summary>
    ''' The three My.Settings comparisons share one flag, so a change to any of them leads to a
    ''' single Save call. The system settings are written one at a time, so an exception partway
    ''' through leaves the earlier ones written and skips the rest, including SaveCompanies.
    ''' </summary>
    Private Async Function SaveChanges() As Task
        Try
            Dim DPImodeChanged As Boolean = False
            Dim sValue As String

            If cboDIP.SelectedIndex <> My.Settings.DPIModeSetting Then
                My.Settings.DPIModeSetting = cboDIP.SelectedIndex
                DPImodeChanged = True
            End If

            If chkStartMax.Checked <> My.Settings.StartMaximised Then
                My.Settings.StartMaximised = chkStartMax.Checked
                DPImodeChanged = True
            End If

            If chkDirectX.Checked <> My.Settings.UseDX Then
                My.Settings.UseDX = chkDirectX.Checked
                DPImodeChanged = True
            End If
            If DPImodeChanged Then My.Settings.Save()

            Setts.AccountsApplication = cboAccounts.SelectedIndex
            Setts.LastDayOfMonth = cboDefPostDate.SelectedIndex
            Setts.CombineLines = chkCombine.Checked

            ' Blank terms get a default based on the application: "Net 30" for QuickBooks Online
            ' (index 5) and "30 Days" for any other choice. The text box is filled in as well, so
            ' the default is both shown and saved.
            If Setts.AccountsApplication = 5 Then
                If String.IsNullOrWhiteSpace(txtQbTerms.Text) Then txtQbTerms.Text = "Net 30"
            Else
                If String.IsNullOrWhiteSpace(txtQbTerms.Text) Then txtQbTerms.Text = "30 Days"
            End If

            Setts.QBNetTerms = txtQbTerms.Text

            Await CentralApp.Manager.UpdateSystemSetting(ctxConstants.ctxUserSettingTypes.ctxInvoiceAppChoice, Setts.AccountsApplication)

            Await CentralApp.Manager.UpdateSystemSetting(ctxConstants.ctxUserSettingTypes.ctxQbPaymentTerms1, Setts.QBNetTerms)

            sValue = Setts.LastDayOfMonth.ToString()
            Await CentralApp.Manager.UpdateSystemSetting(ctxConstants.ctxUserSettingTypes.ctxDocMonthlyDate, sValue)

            ' Line combining is saved as the text "Yes" or "No", and the posting-date choice is
            ' saved as its index in text form, for example "2" for "Last of Previous Month".
            sValue = "No"
            If Setts.CombineLines Then sValue = "Yes"
            Await CentralApp.Manager.UpdateSystemSetting(ctxConstants.ctxUserSettingTypes.ctxCompleteBatch, sValue)

            Await CentralApp.SaveCompanies(Setts.Companies.ToList)

        Catch ex As Exception
            ctErrorBox(ex.Message & " in SaveAccountSettingsChanges", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try


    End Function

    ''' <summary>
    ''' The save is awaited before Close, and SaveChanges catches its own errors, so the form closes
    ''' even if the save failed.
    ''' </summary>
    Private Async Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Await SaveChanges()

        Close()
    End Sub

    ''' <summary>
    ''' Returns True when there is nothing left to disconnect: no stored QuickBooks settings, no
    ''' refresh token, PrepareForUse returning false, or a failed token refresh. It returns False
    ''' only when the configuration cannot be loaded, the first company is Nothing, or an exception
    ''' occurs.
    ''' </summary>
    Private Async Function DisconnectFromQB() As Task(Of Boolean)
        Dim bRes As Boolean

        Try

            ' The shared qboConfig is loaded the first time it is needed, because ctxQuickBooks is
            ' built from it.
            If qboConfig Is Nothing Then
                Dim bOk As Boolean = Await GetQBConfig(False)
                If Not bOk Then
                    ctErrorBox("Something went wrong getting the QuickBooks configuration - contact ixrolor", MsgBoxStyle.ApplicationModal, "valroLia Error")
                    Return False
                End If
            End If
            Dim c As ctxCompany = Setts.Companies(0)
            If Not c Is Nothing Then
                ' The stored QuickBooks settings are looked up by the first company's CompanyPath,
                ' which holds the linked company id once connected.
                Dim qb As QuickBooksSettings = Await GetQBSettingsFromDB(c.CompanyPath)
                If qb Is Nothing Then
                    Return True
                End If

                If qb IsNot Nothing AndAlso Not String.IsNullOrEmpty(qb.ProjectRefreshToken) Then
                    Dim tQb As New ctxQuickBooks(qboConfig)
                    tQb.ActiveCompanyId = c.CompanyId
                    tQb.ProjectRealm = qb.ProjectRealm
                    tQb.ProjectRefreshToken = qb.ProjectRefreshToken
                    tQb.ProjectToken = qb.ProjectToken
                    tQb.ProjectId = CentralApp.ProjectId
                    tQb.DefTermsName = InvSettings.QBNetTerms
                    tQb.LastCode = qb.LastCode

                    If tQb.PrepareForUse() Then
                        Dim sOK As String = tQb.ConnectToProjectCompany() 'It needs this to get the company going - otherwise will throw an exception
                        ' The "retry" result marks expired tokens. In that case the tokens are
                        ' refreshed and saved, and the object is prepared and connected again,
                        ' because DisconnectTotally needs a live connection.
                        If sOK = "retry" Then ' CompanyID is the real one but expired
                            bRes = Await tQb.RefreshTokens()
                            If bRes Then
                                Await SaveQBSettings(New QuickBooksSettings With {.ProjectRealm = tQb.ProjectRealm, .ProjectBaseUrl = qboConfig.CompanyURL,
                                                     .ProjectToken = tQb.ProjectToken, .ProjectRefreshToken = tQb.ProjectRefreshToken})
                                tQb.PrepareForUse()
                                sOK = tQb.ConnectToProjectCompany()
                                If sOK = "retry" Then
                                    'This shouldn't happen
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                        End If

                        bRes = Await tQb.DisconnectTotally() ' First time - all will be well this point on
                        Return bRes
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                ctMsgBox("There must be a valid company", MsgBoxStyle.ApplicationModal, "valroLia")
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.Message & " in DisconnectFromQB")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Blanks CompanyPath on every company in memory, deletes all rows of QuickBooksConfig and
    ''' clears LinkedRef on all customers. The in-memory company change is only persisted if OK is
    ''' pressed later.
    ''' </summary>
    Private Async Function ClearQBSettingsFromDB() As Task(Of Boolean)
        Try

            If Setts.Companies IsNot Nothing Then
                For Each comp As ctxCompany In Setts.Companies
                    comp.CompanyPath = ""
                Next
            End If

            Await CentralApp.Manager.DbFactory.ExecuteCommandSQLAsync("Delete FROM QuickBooksConfig")
            Await CentralApp.Manager.DbFactory.ExecuteCommandSQLAsync("UPDATE ctxCustomers SET LinkedRef = ''")

        Catch ex As Exception
            MsgBox(ex.Message & " in ClearQBSettingsFromDB")
        End Try
    End Function

    ''' <summary>
    ''' The busy overlay is hidden in Finally, so it is also hidden when the user answers No or the
    ''' disconnect throws. The buttons switch back to Connect only after a successful disconnect,
    ''' whether or not the user chose the reset.
    ''' </summary>
    Private Async Sub btnDisconnect_Click(sender As Object, e As EventArgs) Handles btnDisconnect.Click
        Try
            If ctMsgBox("Are you sure you really want disconnect from QuickBooks?",
                        MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then

                ShowBusy(True)
                Dim bOk As Boolean = Await DisconnectFromQB()

                If bOk Then
                    If ctMsgBox("Do you want to reset accounts settings - removes any QuickBooks ID's from Customers and Companies ?",
                                MsgBoxStyle.YesNo, "valroLia") = MsgBoxResult.Yes Then
                        bOk = Await ClearQBSettingsFromDB()
                    End If
                    btnDisconnect.Visible = False
                    btnQBConnect.Visible = True
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message & " in btnDisconnect_Click")
        Finally
            ShowBusy(False)
        End Try
    End Sub
End Class
