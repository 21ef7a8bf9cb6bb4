' Shows and fills the ribbon's report-criteria editors from the parameters of the current report
' definition, then, when an automatic criteria object is present, copies its saved values into
' them. SetCriteria walks the parameters and picks an editor for each: start date, finish date, a
' free-text box, or one of two combo boxes. LoadReportCodesV3 fills the combo chosen by its OptNr
' argument and preselects that combo's first item. The combos are filled before any saved value is
' matched against their items. SetCriteria relies on becboOpt1 being hidden when it starts,
' because that visibility decides which combo a list parameter goes to.
Imports System.CodeDom.Compiler
Imports System.Net.Mail
Imports ctxCore
Imports telriNex
Imports telriNex.Models
Imports DevExpress.XtraBars
Imports DevExpress.XtraPrinting

Partial Public Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Because this is an Async Sub, callers cannot await it, so code after the call may run while
    ''' the combos are still loading. Any exception raised after an Await is reported by the Catch
    ''' below.
    ''' </summary>
    Private Async Sub SetCriteria()
        HideOpts()
        v3Params = CurrentDefv3.ExtractReportParams(False)
        ' A non-empty success procedure name is shown as "Confirmation Required"; an empty one
        ' gives the other caption.
        If (CurrentDefv3.SuccessProcName.Length > 0) Then
            bcSucessSQL.Caption = "Confirmation Required"
        Else
            bcSucessSQL.Caption = "No Confirmation Required"
        End If

        Try
            For Each pm In v3Params
                Select Case pm.ParamName
                    ' Alias names share one editor, so "SD" and "DS" both drive the start-date
                    ' box, and a later alias overwrites the earlier caption.
                    Case "SD", "DS"
                        bedtpSD.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                        bedtpSD.Caption = pm.ParamCaption
                    Case "FD", "DF", "DT"
                        bedtpFD.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                        bedtpFD.Caption = pm.ParamCaption
                    Case "CN", "CD", "SV", "SN", "ZN", "VE",
                            "VR", "VN", "CO", "RT", "CI"
                        ' The first list parameter goes to combo 1 and the next to combo 2. Any
                        ' further list parameter also goes to combo 2, adding its items after the
                        ' existing ones and replacing its tag and caption.
                        If becboOpt1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never Then
                            ' The list is awaited before the combo is shown, so it appears already
                            ' filled with its first item selected.
                            Await LoadReportCodesV3(pm, 0)
                            becboOpt1.Visibility = BarItemVisibility.Always
                            becboOpt1.Tag = pm.ParamName
                            becboOpt1.Caption = pm.ParamCaption
                        Else
                            Await LoadReportCodesV3(pm, 1)
                            becboOpt2.Visibility = BarItemVisibility.Always
                            becboOpt2.Tag = pm.ParamName
                            becboOpt2.Caption = pm.ParamCaption
                        End If
                    ' These names get no editor at all.
                    Case "SE", "PP"
                        Continue For
                    Case "ID", "UD"
                        ' With automatic criteria, no ID box is shown; UserId and RecId are copied
                        ' from the criteria object further down.
                        If MyAutoCriteria Is Nothing Then
                            beTxtOpt.Caption = "Enter ID"
                            beTxtOpt.Visibility = BarItemVisibility.Always
                            If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                                beTxtOpt.Caption = pm.ParamCaption
                            End If
                            beTxtOpt.Tag = pm.ParamName
                        End If
                    ' Number parameters share beTxtOpt with IDs and unknown names, so the last
                    ' such parameter processed sets its caption and tag.
                    Case "NR", "NS", "ND"
                        beTxtOpt.Caption = "Enter Number"
                        beTxtOpt.Visibility = BarItemVisibility.Always
                        If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                            beTxtOpt.Caption = pm.ParamCaption
                        End If
                        beTxtOpt.Tag = pm.ParamName
                    ' Unrecognised names still get the text box, even when automatic criteria are
                    ' present.
                    Case Else
                        beTxtOpt.Caption = "Enter ID"
                        beTxtOpt.Visibility = BarItemVisibility.Always
                        If Not String.IsNullOrEmpty(pm.ParamCaption) Then
                            beTxtOpt.Caption = pm.ParamCaption
                        End If
                        beTxtOpt.Tag = pm.ParamName
                End Select
            Next
            ' Saved values go only into editors made visible above, so editors that are not used
            ' stay untouched.
            If MyAutoCriteria Is Nothing = False Then
                Dim CatchCriteria = MyAutoCriteria
                UserId = CatchCriteria.UserId
                RecId = CatchCriteria.RecId
                If bedtpSD.Visibility = BarItemVisibility.Always Then
                    bedtpSD.EditValue = CatchCriteria.StartDate
                End If
                If bedtpFD.Visibility = BarItemVisibility.Always Then
                    bedtpFD.EditValue = CatchCriteria.FinishDate
                End If
                If becboOpt1.Visibility = BarItemVisibility.Always Then
                    If cboOpt1.Items.Count > 0 Then
                        ' Items are matched by Value, and the whole item becomes the EditValue. If
                        ' nothing matches, the first item preselected by LoadReportCodesV3 stays
                        ' selected.
                        For Each cboItem In cboOpt1.Items
                            If cboItem.Value = CatchCriteria.CboOpt1 Then
                                becboOpt1.EditValue = cboItem
                                Exit For
                            End If
                        Next
                    End If
                End If
                If becboOpt2.Visibility = BarItemVisibility.Always Then
                    If cboOpt2.Items.Count > 0 Then
                        For Each cboItem In cboOpt2.Items
                            If cboItem.Value = CatchCriteria.CboOpt2 Then
                                becboOpt2.EditValue = cboItem
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' The saved free text fills the one text box, whichever ID, number or other
                ' parameter claimed it.
                If beTxtOpt.Visibility = BarItemVisibility.Always Then
                    beTxtOpt.EditValue = CatchCriteria.RepText
                End If
            End If
        Catch ex As Exception
            ctErrorBox(ex.Message + "In SetCriteria", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when a source list was found and added to the combo. It returns False for
    ''' a null source, an exception, or a name with no case here. For example, "RT" is routed here
    ''' by SetCriteria but matches no case, so its combo is shown with no items and the result is
    ''' False.
    ''' </summary>
    Private Async Function LoadReportCodesV3(pm As ctxCore.Models.ctxParam, OptNr As Integer) As Task(Of Boolean)
        Try
            Select Case pm.ParamName
                Case "CN", "CD"
                    ' The code list is looked up by the parameter's CodeType, so "CN" and "CD" can
                    ' load different lists.
                    Dim _codeList = CentralApp.Manager.GetCodeList(pm.CodeType)
                    If _codeList IsNot Nothing Then
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(_codeList.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(_codeList.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        Return True
                    End If
                Case "SV", "SN"
                    If CentralApp.Manager.AppServices IsNot Nothing Then
                        ' Each service becomes a code with ctService as its display text and
                        ' ServiceId as its value. A saved combo value is therefore compared
                        ' against service ids.
                        Dim _codeList As New List(Of Models.AppCode)
                        Dim _ac As Models.AppCode
                        For Each itm In CentralApp.Manager.AppServices
                            _ac = New Models.AppCode
                            _ac.ctCode = itm.ctService
                            _ac.Value = itm.ServiceId
                            _codeList.Add(_ac)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(_codeList.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(_codeList.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        Return True
                    End If
                Case "ZN"
                    If CentralApp.Manager.AppZones IsNot Nothing Then
                        Dim _codeList As New List(Of Models.AppCode)
                        Dim _ac As Models.AppCode
                        ' Zones are plain values, so each zone is used as both the text and the
                        ' value.
                        For Each itm In CentralApp.Manager.AppZones
                            _ac = New Models.AppCode
                            _ac.ctCode = itm
                            _ac.Value = itm
                            _codeList.Add(_ac)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(_codeList.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(_codeList.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        Return True
                    End If
                Case "VE", "VR", "VN"
                    ' The vehicle cache is refreshed before VehCF is read, so the combo lists the
                    ' current vehicles.
                    Await CentralApp.RefeshVehicles
                    If CentralApp.VehCF IsNot Nothing Then
                        Dim _codeList As New List(Of Models.AppCode)
                        Dim _ac As Models.AppCode
                        For Each itm In CentralApp.VehCF
                            _ac = New Models.AppCode
                            _ac.ctCode = itm.Text
                            _ac.Value = itm.Value
                            _codeList.Add(_ac)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(_codeList.ToArray)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(_codeList.ToArray)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        Return True
                    End If
                Case "CO", "CI"

                    If InvSettings.Companies IsNot Nothing Then
                        Dim _codeList As New List(Of Models.AppCode)
                        Dim _ac As Models.AppCode
                        ' Each company appears under its name but carries CompanyId as its value.
                        For Each itm In InvSettings.Companies
                            _ac = New Models.AppCode
                            _ac.ctCode = itm.CompanyName
                            _ac.Value = itm.CompanyId
                            _codeList.Add(_ac)
                        Next
                        If OptNr = 0 Then
                            cboOpt1.Items.AddRange(_codeList)
                            becboOpt1.EditValue = cboOpt1.Items(0)
                        Else
                            cboOpt2.Items.AddRange(_codeList)
                            becboOpt2.EditValue = cboOpt2.Items(0)
                        End If
                        Return True
                    End If
            End Select
        Catch ex As Exception
            ' The error is shown to the user and control falls through to return False.
            ctErrorBox(ex.Message + " in LoadReportCodesV3", MsgBoxStyle.ApplicationModal, "valroLia Error")
        End Try
        Return False
    End Function


End Class
