' Builds the report side of the main form and supplies the VAT arithmetic the form uses.
' SetCriteria first clears the filter bar through HideOpts, then shows date pickers and up to two
' code drop-downs to match the parameters of the current report definition. ProcessUserOptions,
' RefeshCompanies, SortCodes and SetVersionInfo fill the skin, colours, font, company picker,
' VAT-rate list and version label from the profile and settings. BuildReportRibbon builds a
' Reports group of three drop-down buttons whose menu items carry their report in Tag, so the
' click handlers can open the matching viewer. Most methods catch their own errors and report them
' through ctErrorBox or ShowError.
Imports DevExpress.XtraBars
Imports galretiaCore.GalretiaModels
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports Microsoft.Data.SqlClient
Imports galretiaCore
Imports galretiaDBS

Partial Public Class Form1
  Inherits RibbonForm

  ''' <summary>
  ''' Shows only the filter controls the current report asks for; the parameter list is re-read from
  ''' CurrentDefv3 on every call, so it must run again whenever the report changes.
  ''' </summary>
  Private Sub SetCriteria()
    Try
      ' HideOpts must come first, because the Never test below decides which box a code parameter
      ' gets; if a box from the previous report were left visible, the first code would go to the
      ' second box.
      HideOpts()

      v3Params = CurrentDefv3.ExtractReportParams(False)

      For Each prm In v3Params
        Select Case prm.ParamName
          Case "SD", "DS"
            bedtpSD.Visibility = BarItemVisibility.Always
            bedtpSD.Caption = prm.ParamCaption
          Case "FD", "DF", "DT"
            bedtpFD.Visibility = BarItemVisibility.Always
            bedtpFD.Caption = prm.ParamCaption
          ' The first code parameter goes to box 0 and any later one goes to box 1. A third code
          ' would reuse the second box, leaving the last one's Tag and Caption in place, and Tag
          ' is how the chosen box is matched back to its parameter name.
          Case "CN", "CD", "SV", "SN", "ZN", "VE", "VR", "VN", "CO"
            If becboOpt1.Visibility = BarItemVisibility.Never Then
              LoadReportCodesV3(prm, 0)
              becboOpt1.Visibility = BarItemVisibility.Always
              becboOpt1.Tag = prm.ParamName
              becboOpt1.Caption = prm.ParamCaption
            Else
              LoadReportCodesV3(prm, 1)
              becboOpt2.Visibility = BarItemVisibility.Always
              becboOpt2.Tag = prm.ParamName
              becboOpt2.Caption = prm.ParamCaption
            End If
          ' These names, and any name not listed here, get no control on the bar.
          Case "SE", "PP"
            Continue For
          Case "ID", "UD"
            Continue For
        End Select
      Next

    Catch ex As Exception
      ctErrorBox(ex.Message & "In SetCriteria", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try

  End Sub

  ''' <summary>
  ''' Resets the filter bar to empty: both date pickers and both code boxes are hidden and the code
  ''' lists are cleared, so nothing from an earlier report is left.
  ''' </summary>
  Private Sub HideOpts()
    Try
      bedtpFD.Visibility = BarItemVisibility.Never
      bedtpSD.Visibility = BarItemVisibility.Never

      becboOpt1.Visibility = BarItemVisibility.Never
      cboOpt1.Items.Clear()
      becboOpt2.Visibility = BarItemVisibility.Never
      cboOpt2.Items.Clear()

    Catch ex As Exception
      ctErrorBox(ex.Message & " in HideOpts", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try

  End Sub

  ''' <summary>
  ''' Returns the gross minus the rounded VAT, for example rate 20 and gross 120 give VAT 20.00 and
  ''' net 100. A zero rate returns 0 rather than the gross, so callers must handle untaxed amounts
  ''' themselves.
  ''' </summary>
  Public Function GetNetFromGross(rt As Decimal, amt As Decimal) As Decimal
    If rt = Decimal.Zero Then Return Decimal.Zero
    If amt = Decimal.Zero Then Return Decimal.Zero
    '** the amt = GROSS
    Dim vAmt As Decimal
    vAmt = GetVatFromGross(rt, amt)
    Return amt - vAmt
  End Function

  ''' <summary>
  ''' Adds VAT on a net amount, for example rate 20 and net 50 give 50 * 0.20 = 10.00. Decimal.Round
  ''' uses banker's rounding, so a midpoint such as 0.125 becomes 0.12, and a negative amount gives
  ''' negative VAT.
  ''' </summary>
  Public Function GetTheVatToAdd(Vrt As Decimal, Damt As Decimal) As Decimal
    Try
      If Vrt = 0 Then Return 0
      If Damt = 0 Then Return 0
      'Vrt is the VAT RATE in integer as 20 for 20%
      '*** dAmo is the NETT amount
      Damt = Damt * (Vrt / 100)
      Return Decimal.Round(Damt, 2)
    Catch ex As Exception
      ctErrorBox(ex.Message & " in GetVatToAdd", MsgBoxStyle.ApplicationModal, "valroLia Error")
      Return Decimal.Zero
    End Try
  End Function

  ''' <summary>
  ''' Takes the VAT back out of a gross amount as gross * r / (1 + r); for example rate 20 and gross
  ''' 120 give 24 / 1.2 = 20.00. A zero rate or a zero amount returns 0 before any division.
  ''' </summary>
  Public Function GetVatFromGross(Vrt As Decimal, Damt As Decimal) As Decimal
    Try
      If Vrt = 0 Then Return 0
      If Damt = 0 Then Return 0
      'Vrt is the VAT RATE in integer as 20 for 20%  
      '*** dAmo is the GROSS amount
      Vrt = Vrt / 100
      Damt = (Damt * Vrt) / (1 + Vrt)
      Return Decimal.Round(Damt, 2)

    Catch ex As Exception
      ctErrorBox(ex.Message & " in GetVatFromGross", MsgBoxStyle.ApplicationModal, "valroLia Error")
      Return Decimal.Zero
    End Try
  End Function

  ''' <summary>
  ''' Applies the skin, the invoice status colours and the grid font from the profile, with the
  ''' user's saved settings taking priority over the profile.
  ''' </summary>
  Private Sub ProcessUserOptions()
    Try
      'set the DX Skin
      If String.IsNullOrEmpty(CentralApp.GenProfile.DefTheme) Then
        DefaultLookAndFeel1.LookAndFeel.SetSkinStyle("The Bezier", "Office Colorful")
      Else
        ' The theme is compared in lower case, so only "dark" in any casing selects the dark
        ' palette; an empty value, "system" or any other value falls back to Office Colorful.
        If CentralApp.GenProfile.DefTheme.ToLower = "system" Then
          DefaultLookAndFeel1.LookAndFeel.SetSkinStyle("The Bezier", "Office Colorful")
        ElseIf CentralApp.GenProfile.DefTheme.ToLower = "dark" Then
          DefaultLookAndFeel1.LookAndFeel.SetSkinStyle("The Bezier", "Office Black")
        Else
          DefaultLookAndFeel1.LookAndFeel.SetSkinStyle("The Bezier", "Office Colorful")
        End If
      End If

      'Set the Colors for coding invoices
      If My.Settings.CancColor = Nothing Then
        My.Settings.CancColor = CentralApp.GenProfile.WarningColor
        CanceledInvColor = My.Settings.CancColor
      Else
        CanceledInvColor = My.Settings.CancColor
      End If

      If My.Settings.InvalidColor = Nothing Then
        My.Settings.InvalidColor = CentralApp.GenProfile.WarningColor
        InvalidInvColor = My.Settings.InvalidColor
      Else
        InvalidInvColor = My.Settings.InvalidColor
      End If

      If My.Settings.PostColor = Nothing Then
        My.Settings.PostColor = CentralApp.GenProfile.GoodColor
        PostedInvColor = My.Settings.PostColor
      Else
        PostedInvColor = My.Settings.PostColor
      End If

      If My.Settings.WarningTextColor = Nothing Then
        My.Settings.WarningTextColor = CentralApp.GenProfile.WarningColor
        WarningTextColor = My.Settings.WarningTextColor
      Else
        WarningTextColor = My.Settings.WarningTextColor
      End If

      ' The colour editors show the values now in use, so the user starts editing from what the
      ' grid is actually using.
      beColCancInv.EditValue = CanceledInvColor
      beColInvalidInv.EditValue = InvalidInvColor
      beColPosted.EditValue = PostedInvColor
      beColWarnText.EditValue = WarningTextColor

      'Set the Default Font if it's changed
      defFont = New Font(GridView1.Appearance.Row.Font.FontFamily.Name, CSng(CentralApp.GenProfile.DefFontSize))
      italicFont = New Font(defFont.FontFamily, defFont.Size, FontStyle.Italic)
      GridView1.Appearance.Row.Font = defFont
    Catch ex As Exception
      ShowError(ex)
    End Try

  End Sub

  ''' <summary>
  ''' Fills the company picker with a placeholder at index 0 (id 0) followed by the configured
  ''' companies, and sets UseLinkRef from how many companies there are. If InvSettings is Nothing,
  ''' the picker is left as it was.
  ''' </summary>
  Private Sub RefeshCompanies()
    'to get the companies and the Year
    Dim myCo As galretiaCompany
    Try
      If InvSettings Is Nothing Then Exit Sub

      gbCompanies.Visible = False
      cboCompanies.Properties.Items.Clear()
      'add one for no company = all companies val = 0  
      myCo = New galretiaCompany With {
        .CompanyName = "No Company",
        .CompanyId = 0
     }
      cboCompanies.Properties.Items.Add(myCo)

      Dim recount As Integer
      recount = 0
      'add the company's = val is the ID
      If InvSettings.Companies IsNot Nothing Then
        For Each comp In InvSettings.Companies
          cboCompanies.Properties.Items.Add(comp)
          recount += 1
        Next
      End If

      ' recount counts only the real companies, not the placeholder. With exactly one company
      ' UseLinkRef is True and that company is preselected through index 1. With several, the
      ' picker group is shown, New Batch is hidden and the first real company is preselected. With
      ' none, the placeholder is selected.
      If recount > 1 Then
        UseLinkRef = False
      Else
        UseLinkRef = True
      End If

      If recount > 0 Then
        cboCompanies.EditValue = cboCompanies.Properties.Items.Item(1)
        If recount > 1 Then
          gbCompanies.Visible = True
          btnNewBatch.Visibility = BarItemVisibility.Never
        End If
      Else
        cboCompanies.EditValue = cboCompanies.Properties.Items.Item(0)
      End If

    Catch ex As Exception
      ctErrorBox(ex.Message & "In  RefeshCompanies", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try
  End Sub

  ''' <summary>
  ''' Runs its body only while VatRates is Nothing, so the rate combo is filled once and a repeated
  ''' call cannot add the rates twice.
  ''' </summary>
  Private Sub SortCodes()
    Try
      If VatRates Is Nothing Then
        Dim codes = CentralApp.Manager.GetCodeList(ctxCore.CtxModels.ctxConstants.ctxCodeTypes.VatType)
        If codes IsNot Nothing Then
          If codes.Count > 0 Then
            VatRates = New List(Of Double)
            For Each cd In codes
              ' A VAT code is its rate ("20"); the system codes are loaded without a Value. Codes
              ' that are not numeric are left out.
              If IsNumeric(cd.ctCode) Then
                VatRates.Add(CDbl(cd.ctCode))
              End If
            Next
          End If
        End If

        ' The 0.00 fallback is used only when the code list is missing or empty. If codes exist
        ' but none is numeric, VatRates stays an empty list and the combo gets no entries.
        If VatRates Is Nothing Then
          'make sure
          VatRates = New List(Of Double)
          VatRates.Add(0.00)
        End If

        cboVatRates.Items.AddRange(VatRates)


      End If
    Catch ex As Exception
      ctErrorBox(ex.Message & " in SortCodes", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try

  End Sub

  ''' <summary>
  ''' Any failure here is swallowed, leaving the label caption as it was.
  ''' </summary>
  Private Sub SetVersionInfo()
    Try
      lbVer.Hint = "valroLia Version"

      'strip the +Thex from the version for display => only if the build comes through buildops
      Dim verStr = Application.ProductVersion
      ' For a version such as "1.4.2+abc123" the caption becomes "1.4.2"; a version with no '+'
      ' comes through unchanged, because Split then returns the whole string.
      Dim myparts() = verStr.Split("+"c)
      lbVer.Caption = myparts(0)

    Catch

    End Try
  End Sub

  ''' <summary>
  ''' Builds the Quick Reports drop-down: each quick report from the central report service becomes
  ''' a popup entry whose Tag holds its menu item. mnuG is kept in a field so the click handler can
  ''' close the popup.
  ''' </summary>
  Private Sub AddQuickReports()
    Try
      Dim bb As BarSubItem
      Dim readerList As List(Of ctxCore.Models.ctxReportMenuItem) = Nothing

      btnQuickReports = New BarButtonItem With {.Caption = "Quick Reports"}
      btnQuickReports.ImageOptions.SvgImage = SvgImageCollection1(2)
      btnQuickReports.RibbonStyle = RibbonItemStyles.Large

      If CentralApp.CentralReports IsNot Nothing Then
        readerList = CentralApp.CentralReports.GetWorkspaceQuickReports("valroLia", ctxCore.Models.ctxReportingOptions.ctxReportTypes.QuickReport)
      End If

      btnQuickReports.ButtonStyle = BarButtonStyle.DropDown
      mnuG = New PopupMenu
      mnuG.Ribbon = Ribbon

      btnQuickReports.DropDownControl = mnuG
      btnQuickReports.ActAsDropDown = True
      btnQuickReports.DropDownEnabled = True

      If readerList IsNot Nothing Then
        For Each q In readerList
          bb = New BarSubItem With {.Caption = q.MenuName}
          bb.AllowDrawArrow = DevExpress.Utils.DefaultBoolean.False
          bb.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.False
          ' The click handler reads the menu item back from Tag with DirectCast, so Tag must hold
          ' a galretiaReportMenuItem.
          bb.Tag = q
          bb.Glyph = btnQuickReports.Glyph
          AddHandler bb.ItemClick, AddressOf GridMenuClickV3

          mnuG.AddItem(bb)
        Next
      End If

      ' The button is still added to the group when there are no entries, for example when
      ' CentralReports is Nothing, but it is disabled.
      If mnuG.ItemLinks.Count < 1 Then
        btnQuickReports.Enabled = False
      End If

      ReportGroup.ItemLinks.Add(btnQuickReports)

    Catch ex As Exception
      ctErrorBox(ex.Message & " in AddQuickReports", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try

  End Sub

  ''' <summary>
  ''' Opens the clicked quick report in a frmQReport owned by this form; the report comes from the
  ''' item's Tag, so an item whose Tag holds another type makes DirectCast throw, and the error goes
  ''' to the message box.
  ''' </summary>
  Private Sub GridMenuClickV3(sender As Object, e As ItemClickEventArgs)

    Dim q As ctxCore.Models.ctxReportMenuItem = Nothing

    Try
      q = DirectCast(e.Item.Tag, ctxCore.Models.ctxReportMenuItem)

      ' The form is disposed as soon as ShowCtxReportV3 returns.
      Using grfm As New frmQReport
        mnuG.HidePopup()
        grfm.Owner = Me
        grfm.ShowCtxReportV3(q, True, Nothing)
      End Using

    Catch ex As Exception
      ctErrorBox(ex.Message & " in QReportsMenuClickV3", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try

  End Sub

  ''' <summary>
  ''' Same pattern as AddQuickReports, but for ctxWrite documents, using mnuL and
  ''' LettersMenuClickV3.
  ''' </summary>
  Private Sub AddLetterReports()
    Try
      Dim bb As BarSubItem
      btnAllLetters = New BarButtonItem With {.Caption = "galretiaWrite"}
      btnAllLetters.ImageOptions.SvgImage = SvgImageCollection1(3)
      btnAllLetters.RibbonStyle = RibbonItemStyles.Large

      Dim readerList As List(Of ctxCore.Models.ctxReportMenuItem) = Nothing

      If CentralApp.CentralReports IsNot Nothing Then
        readerList = CentralApp.CentralReports.GetWorkspaceQuickReports("valroLia", ctxCore.Models.ctxReportingOptions.ctxReportTypes.ctxWrite)
      End If

      btnAllLetters.ButtonStyle = BarButtonStyle.DropDown
      mnuL = New PopupMenu
      mnuL.Ribbon = Ribbon

      btnAllLetters.DropDownControl = mnuL
      btnAllLetters.ActAsDropDown = True
      btnAllLetters.DropDownEnabled = True

      If readerList IsNot Nothing Then
        For Each lt In readerList
          bb = New BarSubItem With {.Caption = lt.MenuName}
          bb.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.False
          bb.Glyph = btnAllLetters.Glyph
          bb.Tag = lt
          bb.AllowDrawArrow = DevExpress.Utils.DefaultBoolean.False
          AddHandler bb.ItemClick, AddressOf LettersMenuClickV3

          mnuL.AddItem(bb)
        Next
      End If

      If mnuL.ItemLinks.Count < 1 Then
        btnAllLetters.Enabled = False
      End If

      ReportGroup.ItemLinks.Add(btnAllLetters)

    Catch ex As Exception
      ctErrorBox(ex.Message & " in AddLetterReports", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try

  End Sub

  ''' <summary>
  ''' Reads the clicked ctxWrite item from Tag, closes the letters popup and hands the item to a new
  ''' frmWriteRib.
  ''' </summary>
  Private Sub LettersMenuClickV3(sender As Object, e As ItemClickEventArgs)
    Dim q As ctxCore.Models.ctxReportMenuItem = Nothing

    Try
      q = DirectCast(e.Item.Tag, ctxCore.Models.ctxReportMenuItem)

      Using ltf As New frmWriteRib
        mnuL.HidePopup()
        ltf.WriteLetterV3Async(q, True, Nothing)
      End Using

    Catch ex As Exception
      ctErrorBox(ex.Message & " in ReportsMenuClick", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern again for XtraReport entries, using mnuR and XTRAMenuClickV3.
  ''' </summary>
  Private Sub AddXTRAReports()
    Dim bb As BarSubItem

    Try
      btnAllXtraReports = New BarButtonItem With {.Caption = "ctXtra Reports"}
      btnAllXtraReports.ImageOptions.SvgImage = SvgImageCollection1(4)
      btnAllXtraReports.RibbonStyle = RibbonItemStyles.Large

      Dim readerList As List(Of ctxCore.Models.ctxReportMenuItem) = Nothing

      If CentralApp.CentralReports IsNot Nothing Then
        readerList = CentralApp.CentralReports.GetWorkspaceQuickReports("valroLia", ctxCore.Models.ctxReportingOptions.ctxReportTypes.XtraReport)
      End If

      btnAllXtraReports.ButtonStyle = BarButtonStyle.DropDown
      mnuR = New PopupMenu
      mnuR.Ribbon = Ribbon

      btnAllXtraReports.DropDownControl = mnuR
      btnAllXtraReports.ActAsDropDown = True
      btnAllXtraReports.DropDownEnabled = True

      If readerList IsNot Nothing Then
        For Each r In readerList
          bb = New BarSubItem With {.Caption = r.MenuName}
          bb.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.False
          bb.Glyph = btnAllXtraReports.Glyph
          bb.Tag = r
          bb.AllowDrawArrow = DevExpress.Utils.DefaultBoolean.False
          AddHandler bb.ItemClick, AddressOf XTRAMenuClickV3

          mnuR.AddItem(bb)
        Next
      End If

      If mnuR.ItemLinks.Count < 1 Then
        btnAllXtraReports.Enabled = False
      End If

      ReportGroup.ItemLinks.Add(btnAllXtraReports)

    Catch ex As Exception
      ctErrorBox(ex.Message & " in AddXTRAReports", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try
  End Sub

  ''' <summary>
  ''' The group is created only once, but each call builds three new buttons and adds the group to
  ''' RibbonPage3 again. The buttons appear in the order they are added: Quick Reports,
  ''' galretiaWrite, then ctXtra Reports.
  ''' </summary>
  Private Sub BuildReportRibbon()
    Try
      If ReportGroup Is Nothing Then
        ReportGroup = New RibbonPageGroup("Reports")
        ReportGroup.ShowCaptionButton = False
      End If

      AddQuickReports()
      AddLetterReports()
      AddXTRAReports()

      ' The group is attached to the page only after all three buttons are in it.
      RibbonPage3.Groups.Add(ReportGroup)
    Catch ex As Exception
      ctErrorBox(ex.Message & " in BuildReportRibbon", MsgBoxStyle.ApplicationModal, "valroLia Error")
    End Try

  End Sub

End Class
