' Loads the form's startup state: user settings, the company list and the batch picker.
' PrepareTheView runs the steps in a fixed order. BuildSettings fills a new InvSettings from user
' settings and the loaded companies, inserting a default company when none come back. PrepBatches
' then fills cboBatches from the cached LastBatches, keeping only those whose CompanyId matches
' the company selected in cboCompanies. Each method reports its own errors through ctErrorBox and
' does not rethrow them.
Imports System.Reflection.Emit
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports galretiaAccounts.galretiaAccountsNet
Imports galretiaCompany.galretiaCompanyNet
Imports nordaTec
Imports galretiaContacts.galretiaContactNet
Imports galretiaCore
Imports galretiaCore.GalretiaModels
Imports galretiaDBS
Imports valroLia.garmeLix
Imports galretiaReportingCore
Imports galretiaSalesOrder.galretiaSalesOrderNet
Imports telriNex
Imports DevExpress.Data.Diagram
Imports DevExpress.Data.ODataLinq.Helpers
Imports DevExpress.Office.History
Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.XtraPrinting.Export.Pdf
Imports DevExpress.XtraPrinting.Localization
Imports DevExpress.XtraReports.Wizards3
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraRichEdit.Utils
Imports ThoughtWorks.QRCode.Codec.Data

Partial Public Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    Private Async Function PrepBatches() As Task

        Try
            Dim CurrentCompany As galretiaCompany

            ' Until BuildSettings has created InvSettings, the batch list is left as it is.
            If InvSettings IsNot Nothing Then


                becboBatches.BeginUpdate()
                Me.cboBatches.Items.Clear()
                becboBatches.EditValue = Nothing

                ' LastBatches is loaded only when it is Nothing, so later calls reuse the cached
                ' list.
                If Me.LastBatches Is Nothing Then
                    Await LoadLast12Batches()
                End If
                If LastBatches.Count < 1 Then
                    becboBatches.EditValue = Nothing
                    becboBatches.Enabled = False
                    btnLoadBatch.Enabled = False
                Else
                    CurrentCompany = CType(cboCompanies.EditValue, galretiaCompany)
                    ' Example: with batches for companies 1, 1 and 2 and company 2 selected, one
                    ' item is added.
                    Me.cboBatches.Items.AddRange(LastBatches.Where(Function(x) x.CompanyId = CurrentCompany.CompanyId).ToList)
                    If cboBatches.Items.Count < 1 Then
                        becboBatches.EditValue = Nothing
                        becboBatches.Enabled = False
                        btnLoadBatch.Enabled = False
                    Else
                        ' The first matching batch is preselected, and the combo and load button
                        ' are enabled only in this branch.
                        becboBatches.EditValue = cboBatches.Items(0)
                        becboBatches.Enabled = True
                        btnLoadBatch.Enabled = True

                    End If
                End If

            End If


        Catch ex As Exception
            ctErrorBox(ex.Message & " in PrepBatches", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "valroLia Error")

        Finally
            ' EndUpdate is in Finally so it also runs after an error has been shown.
            becboBatches.EndUpdate()
        End Try

    End Function
    Private Async Function AddDefaultCompany() As Task(Of galretiaCompany)

        Try

            ' No parameters are passed; the identity value returned by the procedure becomes the
            ' new company's CompanyId.
            Dim CompID As Integer = Await CentralApp.MyDataFactory.RunStoredProcWithIdentityResult("galretiaSys_Accounts.InsertDefaultCompany", Nothing)

            ' CtId gets a fresh GUID string each time a default company is created.
            Return New galretiaCompany() With {.CompanyName = "Default Company", .CompanyId = CompID, .CtId = Guid.NewGuid.ToString}

        Catch ex As Exception
            ctErrorBox(ex.Message & " in AddDefCompany", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "valroLia Error")

            ' A Nothing result tells BuildSettings not to add a company.
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns True only when a default company was inserted, and False otherwise, including on
    ''' error.
    ''' </summary>
    Private Async Function BuildSettings() As Task(Of Boolean)
        Dim stKeyWord As String
        Dim DefaultAdded As Boolean

        Try
            stKeyWord = "0"
            DefaultAdded = False
            InvSettings = New InvoiceSettings

            stKeyWord = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.Invoice_Accounts_Application)
            ' An empty setting becomes "0" so the conversion below yields 0; non-numeric text
            ' throws and is reported by the handler.
            If stKeyWord = "" Then stKeyWord = "0"
            InvSettings.AccountsApplication = CType(stKeyWord, Integer)

            stKeyWord = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.Invoice_LastDayOfMonth)

            ' "yes" in any case gives 1, a blank value gives 0, a number such as "15" gives 15,
            ' and any other text gives 0.
            If UCase(stKeyWord) = "YES" Then
                InvSettings.LastDayOfMonth = 1
            Else
                If String.IsNullOrWhiteSpace(stKeyWord) Then
                    InvSettings.LastDayOfMonth = 0
                Else
                    If IsNumeric(stKeyWord) Then
                        InvSettings.LastDayOfMonth = CInt(stKeyWord)
                    Else
                        InvSettings.LastDayOfMonth = 0
                    End If
                End If
            End If


            stKeyWord = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.Invoice_Combine_QB_Gls)
            ' Any value other than "YES" in any case, including blank, leaves CombineLines False.
            If UCase(stKeyWord) = "YES" Then
                InvSettings.CombineLines = True
            Else
                InvSettings.CombineLines = False
            End If

            stKeyWord = CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.Invoice_QB_NetTerms)
            ' A blank setting falls back to "Net 30".
            If String.IsNullOrWhiteSpace(stKeyWord) Then
                InvSettings.QBNetTerms = "Net 30"
            Else
                InvSettings.QBNetTerms = stKeyWord
            End If

            Dim NeedsSetting As Boolean = False

            Dim TheCompanies As List(Of galretiaCompany) = Await CentralApp.LoadCompanies

            ' Only a Nothing result triggers the default company; an empty list does not.
            If TheCompanies Is Nothing Then
                NeedsSetting = True
            End If

            If NeedsSetting = True Then
                Dim NewCompany As galretiaCompany = Await AddDefaultCompany()

                If TheCompanies Is Nothing Then
                    TheCompanies = New Collections.Generic.List(Of galretiaCompany)
                End If

                If NewCompany IsNot Nothing Then
                    TheCompanies.Add(NewCompany)
                    DefaultAdded = True
                End If
            End If

            If TheCompanies IsNot Nothing Then
                ' The list is created only if the new settings object has none, and the loaded
                ' companies are appended to it.
                If InvSettings.Companies Is Nothing Then InvSettings.Companies = New ComponentModel.BindingList(Of galretiaCompany)
                For Each Company In TheCompanies
                    InvSettings.Companies.Add(Company)
                Next
            End If

            Return DefaultAdded

        Catch ex As Exception
            ctErrorBox(ex.Message & " in   BuildSettings", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "valroLia Error")

            ' Returning Nothing from a Boolean function yields False.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it, and its own Try handles failures from
    ''' every awaited step.
    ''' </summary>
    Private Async Sub PrepareTheView()

        Try

            SetVersionInfo()
            ProcessUserOptions()
            ' The returned flag is not used here.
            Await BuildSettings()
            RefeshCompanies()
            ' PrepBatches reads cboCompanies.EditValue, so it runs after BuildSettings and
            ' RefeshCompanies.
            Await PrepBatches()

            SortCodes()
            SetDefView(0)

            ' When sign-out is disallowed, AllowSilentLogIn is forced to 3 and saved only if it
            ' differs, and auto sign-in is disabled.
            If CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.UserSettings_AllowSignOut).ToLower = "no" Then
                If My.Settings.AllowSilentLogIn <> 3 Then
                    My.Settings.AllowSilentLogIn = 3
                    My.Settings.Save()
                End If
                btnAutoSignIn.Enabled = False
            End If

            lbDbName.Caption = CentralApp.ProjectName
            lbDbName.Hint = ""

            btnUpdateReports.Enabled = True

            Await LoadV3Reports()
            LoadV3Menu()

            LoadInvoicePrintMenus()
            BuildReportRibbon()

            ' The button enabled above stays enabled only when this setting is "YES" in any case.
            If UCase(CentralApp.Manager.GetUserSettingValue(ctxCore.CtxModels.ctxConstants.ctxUserSettingTypes.UserSettings_AllowUpdateDOcuments)) <> "YES" Then btnUpdateReports.Enabled = False

            SetPostingDate()

            lbUserName.Caption = CentralApp.Manager.AppUser.UserName & " (galretiaUsers)"
            GridView1.OptionsView.ShowFooter = False
            ' ShowBusy(False) is reached only when no step threw.
            ShowBusy(False)
        Catch ex As Exception
            ctErrorBox(ex.Message & " in PrepareTheView", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub

End Class
