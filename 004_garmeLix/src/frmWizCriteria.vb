' Runs a modal wizard where the user picks a report from a menu item and supplies the parameters
' that report needs before finishing. GetCriteria seeds the date pickers from an optional
' AutoCriteria or from defaults, resets the controls, fills the report combo and shows the dialog.
' Each report selection rebuilds the criteria controls from the definition's parameter list, keyed
' by two-letter parameter names. The Next and Prev handlers skip the dates page or the options
' page when the report has none, using ShowDates and ShowOptions. Before the completion page,
' SetParams copies control values into v3Params and SetFinishText summarises them; control Tags
' record which parameter each combo or text box serves.
Imports System.ComponentModel
Imports galretiaCore.GalretiaModels
Imports galretiaDBS
Imports telriNex.Models
Imports galretiaCore.Models
Imports DevExpress.XtraWizard


Partial Public Class frmWizCriteria
    ''' <summary>
    ''' The report menu item passed to GetCriteria; its Reports list feeds the report combo.
    ''' </summary>
    Public v3Reps As galretiaReportMenuItem
    Public isV3 As Boolean = False
    ''' <summary>
    ''' Definition of the report currently selected in cboReports; SetCriteria reads its parameter
    ''' list from it.
    ''' </summary>
    Public CurrentDefv3 As galretiaReportDef = Nothing
    ''' <summary>
    ''' Parameter list extracted from CurrentDefv3 by SetCriteria. SetParams writes the chosen
    ''' values into these same objects, so they carry the entered criteria once the wizard reaches
    ''' the completion page.
    ''' </summary>
    Public v3Params As List(Of galretiaParam) = Nothing
    Private v3NeedToRunSuccess As Boolean = False
    Private v3SuccessParams As List(Of galretiaParam) = Nothing
    ''' <summary>
    ''' Index of the selected report in cboReports; LoadV3Menu resets it to 0 and the selection
    ''' handler updates it.
    ''' </summary>
    Public ReportIndex As Integer = 0
    ''' <summary>
    ''' Set by SetCriteria when the report has any start or finish date parameter; the Next and Prev
    ''' handlers use it to decide whether WizardPage2 is visited.
    ''' </summary>
    Dim ShowDates As Boolean = False
    ''' <summary>
    ''' Set when the report needs a combo choice or a typed value, which routes navigation through
    ''' WizardPage3.
    ''' </summary>
    Dim ShowOptions As Boolean = False
    ''' <summary>
    ''' Becomes True only in the Finish handler; public so code holding the form can tell, after the
    ''' modal dialog returns, whether the wizard was completed.
    ''' </summary>
    Public FinishClicked As Boolean = False
    ''' <summary>
    ''' Record and user IDs come from AutoCriteria. When RecId is above zero, ID and UD parameters
    ''' are not asked for and SetParams uses these values instead.
    ''' </summary>
    Dim RecId As Integer = 0
    Dim UserId As Integer = 0
    ''' <summary>
    ''' Tracks which option combo is filled next: 0 means becboOpt1 is free, and 1 means the first
    ''' combo is taken so further option parameters go to becboOpt2.
    ''' </summary>
    Dim OptId As Integer = 0
    Dim AutoC As AutoCriteria = Nothing
    Dim _AddAllServicesAsOption As Boolean = False
    ''' <summary>
    ''' Set by SetParams when reading a control into a parameter throws; the Next handler then stays
    ''' on the current page.
    ''' </summary>
    Dim ParamsFailed As Boolean = False

    ''' <summary>
    ''' Reads a user setting by number. On any error it shows a message and returns an empty string,
    ''' which SetParams stores for SE parameters.
    ''' </summary>
    Private Function GetSettingValV3(ByVal SettNo As Integer) As String
        Try

            Return CentralApp.Manager.GetUserSettingValue(SettNo)
        Catch ex As Exception
            ctErrorBox(ex.Message & " in GetSettingVal", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Builds the fixed choice list for the RT parameter: three codes whose Value is 0, 1 and 2 and
    ''' whose ctCode is the label shown in the combo.
    ''' </summary>
    Private Function RefreshScheduleTypes() As List(Of AppCode)
        Try
            Dim schedTypes As New List(Of AppCode)
            Dim schedTyp As New AppCode
            schedTyp.ctCode = "Schedule"
            schedTyp.Value = 0
            schedTypes.Add(schedTyp)
            schedTyp = New AppCode
            schedTyp.ctCode = "Vehicle Diary"
            schedTyp.Value = 1
            schedTypes.Add(schedTyp)
            schedTyp = New AppCode
            schedTyp.ctCode = "Vehicle Diary (Runs)"
            schedTyp.Value = 2
            schedTypes.Add(schedTyp)
            Return schedTypes
        Catch ex As Exception
            ctErrorBox(ex.Message & "In  RefeshSchedtypes", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the completion page summary from the report name, then one line per date or option
    ''' parameter with its caption and what the user picked. Reports with no parameters get a single
    ''' "No criteria required" line.
    ''' </summary>
    Private Sub SetFinishText()
        Try
            Dim finTxt = ""

            finTxt = "Selected Report: " & cboReports.Text

            ' A missing list and an empty one give the same summary.
            If v3Params Is Nothing Then
                finTxt = finTxt & vbCrLf & ("No criteria required")
                lbFin.Text = finTxt
                Exit Sub
            End If

            If v3Params.Count < 1 Then
                finTxt = finTxt & vbCrLf & ("No criteria required")
                lbFin.Text = finTxt
                Exit Sub
            End If
            Dim d As Date
            ' Dates come from the parameter values that SetParams has just filled, so this must
            ' run after SetParams; each date is printed as day/month/year.
            For Each pm In v3Params
                Select Case pm.ParamName
                    Case "SD", "DS"
                        d = pm.ParamValue
                        If finTxt = "" Then
                            finTxt = pm.ParamCaption & " " & Format(d, "dd/MM/yyyy")
                        Else
                            finTxt = finTxt & vbCrLf & pm.ParamCaption & " " & Format(d, "dd/MM/yyyy")
                        End If

                    Case "FD", "DF"
                        d = pm.ParamValue
                        If finTxt = "" Then
                            finTxt = pm.ParamCaption & " " & Format(d, "dd/MM/yyyy")
                        Else
                            finTxt = finTxt & vbCrLf & pm.ParamCaption & " " & Format(d, "dd/MM/yyyy")
                        End If

                    ' Combo parameters are printed from whichever combo's Tag matches the name, so
                    ' the summary shows the combo's display text, not the stored code or number.
                    Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "CO", "RT"
                        If becboOpt1.Tag = pm.ParamName Then
                            finTxt = finTxt & vbCrLf & pm.ParamCaption & " " & becboOpt1.Text
                        End If
                        If becboOpt2.Tag = pm.ParamName Then
                            finTxt = finTxt & vbCrLf & pm.ParamCaption & " " & becboOpt2.Text
                        End If


                    ' Page-only and setting parameters have no control, so they are left out of
                    ' the summary.
                    Case "PP", "SE"
                        'nothing needed
                    Case "ID", "UD", "NR", "ND", "NS"
                        If beTxtOpt.Tag = pm.ParamName Then
                            finTxt = finTxt & vbCrLf & pm.ParamCaption & " " & beTxtOpt.Text
                        End If

                    Case Else
                        If beTxtOpt.Tag = pm.ParamName Then
                            finTxt = finTxt & vbCrLf & pm.ParamCaption & " " & beTxtOpt.Text
                        End If
                End Select
            Next

            lbFin.Text = finTxt
        Catch ex As Exception
            ctErrorBox(ex.Message & " in SetFinishText", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try


    End Sub
    ''' <summary>
    ''' Copies values from the visible controls into each parameter in v3Params, keyed on the
    ''' two-letter ParamName. Combo parameters take the selected AppCode from the combo whose Tag
    ''' matches, falling back to the second combo; text parameters read beTxtOpt. Any exception
    ''' stops the loop, sets ParamsFailed and shows an error, and parameters already updated keep
    ''' their new values.
    ''' </summary>
    Private Sub SetParams()
        Try
            ' Cleared first so that a failure from an earlier attempt does not block the page
            ' change once the input is corrected.
            ParamsFailed = False
            Dim d As Date
            For Each pm In v3Params
                Dim ac As AppCode
                Select Case pm.ParamName
                    Case "SD", "DS"
                        d = bedtpSD.EditValue
                        ' Only the date part is kept, so any time of day in the picker value is
                        ' dropped.
                        pm.ParamValue = d.Date
                    Case "FD", "DF"
                        d = bedtpFD.EditValue
                        pm.ParamValue = d.Date
                    ' A DT parameter uses the start picker when that picker is tagged with DT and
                    ' otherwise the finish picker; SetCriteria shows the finish picker for DT.
                    Case "DT"
                        If bedtpSD.Tag = pm.ParamName Then
                            d = bedtpSD.EditValue
                        Else
                            d = bedtpFD.EditValue
                        End If
                        pm.ParamValue = d.Date
                    Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "RT"
                        If becboOpt1.Tag = pm.ParamName Then
                            ac = becboOpt1.EditValue

                        Else
                            ac = becboOpt2.EditValue
                        End If
                        ' CN takes the code's ctIndex. The other names take Value when the
                        ' parameter type is bigint or int and ctCode when it is varchar(50); any
                        ' other type leaves ParamValue as it was.
                        If pm.ParamName = "CN" Then
                            pm.ParamValue = ac.ctIndex
                        Else
                            Select Case pm.ParamType
                                Case "bigint", "int"
                                    pm.ParamValue = CInt(ac.Value)
                                Case "varchar(50)"
                                    pm.ParamValue = ac.ctCode
                            End Select

                        End If
                    ' CO sends the company name text, while CI below sends the numeric company id;
                    ' both lists come from InvSettings.Companies.
                    Case "CO"
                        If becboOpt1.Tag = pm.ParamName Then
                            ac = becboOpt1.EditValue
                        Else
                            ac = becboOpt2.EditValue
                        End If
                        pm.ParamValue = ac.ctCode
                    Case "CI"
                        If becboOpt1.Tag = pm.ParamName Then
                            ac = becboOpt1.EditValue
                        Else
                            ac = becboOpt2.EditValue
                        End If
                        pm.ParamValue = CInt(ac.Value)
                    Case "PP"
                        'nothing needed
                    Case "SE"
                        ' Here CodeType is used as the user setting number rather than as a code
                        ' list type.
                        pm.ParamValue = GetSettingValV3(pm.CodeType)
                    Case "ID"
                        ' When pan3 is shown, the typed value is used, and a non-numeric entry
                        ' leaves ParamValue unchanged; the WizardPage3 check blocks that case for
                        ' ID. When pan3 is hidden, RecId from AutoCriteria is used.
                        If pan3.Visible Then
                            If IsNumeric(beTxtOpt.EditValue) Then
                                pm.ParamValue = CInt(beTxtOpt.EditValue)
                            End If
                        Else
                            pm.ParamValue = RecId
                        End If

                    ' NR and NS convert the text to Integer and ND converts it to Double;
                    ' non-numeric text gives 0. For example "12.5" becomes 12.5 for ND, while
                    ' CInt's banker's rounding makes it 12 for NR.
                    Case "NR", "NS", "ND"
                        If IsNumeric(beTxtOpt.EditValue) Then
                            If pm.ParamName = "ND" Then
                                pm.ParamValue = CDbl(beTxtOpt.EditValue)
                            Else
                                pm.ParamValue = CInt(beTxtOpt.EditValue)
                            End If
                        Else
                            pm.ParamValue = 0
                        End If

                    Case "UD"
                        If pan3.Visible Then
                            If IsNumeric(beTxtOpt.EditValue) Then
                                pm.ParamValue = CInt(beTxtOpt.EditValue)
                            End If
                        Else
                            pm.ParamValue = UserId
                        End If
                    ' Any other parameter name takes the raw text box value without conversion.
                    Case Else
                        pm.ParamValue = beTxtOpt.EditValue
                End Select

            Next
        Catch ex As Exception
            ParamsFailed = True
            ctErrorBox(ex.Message & " in SetParams", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    'change this function not to set criteria just set form up
    Public Sub GetCriteria(ByRef repMnu As galretiaReportMenuItem, Optional ByRef au As AutoCriteria = Nothing)
        ' Stores the menu item and optional auto criteria, seeds the date pickers, resets the
        ' option controls and fills the report list. It then blocks in ShowDialog until the form
        ' closes.
        Try
            v3Reps = repMnu
            AutoC = au
            If Not AutoC Is Nothing Then
                ' With AutoCriteria, the dates, record id and user id all come from it, so ID and
                ' UD can be answered without input.
                bedtpSD.EditValue = AutoC.StartDate
                bedtpFD.EditValue = AutoC.FinishDate
                RecId = AutoC.RecId
                UserId = AutoC.UserId

            Else
                bedtpFD.EditValue = Now.Date
                ' The default range runs from day 1 of the previous month to today. A day in month
                ' 3 gives day 1 of month 2; in month 1, DateAdd also steps back the year, giving
                ' day 1 of month 12 of the prior year.
                bedtpSD.EditValue = New Date(DateAdd(DateInterval.Month, -1, Now.Date).Year, DateAdd(DateInterval.Month, -1, Now.Date).Month, 1)

            End If

            ' HideOpts runs before LoadV3Menu so the controls start hidden and empty before a
            ' report's criteria are laid out.
            HideOpts()
            LoadV3Menu()
            Me.ShowDialog()
        Catch ex As Exception
            ctErrorBox(ex.Message & " GetCriteria", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try

    End Sub
    ''' <summary>
    ''' Resets the criteria UI to its empty state. It hides all date labels and pickers, both option
    ''' panels and the text panel, empties both combo lists, blanks the text box and clears the
    ''' flags and OptId; control Tags are not touched here.
    ''' </summary>
    Private Sub HideOpts()
        Try
            OptId = 0
            ShowDates = False
            ShowOptions = False
            bedtpFD.Visible = False
            lbSD.Visible = False
            lbSD.Text = "Start Date"
            lbFD.Text = "Finish Date"
            bedtpSD.Visible = False
            lbFD.Visible = False
            pan1.Visible = False
            becboOpt1.Properties.Items.Clear()
            pan2.Visible = False
            becboOpt2.Properties.Items.Clear()
            pan3.Visible = False
            beTxtOpt.EditValue = ""

        Catch ex As Exception
            ctErrorBox(ex.Message & " in HideOpts", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Fills cboReports with the menu's reports, skipping sub reports, with each item's Tag holding
    ''' its definition. It then selects the first item and makes it current; when the menu has no
    ''' report list, the form title says so and nothing is selected.
    ''' </summary>
    Private Sub LoadV3Menu()
        Try
            cboReports.Properties.Items.Clear()
            If Not v3Reps.Reports Is Nothing Then
                Dim newItem As cboValuItem
                For Each Item In v3Reps.Reports
                    If (Not Item.IsSubReport) Then
                        newItem = New cboValuItem
                        newItem.Text = Item.ReportName
                        newItem.Tag = Item
                        Me.cboReports.Properties.Items.Add(newItem)
                    End If
                Next
                ' Selecting the first entry sets CurrentDefv3 and the window title to match it.
                Me.cboReports.EditValue = cboReports.Properties.Items(0)
                CurrentDefv3 = Me.cboReports.EditValue.Tag
                Me.Text = cboReports.EditValue.Text
                ReportIndex = 0
            Else
                Me.Text = "No Reports Loaded"
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message & " in LoadV3Menu", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    Private Sub WizardControl1_SelectedPageChanged(ByVal sender As Object, ByVal e As WizardPageChangedEventArgs) Handles WizardControl1.SelectedPageChanged


    End Sub
    ''' <summary>
    ''' Moves forward past pages the current report does not need. From the welcome page it goes to
    ''' the dates page by the default step, else to the options page, else straight to completion;
    ''' from the dates page it goes to options or completion. Each move to completion made here
    ''' first runs SetParams and SetFinishText, and setting e.Handled replaces the wizard's own Next
    ''' step.
    ''' </summary>
    Private Sub WizardControl1_NextClick(ByVal sender As Object, ByVal e As WizardCommandButtonClickEventArgs) Handles WizardControl1.NextClick
        Try
            Select Case e.Page.Name
                Case "WelcomeWizardPage1"
                    ' When dates are needed, leaving e.Handled unset lets the wizard advance
                    ' normally to the next page.
                    If ShowDates Then
                    Else
                        If ShowOptions Then
                            WizardControl1.SelectedPage = WizardPage3
                            e.Handled = True
                        Else 'no criteria required
                            SetParams()
                            SetFinishText()
                            WizardControl1.SelectedPage = CompletionWizardPage1
                            e.Handled = True
                        End If

                    End If


                Case "WizardPage2"
                    If ShowOptions Then
                        WizardControl1.SelectedPage = WizardPage3
                        e.Handled = True
                    Else    'no options required
                        SetParams()
                        ' If a control value could not be read, the wizard stays on the dates page
                        ' so the user can fix it.
                        If ParamsFailed Then
                            e.Handled = True
                            Exit Sub
                        End If
                        SetFinishText()
                        WizardControl1.SelectedPage = CompletionWizardPage1
                        e.Handled = True
                    End If
                Case "WizardPage3"
                    ' Text entry checks run only when the text panel is shown: ID and UD must be
                    ' numeric, and any tagged text parameter must be non-empty.
                    If pan3.Visible Then
                        If beTxtOpt.Tag = "ID" Then
                            If Not IsNumeric(beTxtOpt.EditValue) Then
                                ctMsgBox("You must enter a valid ID to view this report", MsgBoxStyle.ApplicationModal, "valroLia")
                                e.Handled = True
                                Exit Sub
                            End If
                        End If
                        If beTxtOpt.Tag = "UD" Then
                            If Not IsNumeric(beTxtOpt.EditValue) Then
                                ctMsgBox("You must enter a valid ID to view this report", MsgBoxStyle.ApplicationModal, "valroLia")
                                e.Handled = True
                                Exit Sub
                            End If
                        End If
                        If String.IsNullOrEmpty(beTxtOpt.EditValue) Then
                            ctMsgBox(String.Format("You must enter a value for {0} to view this report", lbTxt.Text), MsgBoxStyle.ApplicationModal, "valroLia")
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                    SetParams()
                    If ParamsFailed Then
                        e.Handled = True
                        Exit Sub
                    End If
                    SetFinishText()
                    WizardControl1.SelectedPage = CompletionWizardPage1
                    e.Handled = True

                ' Any other page only refreshes the parameters and the summary and lets the wizard
                ' move as it normally would.
                Case Else

                    SetParams()

                    SetFinishText()

            End Select
        Catch ex As Exception
            ctErrorBox(ex.Message & " ChangePage", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Records that the wizard was finished before closing the form, which returns control from
    ''' ShowDialog in GetCriteria.
    ''' </summary>
    Private Sub WizardControl1_FinishClick(ByVal sender As Object, ByVal e As CancelEventArgs) Handles WizardControl1.FinishClick
        FinishClicked = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Mirrors NextClick in reverse. From completion it returns to options, else dates, else
    ''' welcome; from the options page it returns to dates or welcome, and other pages use the
    ''' wizard's normal Back step.
    ''' </summary>
    Private Sub WizardControl1_PrevClick(ByVal sender As Object, ByVal e As WizardCommandButtonClickEventArgs) Handles WizardControl1.PrevClick
        Try
            Select Case e.Page.Name
                Case "CompletionWizardPage1"
                    If ShowOptions Then
                        WizardControl1.SelectedPage = WizardPage3
                        e.Handled = True
                    Else    'no options required
                        If ShowDates Then
                            WizardControl1.SelectedPage = WizardPage2
                            e.Handled = True
                        Else
                            WizardControl1.SelectedPage = WelcomeWizardPage1
                            e.Handled = True
                        End If
                    End If

                Case "WizardPage3"
                    If ShowDates Then
                        WizardControl1.SelectedPage = WizardPage2
                        e.Handled = True
                    Else    'no options required
                        WizardControl1.SelectedPage = WelcomeWizardPage1
                        e.Handled = True
                    End If
            End Select

        Catch ex As Exception
            ctErrorBox(ex.Message & " ChangePageBack", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' When True, the SV and SN lists start with an "All Services" entry whose Value and ctIndex
    ''' are 0; it must be set before a report is selected for the entry to appear.
    ''' </summary>
    Public Property AddAllServicesAsOption As Boolean
        Get
            Return Me._AddAllServicesAsOption
        End Get
        Set(value As Boolean)
            Me._AddAllServicesAsOption = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the option combo chosen by OptId (the first when 0, else the second) with AppCode
    ''' items for the parameter's name and selects the first item. It returns True once a list is
    ''' loaded, and False when the source list is missing, when the name has no list here, or after
    ''' an error message.
    ''' </summary>
    Private Async Function LoadReportCodesV3(ByVal pm As galretiaParam) As Task(Of Boolean)
        Try


            Dim rt As Boolean = False
            Dim acs As List(Of AppCode) = Nothing
            Dim ac As AppCode
            Select Case pm.ParamName
                Case "RT"
                    If OptId = 0 Then
                        becboOpt1.Properties.Items.AddRange(RefreshScheduleTypes.ToArray)
                        becboOpt1.EditValue = becboOpt1.Properties.Items(0)
                    Else
                        becboOpt2.Properties.Items.AddRange(RefreshScheduleTypes.ToArray)
                        becboOpt2.EditValue = becboOpt2.Properties.Items(0)
                    End If
                    rt = True
                Case "CN", "CD"
                    ' The code list is read by the parameter's CodeType; a null list leaves the
                    ' combo empty and returns False.
                    acs = CentralApp.Manager.GetCodeList(pm.CodeType)
                    If Not acs Is Nothing Then
                        If OptId = 0 Then
                            becboOpt1.Properties.Items.AddRange(acs.ToArray)
                            becboOpt1.EditValue = becboOpt1.Properties.Items(0)
                        Else
                            becboOpt2.Properties.Items.AddRange(acs.ToArray)
                            becboOpt2.EditValue = becboOpt2.Properties.Items(0)
                        End If
                        rt = True
                    End If
                Case "SV", "SN"
                    If CentralApp.Manager.AppServices Is Nothing Then
                        Return False

                    End If
                    acs = New List(Of AppCode)
                    ' The All entry is added first, so it becomes the default selection.
                    If AddAllServicesAsOption Then 'add "All" as miscelaneous item
                        ac = New AppCode
                        ac.ctCode = "All Services"
                        ac.Value = 0
                        ac.ctIndex = 0
                        acs.Add(ac)
                    End If
                    For Each serv In CentralApp.Manager.AppServices
                        ac = New AppCode
                        ac.ctCode = serv.ctService
                        ac.Value = serv.ServiceId
                        acs.Add(ac)
                    Next
                    If OptId = 0 Then
                        becboOpt1.Properties.Items.AddRange(acs.ToArray)
                        becboOpt1.EditValue = becboOpt1.Properties.Items(0)
                    Else
                        becboOpt2.Properties.Items.AddRange(acs.ToArray)
                        becboOpt2.EditValue = becboOpt2.Properties.Items(0)
                    End If
                    rt = True
                Case "ZN"
                    If CentralApp.Manager.AppZones Is Nothing Then
                        Return False

                    End If
                    acs = New List(Of AppCode)

                    For Each zn In CentralApp.Manager.AppZones
                        ac = New AppCode
                        ' Zones are plain values, so the same value serves as both the text and
                        ' the Value.
                        ac.ctCode = zn
                        ac.Value = zn
                        acs.Add(ac)
                    Next
                    If OptId = 0 Then
                        becboOpt1.Properties.Items.AddRange(acs.ToArray)
                        becboOpt1.EditValue = becboOpt1.Properties.Items(0)
                    Else
                        becboOpt2.Properties.Items.AddRange(acs.ToArray)
                        becboOpt2.EditValue = becboOpt2.Properties.Items(0)
                    End If
                    rt = True
                Case "VE", "VR", "VN"
                    ' Vehicles are refreshed before VehCF is read, so the list reflects the latest
                    ' load; this await is why the function and SetCriteria are asynchronous.
                    Await CentralApp.RefeshVehicles()

                    If CentralApp.VehCF Is Nothing Then
                        Return False

                    End If
                    acs = New List(Of AppCode)
                    For Each zn In CentralApp.VehCF
                        ac = New AppCode
                        ac.ctCode = zn.Text
                        ac.Value = zn.IntValue

                        acs.Add(ac)
                    Next
                    If OptId = 0 Then
                        becboOpt1.Properties.Items.AddRange(acs.ToArray)
                        becboOpt1.EditValue = becboOpt1.Properties.Items(0)
                    Else
                        becboOpt2.Properties.Items.AddRange(acs.ToArray)
                        becboOpt2.EditValue = becboOpt2.Properties.Items(0)
                    End If
                    rt = True
                Case "CO", "CI"
                    If InvSettings.Companies Is Nothing Then
                        Return False

                    End If
                    acs = New List(Of AppCode)
                    For Each zn In InvSettings.Companies
                        ac = New AppCode
                        ac.ctCode = zn.CompanyName
                        ac.Value = zn.CompanyId

                        acs.Add(ac)
                    Next
                    If OptId = 0 Then
                        becboOpt1.Properties.Items.AddRange(acs.ToArray)
                        becboOpt1.EditValue = becboOpt1.Properties.Items(0)
                    Else
                        becboOpt2.Properties.Items.AddRange(acs.ToArray)
                        becboOpt2.EditValue = becboOpt2.Properties.Items(0)
                    End If
                    rt = True

            End Select
            Return rt
        Catch ex As Exception
            ctErrorBox($"{ex.Message} in LoadReportCodesV3", MsgBoxStyle.ApplicationModal, "valroLia Error")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the criteria pages for CurrentDefv3: it hides everything and extracts the parameter
    ''' list into v3Params. For each parameter it shows the matching date picker, option panel or
    ''' text panel with its caption and sets ShowDates and ShowOptions. The control Tags set here
    ''' tell SetParams and SetFinishText which parameter each control serves.
    ''' </summary>
    Private Async Function SetCriteria() As Task
        Try
            HideOpts()
            v3Params = CurrentDefv3.ExtractReportParams(False) 'this is the param from settings file/database

            For Each pm In v3Params

                Select Case pm.ParamName
                    Case "SD", "DS"
                        lbSD.Visible = True
                        bedtpSD.Visible = True
                        lbSD.Text = pm.ParamCaption
                        ShowDates = True

                    Case "FD", "DF", "DT"
                        lbFD.Visible = True
                        bedtpFD.Visible = True
                        lbFD.Text = pm.ParamCaption
                        ShowDates = True

                    Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "CO", "RT", "CI"
                        ShowOptions = True
                        ' The first option parameter takes pan1, and OptId becomes 1 only after
                        ' its list loads, so LoadReportCodesV3 fills the right combo; each later
                        ' option parameter is placed in pan2.
                        If OptId = 0 Then 'not used so set
                            pan1.Visible = True
                            lbOpt1.Text = pm.ParamCaption
                            becboOpt1.Tag = pm.ParamName
                            Await LoadReportCodesV3(pm)
                            OptId = 1
                        Else
                            pan2.Visible = True
                            lbOpt2.Text = pm.ParamCaption
                            becboOpt2.Tag = pm.ParamName
                            Await LoadReportCodesV3(pm)
                        End If
                    Case "PP", "SE"
                        'nothing needed
                    Case "ID", "UD"
                        ' With a record id above zero from AutoCriteria, the text panel stays
                        ' hidden for both ID and UD, and SetParams supplies RecId or UserId.
                        If RecId > 0 Then
                            pan3.Visible = False
                        Else
                            ShowOptions = True
                            lbTxt.Text = "Enter ID"
                            pan3.Visible = True

                            If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                                lbTxt.Text = pm.ParamCaption
                            End If
                            beTxtOpt.Tag = pm.ParamName
                        End If

                    Case "NR", "NS", "ND"
                        ShowOptions = True
                        lbTxt.Text = "Enter Number"
                        pan3.Visible = True

                        If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                            lbTxt.Text = pm.ParamCaption
                        End If
                        beTxtOpt.Tag = pm.ParamName
                    ' Unknown parameter names fall back to a free text entry labelled with the
                    ' caption, or "Enter ID" when the caption is empty.
                    Case Else

                        ShowOptions = True
                        lbTxt.Text = "Enter ID"
                        pan3.Visible = True

                        If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                            lbTxt.Text = pm.ParamCaption
                        End If
                        beTxtOpt.Tag = pm.ParamName
                End Select
            Next
        Catch ex As Exception
            ctErrorBox($"{ex.Message}In SetCriteria", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Function

    ''' <summary>
    ''' Runs on each report selection: it records the index, makes the chosen definition current,
    ''' sets the form title and awaits SetCriteria to rebuild the criteria controls. Any exception
    ''' is caught and dropped without a message.
    ''' </summary>
    Private Async Sub cboReports_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboReports.SelectedIndexChanged
        Try
            ReportIndex = cboReports.SelectedIndex

            CurrentDefv3 = cboReports.EditValue.Tag
            Me.Text = cboReports.Text
            Await SetCriteria()
        Catch ex As Exception
        End Try
    End Sub

End Class
