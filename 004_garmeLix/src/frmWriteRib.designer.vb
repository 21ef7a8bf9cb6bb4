Imports DevExpress.XtraBars
Partial Class frmWriteRib
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWriteRib))
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.ApplicationMenu1 = New DevExpress.XtraBars.Ribbon.ApplicationMenu(Me.components)
        Me.btnEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.btnConvertFromOld = New DevExpress.XtraBars.BarButtonItem()
        Me.btnClose = New DevExpress.XtraBars.BarButtonItem()
        Me.ChangeFontNameItem1 = New DevExpress.XtraRichEdit.UI.ChangeFontNameItem()
        Me.RepositoryItemFontEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemFontEdit()
        Me.ChangeFontColorItem1 = New DevExpress.XtraRichEdit.UI.ChangeFontColorItem()
        Me.ChangeFontBackColorItem1 = New DevExpress.XtraRichEdit.UI.ChangeFontBackColorItem()
        Me.ToggleFontBoldItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontBoldItem()
        Me.ToggleFontItalicItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontItalicItem()
        Me.ToggleFontUnderlineItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontUnderlineItem()
        Me.ToggleFontDoubleUnderlineItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontDoubleUnderlineItem()
        Me.ToggleFontStrikeoutItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontStrikeoutItem()
        Me.ToggleFontDoubleStrikeoutItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontDoubleStrikeoutItem()
        Me.ToggleFontSuperscriptItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontSuperscriptItem()
        Me.ToggleFontSubscriptItem1 = New DevExpress.XtraRichEdit.UI.ToggleFontSubscriptItem()
        Me.FontSizeIncreaseItem1 = New DevExpress.XtraRichEdit.UI.FontSizeIncreaseItem()
        Me.FontSizeDecreaseItem1 = New DevExpress.XtraRichEdit.UI.FontSizeDecreaseItem()
        Me.ShowFontFormItem1 = New DevExpress.XtraRichEdit.UI.ShowFontFormItem()
        Me.ToggleParagraphAlignmentLeftItem1 = New DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentLeftItem()
        Me.ToggleParagraphAlignmentCenterItem1 = New DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentCenterItem()
        Me.ToggleParagraphAlignmentRightItem1 = New DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentRightItem()
        Me.ToggleParagraphAlignmentJustifyItem1 = New DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentJustifyItem()
        Me.ToggleNumberingListItem1 = New DevExpress.XtraRichEdit.UI.ToggleNumberingListItem()
        Me.ToggleBulletedListItem1 = New DevExpress.XtraRichEdit.UI.ToggleBulletedListItem()
        Me.ToggleMultiLevelListItem1 = New DevExpress.XtraRichEdit.UI.ToggleMultiLevelListItem()
        Me.DecreaseIndentItem1 = New DevExpress.XtraRichEdit.UI.DecreaseIndentItem()
        Me.IncreaseIndentItem1 = New DevExpress.XtraRichEdit.UI.IncreaseIndentItem()
        Me.ToggleShowWhitespaceItem1 = New DevExpress.XtraRichEdit.UI.ToggleShowWhitespaceItem()
        Me.ShowParagraphFormItem1 = New DevExpress.XtraRichEdit.UI.ShowParagraphFormItem()
        Me.CutItem1 = New DevExpress.XtraRichEdit.UI.CutItem()
        Me.CopyItem1 = New DevExpress.XtraRichEdit.UI.CopyItem()
        Me.PasteItem1 = New DevExpress.XtraRichEdit.UI.PasteItem()
        Me.FileNewItem1 = New DevExpress.XtraRichEdit.UI.FileNewItem()
        Me.FileOpenItem1 = New DevExpress.XtraRichEdit.UI.FileOpenItem()
        Me.UndoItem1 = New DevExpress.XtraRichEdit.UI.UndoItem()
        Me.RedoItem1 = New DevExpress.XtraRichEdit.UI.RedoItem()
        Me.FindItem1 = New DevExpress.XtraRichEdit.UI.FindItem()
        Me.ReplaceItem1 = New DevExpress.XtraRichEdit.UI.ReplaceItem()
        Me.ChangeStyleItem1 = New DevExpress.XtraRichEdit.UI.ChangeStyleItem()
        Me.RepositoryItemRichEditStyleEdit1 = New DevExpress.XtraRichEdit.Design.RepositoryItemRichEditStyleEdit()
        Me.rtfTemplate = New DevExpress.XtraRichEdit.RichEditControl()
        Me.ZoomOutItem1 = New DevExpress.XtraRichEdit.UI.ZoomOutItem()
        Me.ZoomInItem1 = New DevExpress.XtraRichEdit.UI.ZoomInItem()
        Me.InsertPictureItem1 = New DevExpress.XtraRichEdit.UI.InsertPictureItem()
        Me.InsertMergeFieldItem1 = New DevExpress.XtraRichEdit.UI.InsertMergeFieldItem()
        Me.ShowAllFieldCodesItem1 = New DevExpress.XtraRichEdit.UI.ShowAllFieldCodesItem()
        Me.ShowAllFieldResultsItem1 = New DevExpress.XtraRichEdit.UI.ShowAllFieldResultsItem()
        Me.ToggleViewMergedDataItem1 = New DevExpress.XtraRichEdit.UI.ToggleViewMergedDataItem()
        Me.becboReports = New DevExpress.XtraBars.BarEditItem()
        Me.cboReports = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.bedtpSD = New DevExpress.XtraBars.BarEditItem()
        Me.dtpSD = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.bedtpFD = New DevExpress.XtraBars.BarEditItem()
        Me.dtpFD = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.becboOpt1 = New DevExpress.XtraBars.BarEditItem()
        Me.cboOpt1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.becboOpt2 = New DevExpress.XtraBars.BarEditItem()
        Me.cboOpt2 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.beTxtOpt = New DevExpress.XtraBars.BarEditItem()
        Me.txtOpt = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.btnRunReport = New DevExpress.XtraBars.BarButtonItem()
        Me.becboTemplates = New DevExpress.XtraBars.BarEditItem()
        Me.cboTemplates = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.lbRecordCount = New DevExpress.XtraBars.BarStaticItem()
        Me.lbReportName = New DevExpress.XtraBars.BarStaticItem()
        Me.lbReportPath = New DevExpress.XtraBars.BarStaticItem()
        Me.InsertPageBreakItem1 = New DevExpress.XtraRichEdit.UI.InsertPageBreakItem()
        Me.FileNewItem2 = New DevExpress.XtraRichEdit.UI.FileNewItem()
        Me.FileOpenItem2 = New DevExpress.XtraRichEdit.UI.FileOpenItem()
        Me.QuickPrintItem1 = New DevExpress.XtraRichEdit.UI.QuickPrintItem()
        Me.PrintItem1 = New DevExpress.XtraRichEdit.UI.PrintItem()
        Me.PrintPreviewItem1 = New DevExpress.XtraRichEdit.UI.PrintPreviewItem()
        Me.UndoItem2 = New DevExpress.XtraRichEdit.UI.UndoItem()
        Me.RedoItem2 = New DevExpress.XtraRichEdit.UI.RedoItem()
        Me.btnLoadData = New DevExpress.XtraBars.BarButtonItem()
        Me.btnMakeMulti = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSaveTemplateAs = New DevExpress.XtraBars.BarButtonItem()
        Me.btnFirstRecord = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPreviousRecord = New DevExpress.XtraBars.BarButtonItem()
        Me.btnNextRecord = New DevExpress.XtraBars.BarButtonItem()
        Me.btnLastRecord = New DevExpress.XtraBars.BarButtonItem()
        Me.lbCurrentRecord = New DevExpress.XtraBars.BarStaticItem()
        Me.btnAddTodaysDate = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAddCreateDate = New DevExpress.XtraBars.BarButtonItem()
        Me.ChangeTableCellsShadingItem1 = New DevExpress.XtraRichEdit.UI.ChangeTableCellsShadingItem()
        Me.ChangeTableBordersItem1 = New DevExpress.XtraRichEdit.UI.ChangeTableBordersItem()
        Me.ToggleTableCellsBottomBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomBorderItem()
        Me.ToggleTableCellsTopBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsTopBorderItem()
        Me.ToggleTableCellsLeftBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsLeftBorderItem()
        Me.ToggleTableCellsRightBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsRightBorderItem()
        Me.ResetTableCellsAllBordersItem1 = New DevExpress.XtraRichEdit.UI.ResetTableCellsAllBordersItem()
        Me.ToggleTableCellsAllBordersItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsAllBordersItem()
        Me.ToggleTableCellsOutsideBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsOutsideBorderItem()
        Me.ToggleTableCellsInsideBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsInsideBorderItem()
        Me.ToggleTableCellsInsideHorizontalBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsInsideHorizontalBorderItem()
        Me.ToggleTableCellsInsideVerticalBorderItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsInsideVerticalBorderItem()
        Me.ToggleShowTableGridLinesItem1 = New DevExpress.XtraRichEdit.UI.ToggleShowTableGridLinesItem()
        Me.ChangeTableBorderLineStyleItem1 = New DevExpress.XtraRichEdit.UI.ChangeTableBorderLineStyleItem()
        Me.RepositoryItemBorderLineStyle1 = New DevExpress.XtraRichEdit.Forms.Design.RepositoryItemBorderLineStyle()
        Me.ChangeTableBorderLineWeightItem1 = New DevExpress.XtraRichEdit.UI.ChangeTableBorderLineWeightItem()
        Me.RepositoryItemBorderLineWeight1 = New DevExpress.XtraRichEdit.Forms.Design.RepositoryItemBorderLineWeight()
        Me.ChangeTableBorderColorItem1 = New DevExpress.XtraRichEdit.UI.ChangeTableBorderColorItem()
        Me.SelectTableElementsItem1 = New DevExpress.XtraRichEdit.UI.SelectTableElementsItem()
        Me.SelectTableCellItem1 = New DevExpress.XtraRichEdit.UI.SelectTableCellItem()
        Me.SelectTableColumnItem1 = New DevExpress.XtraRichEdit.UI.SelectTableColumnItem()
        Me.SelectTableRowItem1 = New DevExpress.XtraRichEdit.UI.SelectTableRowItem()
        Me.SelectTableItem1 = New DevExpress.XtraRichEdit.UI.SelectTableItem()
        Me.DeleteTableElementsItem1 = New DevExpress.XtraRichEdit.UI.DeleteTableElementsItem()
        Me.ShowDeleteTableCellsFormItem1 = New DevExpress.XtraRichEdit.UI.ShowDeleteTableCellsFormItem()
        Me.DeleteTableColumnsItem1 = New DevExpress.XtraRichEdit.UI.DeleteTableColumnsItem()
        Me.DeleteTableRowsItem1 = New DevExpress.XtraRichEdit.UI.DeleteTableRowsItem()
        Me.DeleteTableItem1 = New DevExpress.XtraRichEdit.UI.DeleteTableItem()
        Me.InsertTableRowAboveItem1 = New DevExpress.XtraRichEdit.UI.InsertTableRowAboveItem()
        Me.InsertTableRowBelowItem1 = New DevExpress.XtraRichEdit.UI.InsertTableRowBelowItem()
        Me.InsertTableColumnToLeftItem1 = New DevExpress.XtraRichEdit.UI.InsertTableColumnToLeftItem()
        Me.InsertTableColumnToRightItem1 = New DevExpress.XtraRichEdit.UI.InsertTableColumnToRightItem()
        Me.ShowInsertTableCellsFormItem1 = New DevExpress.XtraRichEdit.UI.ShowInsertTableCellsFormItem()
        Me.MergeTableCellsItem1 = New DevExpress.XtraRichEdit.UI.MergeTableCellsItem()
        Me.ShowSplitTableCellsForm1 = New DevExpress.XtraRichEdit.UI.ShowSplitTableCellsForm()
        Me.SplitTableItem1 = New DevExpress.XtraRichEdit.UI.SplitTableItem()
        Me.ToggleTableCellsTopLeftAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsTopLeftAlignmentItem()
        Me.ToggleTableCellsTopCenterAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsTopCenterAlignmentItem()
        Me.ToggleTableCellsTopRightAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsTopRightAlignmentItem()
        Me.ToggleTableCellsMiddleLeftAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsMiddleLeftAlignmentItem()
        Me.ToggleTableCellsMiddleCenterAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsMiddleCenterAlignmentItem()
        Me.ToggleTableCellsMiddleRightAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsMiddleRightAlignmentItem()
        Me.ToggleTableCellsBottomLeftAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomLeftAlignmentItem()
        Me.ToggleTableCellsBottomCenterAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomCenterAlignmentItem()
        Me.ToggleTableCellsBottomRightAlignmentItem1 = New DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomRightAlignmentItem()
        Me.GoToPageHeaderItem1 = New DevExpress.XtraRichEdit.UI.GoToPageHeaderItem()
        Me.GoToPageFooterItem1 = New DevExpress.XtraRichEdit.UI.GoToPageFooterItem()
        Me.GoToNextHeaderFooterItem1 = New DevExpress.XtraRichEdit.UI.GoToNextHeaderFooterItem()
        Me.GoToPreviousHeaderFooterItem1 = New DevExpress.XtraRichEdit.UI.GoToPreviousHeaderFooterItem()
        Me.ToggleLinkToPreviousItem1 = New DevExpress.XtraRichEdit.UI.ToggleLinkToPreviousItem()
        Me.ToggleDifferentFirstPageItem1 = New DevExpress.XtraRichEdit.UI.ToggleDifferentFirstPageItem()
        Me.ToggleDifferentOddAndEvenPagesItem1 = New DevExpress.XtraRichEdit.UI.ToggleDifferentOddAndEvenPagesItem()
        Me.ClosePageHeaderFooterItem1 = New DevExpress.XtraRichEdit.UI.ClosePageHeaderFooterItem()
        Me.InsertTableItem1 = New DevExpress.XtraRichEdit.UI.InsertTableItem()
        Me.InsertBookmarkItem1 = New DevExpress.XtraRichEdit.UI.InsertBookmarkItem()
        Me.InsertHyperlinkItem1 = New DevExpress.XtraRichEdit.UI.InsertHyperlinkItem()
        Me.EditPageHeaderItem1 = New DevExpress.XtraRichEdit.UI.EditPageHeaderItem()
        Me.EditPageFooterItem1 = New DevExpress.XtraRichEdit.UI.EditPageFooterItem()
        Me.InsertPageNumberItem1 = New DevExpress.XtraRichEdit.UI.InsertPageNumberItem()
        Me.InsertPageCountItem1 = New DevExpress.XtraRichEdit.UI.InsertPageCountItem()
        Me.InsertSymbolItem1 = New DevExpress.XtraRichEdit.UI.InsertSymbolItem()
        Me.ChangeSectionPageMarginsItem1 = New DevExpress.XtraRichEdit.UI.ChangeSectionPageMarginsItem()
        Me.SetNormalSectionPageMarginsItem1 = New DevExpress.XtraRichEdit.UI.SetNormalSectionPageMarginsItem()
        Me.SetNarrowSectionPageMarginsItem1 = New DevExpress.XtraRichEdit.UI.SetNarrowSectionPageMarginsItem()
        Me.SetModerateSectionPageMarginsItem1 = New DevExpress.XtraRichEdit.UI.SetModerateSectionPageMarginsItem()
        Me.SetWideSectionPageMarginsItem1 = New DevExpress.XtraRichEdit.UI.SetWideSectionPageMarginsItem()
        Me.ChangeSectionPageOrientationItem1 = New DevExpress.XtraRichEdit.UI.ChangeSectionPageOrientationItem()
        Me.SetPortraitPageOrientationItem1 = New DevExpress.XtraRichEdit.UI.SetPortraitPageOrientationItem()
        Me.SetLandscapePageOrientationItem1 = New DevExpress.XtraRichEdit.UI.SetLandscapePageOrientationItem()
        Me.ChangeSectionPaperKindItem1 = New DevExpress.XtraRichEdit.UI.ChangeSectionPaperKindItem()
        Me.ChangeSectionColumnsItem1 = New DevExpress.XtraRichEdit.UI.ChangeSectionColumnsItem()
        Me.SetSectionOneColumnItem1 = New DevExpress.XtraRichEdit.UI.SetSectionOneColumnItem()
        Me.SetSectionTwoColumnsItem1 = New DevExpress.XtraRichEdit.UI.SetSectionTwoColumnsItem()
        Me.SetSectionThreeColumnsItem1 = New DevExpress.XtraRichEdit.UI.SetSectionThreeColumnsItem()
        Me.ShowColumnsSetupFormItem1 = New DevExpress.XtraRichEdit.UI.ShowColumnsSetupFormItem()
        Me.InsertBreakItem1 = New DevExpress.XtraRichEdit.UI.InsertBreakItem()
        Me.InsertPageBreakItem2 = New DevExpress.XtraRichEdit.UI.InsertPageBreakItem()
        Me.InsertColumnBreakItem1 = New DevExpress.XtraRichEdit.UI.InsertColumnBreakItem()
        Me.InsertSectionBreakNextPageItem1 = New DevExpress.XtraRichEdit.UI.InsertSectionBreakNextPageItem()
        Me.InsertSectionBreakEvenPageItem1 = New DevExpress.XtraRichEdit.UI.InsertSectionBreakEvenPageItem()
        Me.InsertSectionBreakOddPageItem1 = New DevExpress.XtraRichEdit.UI.InsertSectionBreakOddPageItem()
        Me.ChangeSectionLineNumberingItem1 = New DevExpress.XtraRichEdit.UI.ChangeSectionLineNumberingItem()
        Me.SetSectionLineNumberingNoneItem1 = New DevExpress.XtraRichEdit.UI.SetSectionLineNumberingNoneItem()
        Me.SetSectionLineNumberingContinuousItem1 = New DevExpress.XtraRichEdit.UI.SetSectionLineNumberingContinuousItem()
        Me.SetSectionLineNumberingRestartNewPageItem1 = New DevExpress.XtraRichEdit.UI.SetSectionLineNumberingRestartNewPageItem()
        Me.SetSectionLineNumberingRestartNewSectionItem1 = New DevExpress.XtraRichEdit.UI.SetSectionLineNumberingRestartNewSectionItem()
        Me.ToggleParagraphSuppressLineNumbersItem1 = New DevExpress.XtraRichEdit.UI.ToggleParagraphSuppressLineNumbersItem()
        Me.ShowLineNumberingFormItem1 = New DevExpress.XtraRichEdit.UI.ShowLineNumberingFormItem()
        Me.bcSucessSQL = New DevExpress.XtraBars.BarCheckItem()
        Me.btnEmailLetter = New DevExpress.XtraBars.BarButtonItem()
        Me.btnMergeToEmail = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSave = New DevExpress.XtraBars.BarButtonItem()
        Me.btnImportTemplate = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSaveResults = New DevExpress.XtraBars.BarButtonItem()
        Me.btnEmailSendSelected = New DevExpress.XtraBars.BarButtonItem()
        Me.btnEmailSendAll = New DevExpress.XtraBars.BarButtonItem()
        Me.btnEmailSendCurrent = New DevExpress.XtraBars.BarButtonItem()
        Me.btnEmailDeleteSelected = New DevExpress.XtraBars.BarButtonItem()
        Me.btnEmailDeleteCurrent = New DevExpress.XtraBars.BarButtonItem()
        Me.btnMergeToReview = New DevExpress.XtraBars.BarButtonItem()
        Me.btnDownloadTemplates = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSaveToSentItems = New DevExpress.XtraBars.BarButtonItem()
        Me.lbOfficeAccount = New DevExpress.XtraBars.BarStaticItem()
        Me.RibbonPageCategory2 = New DevExpress.XtraBars.Ribbon.RibbonPageCategory()
        Me.HomeRibbonPage1 = New DevExpress.XtraRichEdit.UI.HomeRibbonPage()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup5 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.CommonRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.CommonRibbonPageGroup()
        Me.RibbonPage6 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup8 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageCategory1 = New DevExpress.XtraBars.Ribbon.RibbonPageCategory()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup6 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage5 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.MailMergeRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.MailMergeRibbonPageGroup()
        Me.RibbonPageGroup7 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.InsertRibbonPage1 = New DevExpress.XtraRichEdit.UI.InsertRibbonPage()
        Me.PagesRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.PagesRibbonPageGroup()
        Me.IllustrationsRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.IllustrationsRibbonPageGroup()
        Me.TablesRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.TablesRibbonPageGroup()
        Me.LinksRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.LinksRibbonPageGroup()
        Me.HeaderFooterRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.HeaderFooterRibbonPageGroup()
        Me.SymbolsRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.SymbolsRibbonPageGroup()
        Me.RibbonPage2 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.FontRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.FontRibbonPageGroup()
        Me.EditingRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.EditingRibbonPageGroup()
        Me.RibbonPage3 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.ParagraphRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.ParagraphRibbonPageGroup()
        Me.PageLayoutRibbonPage1 = New DevExpress.XtraRichEdit.UI.PageLayoutRibbonPage()
        Me.PageSetupRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.PageSetupRibbonPageGroup()
        Me.TableToolsRibbonPageCategory1 = New DevExpress.XtraRichEdit.UI.TableToolsRibbonPageCategory()
        Me.TableDesignRibbonPage1 = New DevExpress.XtraRichEdit.UI.TableDesignRibbonPage()
        Me.TableStylesRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.TableStylesRibbonPageGroup()
        Me.TableDrawBordersRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.TableDrawBordersRibbonPageGroup()
        Me.TableLayoutRibbonPage1 = New DevExpress.XtraRichEdit.UI.TableLayoutRibbonPage()
        Me.TableTableRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.TableTableRibbonPageGroup()
        Me.TableRowsAndColumnsRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.TableRowsAndColumnsRibbonPageGroup()
        Me.TableMergeRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.TableMergeRibbonPageGroup()
        Me.TableAlignmentRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.TableAlignmentRibbonPageGroup()
        Me.HeaderFooterToolsRibbonPageCategory1 = New DevExpress.XtraRichEdit.UI.HeaderFooterToolsRibbonPageCategory()
        Me.HeaderFooterToolsDesignRibbonPage1 = New DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignRibbonPage()
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignNavigationRibbonPageGroup()
        Me.HeaderFooterToolsDesignOptionsRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignOptionsRibbonPageGroup()
        Me.HeaderFooterToolsDesignCloseRibbonPageGroup1 = New DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignCloseRibbonPageGroup()
        Me.RepositoryItemRichEditFontSizeEdit1 = New DevExpress.XtraRichEdit.Design.RepositoryItemRichEditFontSizeEdit()
        Me.RepositoryItemDateEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.RepositoryItemButtonEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.rtfResults = New DevExpress.XtraRichEdit.RichEditControl()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.ClientPanel = New DevExpress.XtraEditors.PanelControl()
        Me.progWait = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.tabTemplate = New DevExpress.XtraTab.XtraTabPage()
        Me.tabResults = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.rtfSub = New DevExpress.XtraRichEdit.RichEditControl()
        Me.tabEmail = New DevExpress.XtraTab.XtraTabPage()
        Me.rtfEmail = New DevExpress.XtraRichEdit.RichEditControl()
        Me.lstEmails = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.txtSubject = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.RichEditBarController1 = New DevExpress.XtraRichEdit.UI.RichEditBarController(Me.components)
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RichEditBarController2 = New DevExpress.XtraRichEdit.UI.RichEditBarController(Me.components)
        Me.sdTemplate = New System.Windows.Forms.SaveFileDialog()
        Me.PopupMenu2 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.bw = New System.ComponentModel.BackgroundWorker()
        Me.bwTemplates = New System.ComponentModel.BackgroundWorker()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApplicationMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemFontEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemRichEditStyleEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboReports, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpSD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpSD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpFD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpFD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOpt1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOpt2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOpt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboTemplates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemBorderLineStyle1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemBorderLineWeight1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemRichEditFontSizeEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit1.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.tabTemplate.SuspendLayout()
        Me.tabResults.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.tabEmail.SuspendLayout()
        CType(Me.lstEmails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RichEditBarController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RichEditBarController2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonDropDownControl = Me.ApplicationMenu1
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ApplicationButtonText = "GALRETIA"
        Me.RibbonControl.ColorScheme = DevExpress.XtraBars.Ribbon.RibbonControlColorScheme.Yellow
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.ChangeFontNameItem1, Me.ChangeFontColorItem1, Me.ChangeFontBackColorItem1, Me.ToggleFontBoldItem1, Me.ToggleFontItalicItem1, Me.ToggleFontUnderlineItem1, Me.ToggleFontDoubleUnderlineItem1, Me.ToggleFontStrikeoutItem1, Me.ToggleFontDoubleStrikeoutItem1, Me.ToggleFontSuperscriptItem1, Me.ToggleFontSubscriptItem1, Me.FontSizeIncreaseItem1, Me.FontSizeDecreaseItem1, Me.ShowFontFormItem1, Me.ToggleParagraphAlignmentLeftItem1, Me.ToggleParagraphAlignmentCenterItem1, Me.ToggleParagraphAlignmentRightItem1, Me.ToggleParagraphAlignmentJustifyItem1, Me.ToggleNumberingListItem1, Me.ToggleBulletedListItem1, Me.ToggleMultiLevelListItem1, Me.DecreaseIndentItem1, Me.IncreaseIndentItem1, Me.ToggleShowWhitespaceItem1, Me.ShowParagraphFormItem1, Me.CutItem1, Me.CopyItem1, Me.PasteItem1, Me.FileNewItem1, Me.FileOpenItem1, Me.UndoItem1, Me.RedoItem1, Me.FindItem1, Me.ReplaceItem1, Me.ChangeStyleItem1, Me.ZoomOutItem1, Me.ZoomInItem1, Me.InsertPictureItem1, Me.btnClose, Me.InsertMergeFieldItem1, Me.ShowAllFieldCodesItem1, Me.ShowAllFieldResultsItem1, Me.ToggleViewMergedDataItem1, Me.becboReports, Me.bedtpSD, Me.bedtpFD, Me.becboOpt1, Me.becboOpt2, Me.beTxtOpt, Me.btnRunReport, Me.becboTemplates, Me.btnEdit, Me.lbRecordCount, Me.lbReportName, Me.lbReportPath, Me.InsertPageBreakItem1, Me.FileNewItem2, Me.FileOpenItem2, Me.QuickPrintItem1, Me.PrintItem1, Me.PrintPreviewItem1, Me.UndoItem2, Me.RedoItem2, Me.btnLoadData, Me.btnMakeMulti, Me.btnSaveTemplateAs, Me.btnFirstRecord, Me.btnPreviousRecord, Me.btnNextRecord, Me.btnLastRecord, Me.lbCurrentRecord, Me.btnAddTodaysDate, Me.btnAddCreateDate, Me.btnConvertFromOld, Me.ChangeTableCellsShadingItem1, Me.ChangeTableBordersItem1, Me.ToggleTableCellsBottomBorderItem1, Me.ToggleTableCellsTopBorderItem1, Me.ToggleTableCellsLeftBorderItem1, Me.ToggleTableCellsRightBorderItem1, Me.ResetTableCellsAllBordersItem1, Me.ToggleTableCellsAllBordersItem1, Me.ToggleTableCellsOutsideBorderItem1, Me.ToggleTableCellsInsideBorderItem1, Me.ToggleTableCellsInsideHorizontalBorderItem1, Me.ToggleTableCellsInsideVerticalBorderItem1, Me.ToggleShowTableGridLinesItem1, Me.ChangeTableBorderLineStyleItem1, Me.ChangeTableBorderLineWeightItem1, Me.ChangeTableBorderColorItem1, Me.SelectTableElementsItem1, Me.SelectTableCellItem1, Me.SelectTableColumnItem1, Me.SelectTableRowItem1, Me.SelectTableItem1, Me.DeleteTableElementsItem1, Me.ShowDeleteTableCellsFormItem1, Me.DeleteTableColumnsItem1, Me.DeleteTableRowsItem1, Me.DeleteTableItem1, Me.InsertTableRowAboveItem1, Me.InsertTableRowBelowItem1, Me.InsertTableColumnToLeftItem1, Me.InsertTableColumnToRightItem1, Me.ShowInsertTableCellsFormItem1, Me.MergeTableCellsItem1, Me.ShowSplitTableCellsForm1, Me.SplitTableItem1, Me.ToggleTableCellsTopLeftAlignmentItem1, Me.ToggleTableCellsTopCenterAlignmentItem1, Me.ToggleTableCellsTopRightAlignmentItem1, Me.ToggleTableCellsMiddleLeftAlignmentItem1, Me.ToggleTableCellsMiddleCenterAlignmentItem1, Me.ToggleTableCellsMiddleRightAlignmentItem1, Me.ToggleTableCellsBottomLeftAlignmentItem1, Me.ToggleTableCellsBottomCenterAlignmentItem1, Me.ToggleTableCellsBottomRightAlignmentItem1, Me.GoToPageHeaderItem1, Me.GoToPageFooterItem1, Me.GoToNextHeaderFooterItem1, Me.GoToPreviousHeaderFooterItem1, Me.ToggleLinkToPreviousItem1, Me.ToggleDifferentFirstPageItem1, Me.ToggleDifferentOddAndEvenPagesItem1, Me.ClosePageHeaderFooterItem1, Me.InsertTableItem1, Me.InsertBookmarkItem1, Me.InsertHyperlinkItem1, Me.EditPageHeaderItem1, Me.EditPageFooterItem1, Me.InsertPageNumberItem1, Me.InsertPageCountItem1, Me.InsertSymbolItem1, Me.ChangeSectionPageMarginsItem1, Me.SetNormalSectionPageMarginsItem1, Me.SetNarrowSectionPageMarginsItem1, Me.SetModerateSectionPageMarginsItem1, Me.SetWideSectionPageMarginsItem1, Me.ChangeSectionPageOrientationItem1, Me.SetPortraitPageOrientationItem1, Me.SetLandscapePageOrientationItem1, Me.ChangeSectionPaperKindItem1, Me.ChangeSectionColumnsItem1, Me.SetSectionOneColumnItem1, Me.SetSectionTwoColumnsItem1, Me.SetSectionThreeColumnsItem1, Me.ShowColumnsSetupFormItem1, Me.InsertBreakItem1, Me.InsertPageBreakItem2, Me.InsertColumnBreakItem1, Me.InsertSectionBreakNextPageItem1, Me.InsertSectionBreakEvenPageItem1, Me.InsertSectionBreakOddPageItem1, Me.ChangeSectionLineNumberingItem1, Me.SetSectionLineNumberingNoneItem1, Me.SetSectionLineNumberingContinuousItem1, Me.SetSectionLineNumberingRestartNewPageItem1, Me.SetSectionLineNumberingRestartNewSectionItem1, Me.ToggleParagraphSuppressLineNumbersItem1, Me.ShowLineNumberingFormItem1, Me.bcSucessSQL, Me.btnEmailLetter, Me.btnMergeToEmail, Me.btnSave, Me.btnImportTemplate, Me.btnSaveResults, Me.btnEmailSendSelected, Me.btnEmailSendAll, Me.btnEmailSendCurrent, Me.btnEmailDeleteSelected, Me.btnEmailDeleteCurrent, Me.btnMergeToReview, Me.btnDownloadTemplates, Me.btnSaveToSentItems, Me.lbOfficeAccount})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 190
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.PageCategories.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageCategory() {Me.RibbonPageCategory2, Me.RibbonPageCategory1, Me.TableToolsRibbonPageCategory1, Me.HeaderFooterToolsRibbonPageCategory1})
        Me.RibbonControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemFontEdit1, Me.RepositoryItemRichEditFontSizeEdit1, Me.RepositoryItemRichEditStyleEdit1, Me.cboReports, Me.RepositoryItemDateEdit1, Me.dtpSD, Me.dtpFD, Me.cboOpt1, Me.cboOpt2, Me.txtOpt, Me.cboTemplates, Me.RepositoryItemButtonEdit1, Me.RepositoryItemBorderLineStyle1, Me.RepositoryItemBorderLineWeight1})
        Me.RibbonControl.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2010
        Me.RibbonControl.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(1173, 162)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'ApplicationMenu1
        '
        Me.ApplicationMenu1.ItemLinks.Add(Me.btnEdit)
        Me.ApplicationMenu1.ItemLinks.Add(Me.btnConvertFromOld)
        Me.ApplicationMenu1.ItemLinks.Add(Me.btnClose)
        Me.ApplicationMenu1.Name = "ApplicationMenu1"
        Me.ApplicationMenu1.Ribbon = Me.RibbonControl
        '
        'btnEdit
        '
        Me.btnEdit.Caption = "Edit Report Definition"
        Me.btnEdit.Id = 60
        Me.btnEdit.ImageOptions.Image = CType(resources.GetObject("btnEdit.ImageOptions.Image"), System.Drawing.Image)
        Me.btnEdit.Name = "btnEdit"
        '
        'btnConvertFromOld
        '
        Me.btnConvertFromOld.Caption = "Convert Template from old format"
        Me.btnConvertFromOld.Hint = "Convert the template data fields to new format"
        Me.btnConvertFromOld.Id = 88
        Me.btnConvertFromOld.ImageOptions.SvgImage = CType(resources.GetObject("btnConvertFromOld.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnConvertFromOld.Name = "btnConvertFromOld"
        Me.btnConvertFromOld.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText
        '
        'btnClose
        '
        Me.btnClose.Caption = "Close"
        Me.btnClose.Id = 45
        Me.btnClose.ImageOptions.SvgImage = CType(resources.GetObject("btnClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'ChangeFontNameItem1
        '
        Me.ChangeFontNameItem1.Edit = Me.RepositoryItemFontEdit1
        Me.ChangeFontNameItem1.EditWidth = 150
        Me.ChangeFontNameItem1.Id = 0
        Me.ChangeFontNameItem1.Name = "ChangeFontNameItem1"
        '
        'RepositoryItemFontEdit1
        '
        Me.RepositoryItemFontEdit1.AutoHeight = False
        Me.RepositoryItemFontEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemFontEdit1.Name = "RepositoryItemFontEdit1"
        '
        'ChangeFontColorItem1
        '
        Me.ChangeFontColorItem1.Id = 2
        Me.ChangeFontColorItem1.Name = "ChangeFontColorItem1"
        '
        'ChangeFontBackColorItem1
        '
        Me.ChangeFontBackColorItem1.Id = 3
        Me.ChangeFontBackColorItem1.Name = "ChangeFontBackColorItem1"
        Me.ChangeFontBackColorItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'ToggleFontBoldItem1
        '
        Me.ToggleFontBoldItem1.Id = 4
        Me.ToggleFontBoldItem1.Name = "ToggleFontBoldItem1"
        '
        'ToggleFontItalicItem1
        '
        Me.ToggleFontItalicItem1.Id = 5
        Me.ToggleFontItalicItem1.Name = "ToggleFontItalicItem1"
        Me.ToggleFontItalicItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'ToggleFontUnderlineItem1
        '
        Me.ToggleFontUnderlineItem1.Id = 6
        Me.ToggleFontUnderlineItem1.Name = "ToggleFontUnderlineItem1"
        Me.ToggleFontUnderlineItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'ToggleFontDoubleUnderlineItem1
        '
        Me.ToggleFontDoubleUnderlineItem1.Id = 7
        Me.ToggleFontDoubleUnderlineItem1.Name = "ToggleFontDoubleUnderlineItem1"
        Me.ToggleFontDoubleUnderlineItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'ToggleFontStrikeoutItem1
        '
        Me.ToggleFontStrikeoutItem1.Id = 8
        Me.ToggleFontStrikeoutItem1.Name = "ToggleFontStrikeoutItem1"
        Me.ToggleFontStrikeoutItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'ToggleFontDoubleStrikeoutItem1
        '
        Me.ToggleFontDoubleStrikeoutItem1.Id = 9
        Me.ToggleFontDoubleStrikeoutItem1.Name = "ToggleFontDoubleStrikeoutItem1"
        Me.ToggleFontDoubleStrikeoutItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'ToggleFontSuperscriptItem1
        '
        Me.ToggleFontSuperscriptItem1.Id = 10
        Me.ToggleFontSuperscriptItem1.Name = "ToggleFontSuperscriptItem1"
        Me.ToggleFontSuperscriptItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'ToggleFontSubscriptItem1
        '
        Me.ToggleFontSubscriptItem1.Id = 11
        Me.ToggleFontSubscriptItem1.Name = "ToggleFontSubscriptItem1"
        Me.ToggleFontSubscriptItem1.RibbonStyle = CType((DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        '
        'FontSizeIncreaseItem1
        '
        Me.FontSizeIncreaseItem1.Id = 12
        Me.FontSizeIncreaseItem1.Name = "FontSizeIncreaseItem1"
        '
        'FontSizeDecreaseItem1
        '
        Me.FontSizeDecreaseItem1.Id = 13
        Me.FontSizeDecreaseItem1.Name = "FontSizeDecreaseItem1"
        '
        'ShowFontFormItem1
        '
        Me.ShowFontFormItem1.Id = 14
        Me.ShowFontFormItem1.ImageOptions.Image = CType(resources.GetObject("ShowFontFormItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.ShowFontFormItem1.ImageOptions.LargeImage = CType(resources.GetObject("ShowFontFormItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ShowFontFormItem1.Name = "ShowFontFormItem1"
        '
        'ToggleParagraphAlignmentLeftItem1
        '
        Me.ToggleParagraphAlignmentLeftItem1.Id = 15
        Me.ToggleParagraphAlignmentLeftItem1.Name = "ToggleParagraphAlignmentLeftItem1"
        '
        'ToggleParagraphAlignmentCenterItem1
        '
        Me.ToggleParagraphAlignmentCenterItem1.Id = 16
        Me.ToggleParagraphAlignmentCenterItem1.Name = "ToggleParagraphAlignmentCenterItem1"
        '
        'ToggleParagraphAlignmentRightItem1
        '
        Me.ToggleParagraphAlignmentRightItem1.Id = 17
        Me.ToggleParagraphAlignmentRightItem1.Name = "ToggleParagraphAlignmentRightItem1"
        '
        'ToggleParagraphAlignmentJustifyItem1
        '
        Me.ToggleParagraphAlignmentJustifyItem1.Id = 18
        Me.ToggleParagraphAlignmentJustifyItem1.Name = "ToggleParagraphAlignmentJustifyItem1"
        '
        'ToggleNumberingListItem1
        '
        Me.ToggleNumberingListItem1.Id = 19
        Me.ToggleNumberingListItem1.Name = "ToggleNumberingListItem1"
        '
        'ToggleBulletedListItem1
        '
        Me.ToggleBulletedListItem1.Id = 20
        Me.ToggleBulletedListItem1.Name = "ToggleBulletedListItem1"
        '
        'ToggleMultiLevelListItem1
        '
        Me.ToggleMultiLevelListItem1.Id = 21
        Me.ToggleMultiLevelListItem1.Name = "ToggleMultiLevelListItem1"
        '
        'DecreaseIndentItem1
        '
        Me.DecreaseIndentItem1.Id = 22
        Me.DecreaseIndentItem1.Name = "DecreaseIndentItem1"
        '
        'IncreaseIndentItem1
        '
        Me.IncreaseIndentItem1.Id = 23
        Me.IncreaseIndentItem1.Name = "IncreaseIndentItem1"
        '
        'ToggleShowWhitespaceItem1
        '
        Me.ToggleShowWhitespaceItem1.Id = 24
        Me.ToggleShowWhitespaceItem1.Name = "ToggleShowWhitespaceItem1"
        '
        'ShowParagraphFormItem1
        '
        Me.ShowParagraphFormItem1.Id = 25
        Me.ShowParagraphFormItem1.Name = "ShowParagraphFormItem1"
        '
        'CutItem1
        '
        Me.CutItem1.Id = 26
        Me.CutItem1.ImageOptions.SvgImage = CType(resources.GetObject("CutItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CutItem1.Name = "CutItem1"
        '
        'CopyItem1
        '
        Me.CopyItem1.Id = 27
        Me.CopyItem1.ImageOptions.SvgImage = CType(resources.GetObject("CopyItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CopyItem1.Name = "CopyItem1"
        '
        'PasteItem1
        '
        Me.PasteItem1.Id = 28
        Me.PasteItem1.ImageOptions.SvgImage = CType(resources.GetObject("PasteItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PasteItem1.Name = "PasteItem1"
        '
        'FileNewItem1
        '
        Me.FileNewItem1.Id = 29
        Me.FileNewItem1.ImageOptions.SvgImage = CType(resources.GetObject("FileNewItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FileNewItem1.Name = "FileNewItem1"
        '
        'FileOpenItem1
        '
        Me.FileOpenItem1.Id = 30
        Me.FileOpenItem1.ImageOptions.SvgImage = CType(resources.GetObject("FileOpenItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FileOpenItem1.Name = "FileOpenItem1"
        '
        'UndoItem1
        '
        Me.UndoItem1.Id = 36
        Me.UndoItem1.ImageOptions.SvgImage = CType(resources.GetObject("UndoItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.UndoItem1.Name = "UndoItem1"
        '
        'RedoItem1
        '
        Me.RedoItem1.Id = 37
        Me.RedoItem1.ImageOptions.SvgImage = CType(resources.GetObject("RedoItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RedoItem1.Name = "RedoItem1"
        '
        'FindItem1
        '
        Me.FindItem1.Id = 38
        Me.FindItem1.ImageOptions.SvgImage = CType(resources.GetObject("FindItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FindItem1.Name = "FindItem1"
        '
        'ReplaceItem1
        '
        Me.ReplaceItem1.Id = 39
        Me.ReplaceItem1.ImageOptions.SvgImage = CType(resources.GetObject("ReplaceItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReplaceItem1.Name = "ReplaceItem1"
        '
        'ChangeStyleItem1
        '
        Me.ChangeStyleItem1.Edit = Me.RepositoryItemRichEditStyleEdit1
        Me.ChangeStyleItem1.EditWidth = 150
        Me.ChangeStyleItem1.Id = 40
        Me.ChangeStyleItem1.Name = "ChangeStyleItem1"
        '
        'RepositoryItemRichEditStyleEdit1
        '
        Me.RepositoryItemRichEditStyleEdit1.AutoHeight = False
        Me.RepositoryItemRichEditStyleEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemRichEditStyleEdit1.Control = Me.rtfTemplate
        Me.RepositoryItemRichEditStyleEdit1.Name = "RepositoryItemRichEditStyleEdit1"
        '
        'rtfTemplate
        '
        Me.rtfTemplate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtfTemplate.Location = New System.Drawing.Point(0, 0)
        Me.rtfTemplate.MenuManager = Me.RibbonControl
        Me.rtfTemplate.Name = "rtfTemplate"
        Me.rtfTemplate.Size = New System.Drawing.Size(894, 432)
        Me.rtfTemplate.TabIndex = 0
        '
        'ZoomOutItem1
        '
        Me.ZoomOutItem1.Id = 41
        Me.ZoomOutItem1.Name = "ZoomOutItem1"
        '
        'ZoomInItem1
        '
        Me.ZoomInItem1.Id = 42
        Me.ZoomInItem1.Name = "ZoomInItem1"
        '
        'InsertPictureItem1
        '
        Me.InsertPictureItem1.Id = 43
        Me.InsertPictureItem1.Name = "InsertPictureItem1"
        '
        'InsertMergeFieldItem1
        '
        Me.InsertMergeFieldItem1.Id = 46
        Me.InsertMergeFieldItem1.ImageOptions.SvgImage = CType(resources.GetObject("InsertMergeFieldItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.InsertMergeFieldItem1.Name = "InsertMergeFieldItem1"
        '
        'ShowAllFieldCodesItem1
        '
        Me.ShowAllFieldCodesItem1.Id = 47
        Me.ShowAllFieldCodesItem1.ImageOptions.SvgImage = CType(resources.GetObject("ShowAllFieldCodesItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ShowAllFieldCodesItem1.Name = "ShowAllFieldCodesItem1"
        Me.ShowAllFieldCodesItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'ShowAllFieldResultsItem1
        '
        Me.ShowAllFieldResultsItem1.Id = 48
        Me.ShowAllFieldResultsItem1.ImageOptions.SvgImage = CType(resources.GetObject("ShowAllFieldResultsItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ShowAllFieldResultsItem1.Name = "ShowAllFieldResultsItem1"
        Me.ShowAllFieldResultsItem1.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'ToggleViewMergedDataItem1
        '
        Me.ToggleViewMergedDataItem1.Id = 49
        Me.ToggleViewMergedDataItem1.ImageOptions.SvgImage = CType(resources.GetObject("ToggleViewMergedDataItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ToggleViewMergedDataItem1.Name = "ToggleViewMergedDataItem1"
        '
        'becboReports
        '
        Me.becboReports.Caption = "Select Report"
        Me.becboReports.Edit = Me.cboReports
        Me.becboReports.EditWidth = 200
        Me.becboReports.Id = 50
        Me.becboReports.Name = "becboReports"
        '
        'cboReports
        '
        Me.cboReports.AutoHeight = False
        Me.cboReports.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboReports.Name = "cboReports"
        '
        'bedtpSD
        '
        Me.bedtpSD.Caption = "Start Date"
        Me.bedtpSD.Edit = Me.dtpSD
        Me.bedtpSD.EditWidth = 104
        Me.bedtpSD.Id = 52
        Me.bedtpSD.Name = "bedtpSD"
        '
        'dtpSD
        '
        Me.dtpSD.AutoHeight = False
        Me.dtpSD.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpSD.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.dtpSD.Name = "dtpSD"
        '
        'bedtpFD
        '
        Me.bedtpFD.Caption = "Finish Date"
        Me.bedtpFD.Edit = Me.dtpFD
        Me.bedtpFD.EditWidth = 100
        Me.bedtpFD.Id = 53
        Me.bedtpFD.Name = "bedtpFD"
        '
        'dtpFD
        '
        Me.dtpFD.AutoHeight = False
        Me.dtpFD.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpFD.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.dtpFD.Name = "dtpFD"
        '
        'becboOpt1
        '
        Me.becboOpt1.Caption = "Option"
        Me.becboOpt1.Edit = Me.cboOpt1
        Me.becboOpt1.EditWidth = 121
        Me.becboOpt1.Id = 54
        Me.becboOpt1.Name = "becboOpt1"
        '
        'cboOpt1
        '
        Me.cboOpt1.AutoHeight = False
        Me.cboOpt1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOpt1.Name = "cboOpt1"
        '
        'becboOpt2
        '
        Me.becboOpt2.Caption = "Option1"
        Me.becboOpt2.Edit = Me.cboOpt2
        Me.becboOpt2.EditWidth = 100
        Me.becboOpt2.Id = 55
        Me.becboOpt2.Name = "becboOpt2"
        '
        'cboOpt2
        '
        Me.cboOpt2.AutoHeight = False
        Me.cboOpt2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOpt2.Name = "cboOpt2"
        '
        'beTxtOpt
        '
        Me.beTxtOpt.Caption = "Text"
        Me.beTxtOpt.Edit = Me.txtOpt
        Me.beTxtOpt.EditWidth = 113
        Me.beTxtOpt.Id = 56
        Me.beTxtOpt.Name = "beTxtOpt"
        '
        'txtOpt
        '
        Me.txtOpt.AutoHeight = False
        Me.txtOpt.Name = "txtOpt"
        '
        'btnRunReport
        '
        Me.btnRunReport.Caption = "Run Report"
        Me.btnRunReport.Hint = "Run the report - populates the selected template with the data"
        Me.btnRunReport.Id = 57
        Me.btnRunReport.ImageOptions.SvgImage = CType(resources.GetObject("btnRunReport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnRunReport.Name = "btnRunReport"
        Me.btnRunReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'becboTemplates
        '
        Me.becboTemplates.Caption = "Select Template"
        Me.becboTemplates.Edit = Me.cboTemplates
        Me.becboTemplates.EditWidth = 189
        Me.becboTemplates.Id = 59
        Me.becboTemplates.Name = "becboTemplates"
        '
        'cboTemplates
        '
        Me.cboTemplates.AutoHeight = False
        Me.cboTemplates.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboTemplates.Name = "cboTemplates"
        '
        'lbRecordCount
        '
        Me.lbRecordCount.Caption = "No Records"
        Me.lbRecordCount.Id = 61
        Me.lbRecordCount.Name = "lbRecordCount"
        '
        'lbReportName
        '
        Me.lbReportName.Caption = "No Report"
        Me.lbReportName.Id = 62
        Me.lbReportName.Name = "lbReportName"
        '
        'lbReportPath
        '
        Me.lbReportPath.Caption = "No Report"
        Me.lbReportPath.Id = 63
        Me.lbReportPath.Name = "lbReportPath"
        '
        'InsertPageBreakItem1
        '
        Me.InsertPageBreakItem1.Id = 65
        Me.InsertPageBreakItem1.ImageOptions.SvgImage = CType(resources.GetObject("InsertPageBreakItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.InsertPageBreakItem1.Name = "InsertPageBreakItem1"
        '
        'FileNewItem2
        '
        Me.FileNewItem2.Id = 66
        Me.FileNewItem2.ImageOptions.Image = CType(resources.GetObject("FileNewItem2.ImageOptions.Image"), System.Drawing.Image)
        Me.FileNewItem2.ImageOptions.LargeImage = CType(resources.GetObject("FileNewItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.FileNewItem2.Name = "FileNewItem2"
        '
        'FileOpenItem2
        '
        Me.FileOpenItem2.Id = 67
        Me.FileOpenItem2.ImageOptions.SvgImage = CType(resources.GetObject("FileOpenItem2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FileOpenItem2.Name = "FileOpenItem2"
        '
        'QuickPrintItem1
        '
        Me.QuickPrintItem1.Id = 70
        Me.QuickPrintItem1.ImageOptions.SvgImage = CType(resources.GetObject("QuickPrintItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.QuickPrintItem1.Name = "QuickPrintItem1"
        '
        'PrintItem1
        '
        Me.PrintItem1.Id = 71
        Me.PrintItem1.ImageOptions.SvgImage = CType(resources.GetObject("PrintItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PrintItem1.Name = "PrintItem1"
        '
        'PrintPreviewItem1
        '
        Me.PrintPreviewItem1.Id = 72
        Me.PrintPreviewItem1.ImageOptions.SvgImage = CType(resources.GetObject("PrintPreviewItem1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PrintPreviewItem1.Name = "PrintPreviewItem1"
        '
        'UndoItem2
        '
        Me.UndoItem2.Id = 73
        Me.UndoItem2.ImageOptions.Image = CType(resources.GetObject("UndoItem2.ImageOptions.Image"), System.Drawing.Image)
        Me.UndoItem2.ImageOptions.LargeImage = CType(resources.GetObject("UndoItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.UndoItem2.Name = "UndoItem2"
        '
        'RedoItem2
        '
        Me.RedoItem2.Id = 74
        Me.RedoItem2.ImageOptions.Image = CType(resources.GetObject("RedoItem2.ImageOptions.Image"), System.Drawing.Image)
        Me.RedoItem2.ImageOptions.LargeImage = CType(resources.GetObject("RedoItem2.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.RedoItem2.Name = "RedoItem2"
        '
        'btnLoadData
        '
        Me.btnLoadData.Caption = "Load Data"
        Me.btnLoadData.Id = 75
        Me.btnLoadData.ImageOptions.SvgImage = CType(resources.GetObject("btnLoadData.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLoadData.Name = "btnLoadData"
        Me.btnLoadData.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnMakeMulti
        '
        Me.btnMakeMulti.Caption = "Multiple Templates"
        Me.btnMakeMulti.Hint = "Converts the current report to a mutlple template report"
        Me.btnMakeMulti.Id = 76
        Me.btnMakeMulti.ImageOptions.SvgImage = CType(resources.GetObject("btnMakeMulti.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnMakeMulti.Name = "btnMakeMulti"
        Me.btnMakeMulti.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'btnSaveTemplateAs
        '
        Me.btnSaveTemplateAs.Caption = "Save As"
        Me.btnSaveTemplateAs.Id = 77
        Me.btnSaveTemplateAs.ImageOptions.SvgImage = CType(resources.GetObject("btnSaveTemplateAs.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSaveTemplateAs.Name = "btnSaveTemplateAs"
        Me.btnSaveTemplateAs.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'btnFirstRecord
        '
        Me.btnFirstRecord.Hint = "View first record"
        Me.btnFirstRecord.Id = 79
        Me.btnFirstRecord.ImageOptions.SvgImage = CType(resources.GetObject("btnFirstRecord.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnFirstRecord.Name = "btnFirstRecord"
        Me.btnFirstRecord.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnPreviousRecord
        '
        Me.btnPreviousRecord.Id = 80
        Me.btnPreviousRecord.ImageOptions.SvgImage = CType(resources.GetObject("btnPreviousRecord.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPreviousRecord.Name = "btnPreviousRecord"
        Me.btnPreviousRecord.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnNextRecord
        '
        Me.btnNextRecord.Hint = "View next record"
        Me.btnNextRecord.Id = 82
        Me.btnNextRecord.ImageOptions.SvgImage = CType(resources.GetObject("btnNextRecord.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNextRecord.Name = "btnNextRecord"
        Me.btnNextRecord.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnLastRecord
        '
        Me.btnLastRecord.Id = 83
        Me.btnLastRecord.ImageOptions.SvgImage = CType(resources.GetObject("btnLastRecord.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLastRecord.Name = "btnLastRecord"
        Me.btnLastRecord.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'lbCurrentRecord
        '
        Me.lbCurrentRecord.Caption = "No Record Selected"
        Me.lbCurrentRecord.Id = 85
        Me.lbCurrentRecord.Name = "lbCurrentRecord"
        '
        'btnAddTodaysDate
        '
        Me.btnAddTodaysDate.Caption = "Insert Current Date"
        Me.btnAddTodaysDate.Id = 86
        Me.btnAddTodaysDate.ImageOptions.SvgImage = CType(resources.GetObject("btnAddTodaysDate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnAddTodaysDate.Name = "btnAddTodaysDate"
        Me.btnAddTodaysDate.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'btnAddCreateDate
        '
        Me.btnAddCreateDate.Caption = "Insert Create Date"
        Me.btnAddCreateDate.Id = 87
        Me.btnAddCreateDate.ImageOptions.SvgImage = CType(resources.GetObject("btnAddCreateDate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnAddCreateDate.Name = "btnAddCreateDate"
        Me.btnAddCreateDate.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'ChangeTableCellsShadingItem1
        '
        Me.ChangeTableCellsShadingItem1.Id = 89
        Me.ChangeTableCellsShadingItem1.Name = "ChangeTableCellsShadingItem1"
        '
        'ChangeTableBordersItem1
        '
        Me.ChangeTableBordersItem1.Id = 90
        Me.ChangeTableBordersItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsBottomBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsTopBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsLeftBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsRightBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ResetTableCellsAllBordersItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsAllBordersItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsOutsideBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsInsideBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsInsideHorizontalBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleTableCellsInsideVerticalBorderItem1), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.ToggleShowTableGridLinesItem1, "", False, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "TG", "")})
        Me.ChangeTableBordersItem1.Name = "ChangeTableBordersItem1"
        '
        'ToggleTableCellsBottomBorderItem1
        '
        Me.ToggleTableCellsBottomBorderItem1.Id = 91
        Me.ToggleTableCellsBottomBorderItem1.Name = "ToggleTableCellsBottomBorderItem1"
        '
        'ToggleTableCellsTopBorderItem1
        '
        Me.ToggleTableCellsTopBorderItem1.Id = 92
        Me.ToggleTableCellsTopBorderItem1.Name = "ToggleTableCellsTopBorderItem1"
        '
        'ToggleTableCellsLeftBorderItem1
        '
        Me.ToggleTableCellsLeftBorderItem1.Id = 93
        Me.ToggleTableCellsLeftBorderItem1.Name = "ToggleTableCellsLeftBorderItem1"
        '
        'ToggleTableCellsRightBorderItem1
        '
        Me.ToggleTableCellsRightBorderItem1.Id = 94
        Me.ToggleTableCellsRightBorderItem1.Name = "ToggleTableCellsRightBorderItem1"
        '
        'ResetTableCellsAllBordersItem1
        '
        Me.ResetTableCellsAllBordersItem1.Id = 95
        Me.ResetTableCellsAllBordersItem1.Name = "ResetTableCellsAllBordersItem1"
        '
        'ToggleTableCellsAllBordersItem1
        '
        Me.ToggleTableCellsAllBordersItem1.Id = 96
        Me.ToggleTableCellsAllBordersItem1.Name = "ToggleTableCellsAllBordersItem1"
        '
        'ToggleTableCellsOutsideBorderItem1
        '
        Me.ToggleTableCellsOutsideBorderItem1.Id = 97
        Me.ToggleTableCellsOutsideBorderItem1.Name = "ToggleTableCellsOutsideBorderItem1"
        '
        'ToggleTableCellsInsideBorderItem1
        '
        Me.ToggleTableCellsInsideBorderItem1.Id = 98
        Me.ToggleTableCellsInsideBorderItem1.Name = "ToggleTableCellsInsideBorderItem1"
        '
        'ToggleTableCellsInsideHorizontalBorderItem1
        '
        Me.ToggleTableCellsInsideHorizontalBorderItem1.Id = 99
        Me.ToggleTableCellsInsideHorizontalBorderItem1.Name = "ToggleTableCellsInsideHorizontalBorderItem1"
        '
        'ToggleTableCellsInsideVerticalBorderItem1
        '
        Me.ToggleTableCellsInsideVerticalBorderItem1.Id = 100
        Me.ToggleTableCellsInsideVerticalBorderItem1.Name = "ToggleTableCellsInsideVerticalBorderItem1"
        '
        'ToggleShowTableGridLinesItem1
        '
        Me.ToggleShowTableGridLinesItem1.Id = 101
        Me.ToggleShowTableGridLinesItem1.Name = "ToggleShowTableGridLinesItem1"
        '
        'ChangeTableBorderLineStyleItem1
        '
        Me.ChangeTableBorderLineStyleItem1.Edit = Me.RepositoryItemBorderLineStyle1
        Me.ChangeTableBorderLineStyleItem1.EditWidth = 130
        Me.ChangeTableBorderLineStyleItem1.Id = 102
        Me.ChangeTableBorderLineStyleItem1.Name = "ChangeTableBorderLineStyleItem1"
        '
        'RepositoryItemBorderLineStyle1
        '
        Me.RepositoryItemBorderLineStyle1.AutoHeight = False
        Me.RepositoryItemBorderLineStyle1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemBorderLineStyle1.Control = Me.rtfTemplate
        Me.RepositoryItemBorderLineStyle1.Name = "RepositoryItemBorderLineStyle1"
        '
        'ChangeTableBorderLineWeightItem1
        '
        Me.ChangeTableBorderLineWeightItem1.Edit = Me.RepositoryItemBorderLineWeight1
        Me.ChangeTableBorderLineWeightItem1.EditValue = 20
        Me.ChangeTableBorderLineWeightItem1.EditWidth = 130
        Me.ChangeTableBorderLineWeightItem1.Id = 103
        Me.ChangeTableBorderLineWeightItem1.Name = "ChangeTableBorderLineWeightItem1"
        '
        'RepositoryItemBorderLineWeight1
        '
        Me.RepositoryItemBorderLineWeight1.AutoHeight = False
        Me.RepositoryItemBorderLineWeight1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemBorderLineWeight1.Control = Me.rtfTemplate
        Me.RepositoryItemBorderLineWeight1.Name = "RepositoryItemBorderLineWeight1"
        '
        'ChangeTableBorderColorItem1
        '
        Me.ChangeTableBorderColorItem1.Id = 104
        Me.ChangeTableBorderColorItem1.Name = "ChangeTableBorderColorItem1"
        '
        'SelectTableElementsItem1
        '
        Me.SelectTableElementsItem1.Id = 105
        Me.SelectTableElementsItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableCellItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableColumnItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableRowItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SelectTableItem1)})
        Me.SelectTableElementsItem1.Name = "SelectTableElementsItem1"
        '
        'SelectTableCellItem1
        '
        Me.SelectTableCellItem1.Id = 106
        Me.SelectTableCellItem1.Name = "SelectTableCellItem1"
        '
        'SelectTableColumnItem1
        '
        Me.SelectTableColumnItem1.Id = 107
        Me.SelectTableColumnItem1.Name = "SelectTableColumnItem1"
        '
        'SelectTableRowItem1
        '
        Me.SelectTableRowItem1.Id = 108
        Me.SelectTableRowItem1.Name = "SelectTableRowItem1"
        '
        'SelectTableItem1
        '
        Me.SelectTableItem1.Id = 109
        Me.SelectTableItem1.Name = "SelectTableItem1"
        '
        'DeleteTableElementsItem1
        '
        Me.DeleteTableElementsItem1.Id = 110
        Me.DeleteTableElementsItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ShowDeleteTableCellsFormItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteTableColumnsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteTableRowsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.DeleteTableItem1)})
        Me.DeleteTableElementsItem1.Name = "DeleteTableElementsItem1"
        '
        'ShowDeleteTableCellsFormItem1
        '
        Me.ShowDeleteTableCellsFormItem1.Id = 111
        Me.ShowDeleteTableCellsFormItem1.Name = "ShowDeleteTableCellsFormItem1"
        '
        'DeleteTableColumnsItem1
        '
        Me.DeleteTableColumnsItem1.Id = 112
        Me.DeleteTableColumnsItem1.Name = "DeleteTableColumnsItem1"
        '
        'DeleteTableRowsItem1
        '
        Me.DeleteTableRowsItem1.Id = 113
        Me.DeleteTableRowsItem1.Name = "DeleteTableRowsItem1"
        '
        'DeleteTableItem1
        '
        Me.DeleteTableItem1.Id = 114
        Me.DeleteTableItem1.Name = "DeleteTableItem1"
        '
        'InsertTableRowAboveItem1
        '
        Me.InsertTableRowAboveItem1.Id = 115
        Me.InsertTableRowAboveItem1.Name = "InsertTableRowAboveItem1"
        '
        'InsertTableRowBelowItem1
        '
        Me.InsertTableRowBelowItem1.Id = 116
        Me.InsertTableRowBelowItem1.Name = "InsertTableRowBelowItem1"
        '
        'InsertTableColumnToLeftItem1
        '
        Me.InsertTableColumnToLeftItem1.Id = 117
        Me.InsertTableColumnToLeftItem1.Name = "InsertTableColumnToLeftItem1"
        '
        'InsertTableColumnToRightItem1
        '
        Me.InsertTableColumnToRightItem1.Id = 118
        Me.InsertTableColumnToRightItem1.Name = "InsertTableColumnToRightItem1"
        '
        'ShowInsertTableCellsFormItem1
        '
        Me.ShowInsertTableCellsFormItem1.Id = 119
        Me.ShowInsertTableCellsFormItem1.Name = "ShowInsertTableCellsFormItem1"
        '
        'MergeTableCellsItem1
        '
        Me.MergeTableCellsItem1.Id = 120
        Me.MergeTableCellsItem1.Name = "MergeTableCellsItem1"
        '
        'ShowSplitTableCellsForm1
        '
        Me.ShowSplitTableCellsForm1.Id = 121
        Me.ShowSplitTableCellsForm1.Name = "ShowSplitTableCellsForm1"
        '
        'SplitTableItem1
        '
        Me.SplitTableItem1.Id = 122
        Me.SplitTableItem1.Name = "SplitTableItem1"
        '
        'ToggleTableCellsTopLeftAlignmentItem1
        '
        Me.ToggleTableCellsTopLeftAlignmentItem1.Id = 123
        Me.ToggleTableCellsTopLeftAlignmentItem1.Name = "ToggleTableCellsTopLeftAlignmentItem1"
        '
        'ToggleTableCellsTopCenterAlignmentItem1
        '
        Me.ToggleTableCellsTopCenterAlignmentItem1.Id = 124
        Me.ToggleTableCellsTopCenterAlignmentItem1.Name = "ToggleTableCellsTopCenterAlignmentItem1"
        '
        'ToggleTableCellsTopRightAlignmentItem1
        '
        Me.ToggleTableCellsTopRightAlignmentItem1.Id = 125
        Me.ToggleTableCellsTopRightAlignmentItem1.Name = "ToggleTableCellsTopRightAlignmentItem1"
        '
        'ToggleTableCellsMiddleLeftAlignmentItem1
        '
        Me.ToggleTableCellsMiddleLeftAlignmentItem1.Id = 126
        Me.ToggleTableCellsMiddleLeftAlignmentItem1.Name = "ToggleTableCellsMiddleLeftAlignmentItem1"
        '
        'ToggleTableCellsMiddleCenterAlignmentItem1
        '
        Me.ToggleTableCellsMiddleCenterAlignmentItem1.Id = 127
        Me.ToggleTableCellsMiddleCenterAlignmentItem1.Name = "ToggleTableCellsMiddleCenterAlignmentItem1"
        '
        'ToggleTableCellsMiddleRightAlignmentItem1
        '
        Me.ToggleTableCellsMiddleRightAlignmentItem1.Id = 128
        Me.ToggleTableCellsMiddleRightAlignmentItem1.Name = "ToggleTableCellsMiddleRightAlignmentItem1"
        '
        'ToggleTableCellsBottomLeftAlignmentItem1
        '
        Me.ToggleTableCellsBottomLeftAlignmentItem1.Id = 129
        Me.ToggleTableCellsBottomLeftAlignmentItem1.Name = "ToggleTableCellsBottomLeftAlignmentItem1"
        '
        'ToggleTableCellsBottomCenterAlignmentItem1
        '
        Me.ToggleTableCellsBottomCenterAlignmentItem1.Id = 130
        Me.ToggleTableCellsBottomCenterAlignmentItem1.Name = "ToggleTableCellsBottomCenterAlignmentItem1"
        '
        'ToggleTableCellsBottomRightAlignmentItem1
        '
        Me.ToggleTableCellsBottomRightAlignmentItem1.Id = 131
        Me.ToggleTableCellsBottomRightAlignmentItem1.Name = "ToggleTableCellsBottomRightAlignmentItem1"
        '
        'GoToPageHeaderItem1
        '
        Me.GoToPageHeaderItem1.Id = 132
        Me.GoToPageHeaderItem1.Name = "GoToPageHeaderItem1"
        '
        'GoToPageFooterItem1
        '
        Me.GoToPageFooterItem1.Id = 133
        Me.GoToPageFooterItem1.Name = "GoToPageFooterItem1"
        '
        'GoToNextHeaderFooterItem1
        '
        Me.GoToNextHeaderFooterItem1.Id = 134
        Me.GoToNextHeaderFooterItem1.Name = "GoToNextHeaderFooterItem1"
        '
        'GoToPreviousHeaderFooterItem1
        '
        Me.GoToPreviousHeaderFooterItem1.Id = 135
        Me.GoToPreviousHeaderFooterItem1.Name = "GoToPreviousHeaderFooterItem1"
        '
        'ToggleLinkToPreviousItem1
        '
        Me.ToggleLinkToPreviousItem1.Id = 136
        Me.ToggleLinkToPreviousItem1.Name = "ToggleLinkToPreviousItem1"
        '
        'ToggleDifferentFirstPageItem1
        '
        Me.ToggleDifferentFirstPageItem1.Id = 137
        Me.ToggleDifferentFirstPageItem1.Name = "ToggleDifferentFirstPageItem1"
        '
        'ToggleDifferentOddAndEvenPagesItem1
        '
        Me.ToggleDifferentOddAndEvenPagesItem1.Id = 138
        Me.ToggleDifferentOddAndEvenPagesItem1.Name = "ToggleDifferentOddAndEvenPagesItem1"
        '
        'ClosePageHeaderFooterItem1
        '
        Me.ClosePageHeaderFooterItem1.Id = 139
        Me.ClosePageHeaderFooterItem1.Name = "ClosePageHeaderFooterItem1"
        '
        'InsertTableItem1
        '
        Me.InsertTableItem1.Id = 140
        Me.InsertTableItem1.Name = "InsertTableItem1"
        '
        'InsertBookmarkItem1
        '
        Me.InsertBookmarkItem1.Id = 141
        Me.InsertBookmarkItem1.Name = "InsertBookmarkItem1"
        '
        'InsertHyperlinkItem1
        '
        Me.InsertHyperlinkItem1.Id = 142
        Me.InsertHyperlinkItem1.Name = "InsertHyperlinkItem1"
        '
        'EditPageHeaderItem1
        '
        Me.EditPageHeaderItem1.Id = 143
        Me.EditPageHeaderItem1.Name = "EditPageHeaderItem1"
        '
        'EditPageFooterItem1
        '
        Me.EditPageFooterItem1.Id = 144
        Me.EditPageFooterItem1.Name = "EditPageFooterItem1"
        '
        'InsertPageNumberItem1
        '
        Me.InsertPageNumberItem1.Id = 145
        Me.InsertPageNumberItem1.Name = "InsertPageNumberItem1"
        '
        'InsertPageCountItem1
        '
        Me.InsertPageCountItem1.Id = 146
        Me.InsertPageCountItem1.Name = "InsertPageCountItem1"
        '
        'InsertSymbolItem1
        '
        Me.InsertSymbolItem1.Id = 147
        Me.InsertSymbolItem1.Name = "InsertSymbolItem1"
        '
        'ChangeSectionPageMarginsItem1
        '
        Me.ChangeSectionPageMarginsItem1.Id = 148
        Me.ChangeSectionPageMarginsItem1.ImageOptions.Image = CType(resources.GetObject("ChangeSectionPageMarginsItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.ChangeSectionPageMarginsItem1.ImageOptions.LargeImage = CType(resources.GetObject("ChangeSectionPageMarginsItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ChangeSectionPageMarginsItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SetNormalSectionPageMarginsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetNarrowSectionPageMarginsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetModerateSectionPageMarginsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetWideSectionPageMarginsItem1)})
        Me.ChangeSectionPageMarginsItem1.Name = "ChangeSectionPageMarginsItem1"
        '
        'SetNormalSectionPageMarginsItem1
        '
        Me.SetNormalSectionPageMarginsItem1.Id = 149
        Me.SetNormalSectionPageMarginsItem1.Name = "SetNormalSectionPageMarginsItem1"
        '
        'SetNarrowSectionPageMarginsItem1
        '
        Me.SetNarrowSectionPageMarginsItem1.Id = 150
        Me.SetNarrowSectionPageMarginsItem1.Name = "SetNarrowSectionPageMarginsItem1"
        '
        'SetModerateSectionPageMarginsItem1
        '
        Me.SetModerateSectionPageMarginsItem1.Id = 151
        Me.SetModerateSectionPageMarginsItem1.Name = "SetModerateSectionPageMarginsItem1"
        '
        'SetWideSectionPageMarginsItem1
        '
        Me.SetWideSectionPageMarginsItem1.Id = 152
        Me.SetWideSectionPageMarginsItem1.Name = "SetWideSectionPageMarginsItem1"
        '
        'ChangeSectionPageOrientationItem1
        '
        Me.ChangeSectionPageOrientationItem1.Id = 153
        Me.ChangeSectionPageOrientationItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SetPortraitPageOrientationItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetLandscapePageOrientationItem1)})
        Me.ChangeSectionPageOrientationItem1.Name = "ChangeSectionPageOrientationItem1"
        '
        'SetPortraitPageOrientationItem1
        '
        Me.SetPortraitPageOrientationItem1.Id = 154
        Me.SetPortraitPageOrientationItem1.Name = "SetPortraitPageOrientationItem1"
        '
        'SetLandscapePageOrientationItem1
        '
        Me.SetLandscapePageOrientationItem1.Id = 155
        Me.SetLandscapePageOrientationItem1.Name = "SetLandscapePageOrientationItem1"
        '
        'ChangeSectionPaperKindItem1
        '
        Me.ChangeSectionPaperKindItem1.Id = 156
        Me.ChangeSectionPaperKindItem1.Name = "ChangeSectionPaperKindItem1"
        '
        'ChangeSectionColumnsItem1
        '
        Me.ChangeSectionColumnsItem1.Id = 157
        Me.ChangeSectionColumnsItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SetSectionOneColumnItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetSectionTwoColumnsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetSectionThreeColumnsItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ShowColumnsSetupFormItem1)})
        Me.ChangeSectionColumnsItem1.Name = "ChangeSectionColumnsItem1"
        '
        'SetSectionOneColumnItem1
        '
        Me.SetSectionOneColumnItem1.Id = 158
        Me.SetSectionOneColumnItem1.Name = "SetSectionOneColumnItem1"
        '
        'SetSectionTwoColumnsItem1
        '
        Me.SetSectionTwoColumnsItem1.Id = 159
        Me.SetSectionTwoColumnsItem1.Name = "SetSectionTwoColumnsItem1"
        '
        'SetSectionThreeColumnsItem1
        '
        Me.SetSectionThreeColumnsItem1.Id = 160
        Me.SetSectionThreeColumnsItem1.Name = "SetSectionThreeColumnsItem1"
        '
        'ShowColumnsSetupFormItem1
        '
        Me.ShowColumnsSetupFormItem1.Id = 161
        Me.ShowColumnsSetupFormItem1.Name = "ShowColumnsSetupFormItem1"
        '
        'InsertBreakItem1
        '
        Me.InsertBreakItem1.Id = 162
        Me.InsertBreakItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.InsertPageBreakItem2, "", False, True, True, 0, Nothing, DevExpress.XtraBars.BarItemPaintStyle.Standard, "B", ""), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertColumnBreakItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertSectionBreakNextPageItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertSectionBreakEvenPageItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.InsertSectionBreakOddPageItem1)})
        Me.InsertBreakItem1.Name = "InsertBreakItem1"
        '
        'InsertPageBreakItem2
        '
        Me.InsertPageBreakItem2.Id = 163
        Me.InsertPageBreakItem2.Name = "InsertPageBreakItem2"
        '
        'InsertColumnBreakItem1
        '
        Me.InsertColumnBreakItem1.Id = 164
        Me.InsertColumnBreakItem1.Name = "InsertColumnBreakItem1"
        '
        'InsertSectionBreakNextPageItem1
        '
        Me.InsertSectionBreakNextPageItem1.Id = 165
        Me.InsertSectionBreakNextPageItem1.Name = "InsertSectionBreakNextPageItem1"
        '
        'InsertSectionBreakEvenPageItem1
        '
        Me.InsertSectionBreakEvenPageItem1.Id = 166
        Me.InsertSectionBreakEvenPageItem1.Name = "InsertSectionBreakEvenPageItem1"
        '
        'InsertSectionBreakOddPageItem1
        '
        Me.InsertSectionBreakOddPageItem1.Id = 167
        Me.InsertSectionBreakOddPageItem1.Name = "InsertSectionBreakOddPageItem1"
        '
        'ChangeSectionLineNumberingItem1
        '
        Me.ChangeSectionLineNumberingItem1.Id = 168
        Me.ChangeSectionLineNumberingItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.SetSectionLineNumberingNoneItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetSectionLineNumberingContinuousItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetSectionLineNumberingRestartNewPageItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.SetSectionLineNumberingRestartNewSectionItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ToggleParagraphSuppressLineNumbersItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.ShowLineNumberingFormItem1)})
        Me.ChangeSectionLineNumberingItem1.Name = "ChangeSectionLineNumberingItem1"
        '
        'SetSectionLineNumberingNoneItem1
        '
        Me.SetSectionLineNumberingNoneItem1.Id = 169
        Me.SetSectionLineNumberingNoneItem1.Name = "SetSectionLineNumberingNoneItem1"
        '
        'SetSectionLineNumberingContinuousItem1
        '
        Me.SetSectionLineNumberingContinuousItem1.Id = 170
        Me.SetSectionLineNumberingContinuousItem1.Name = "SetSectionLineNumberingContinuousItem1"
        '
        'SetSectionLineNumberingRestartNewPageItem1
        '
        Me.SetSectionLineNumberingRestartNewPageItem1.Id = 171
        Me.SetSectionLineNumberingRestartNewPageItem1.Name = "SetSectionLineNumberingRestartNewPageItem1"
        '
        'SetSectionLineNumberingRestartNewSectionItem1
        '
        Me.SetSectionLineNumberingRestartNewSectionItem1.Id = 172
        Me.SetSectionLineNumberingRestartNewSectionItem1.Name = "SetSectionLineNumberingRestartNewSectionItem1"
        '
        'ToggleParagraphSuppressLineNumbersItem1
        '
        Me.ToggleParagraphSuppressLineNumbersItem1.Id = 173
        Me.ToggleParagraphSuppressLineNumbersItem1.Name = "ToggleParagraphSuppressLineNumbersItem1"
        '
        'ShowLineNumberingFormItem1
        '
        Me.ShowLineNumberingFormItem1.Id = 174
        Me.ShowLineNumberingFormItem1.Name = "ShowLineNumberingFormItem1"
        '
        'bcSucessSQL
        '
        Me.bcSucessSQL.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bcSucessSQL.Caption = "Confirmation Required"
        Me.bcSucessSQL.Id = 175
        Me.bcSucessSQL.Name = "bcSucessSQL"
        '
        'btnEmailLetter
        '
        Me.btnEmailLetter.Caption = "Email"
        Me.btnEmailLetter.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnEmailLetter.Hint = "Send the document as an email"
        Me.btnEmailLetter.Id = 176
        Me.btnEmailLetter.ImageOptions.SvgImage = CType(resources.GetObject("btnEmailLetter.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnEmailLetter.Name = "btnEmailLetter"
        Me.btnEmailLetter.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnMergeToEmail
        '
        Me.btnMergeToEmail.Caption = "Email Directly"
        Me.btnMergeToEmail.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnMergeToEmail.Hint = "Sends the emails straight away, with no option to review"
        Me.btnMergeToEmail.Id = 177
        Me.btnMergeToEmail.ImageOptions.Image = CType(resources.GetObject("btnMergeToEmail.ImageOptions.Image"), System.Drawing.Image)
        Me.btnMergeToEmail.Name = "btnMergeToEmail"
        '
        'btnSave
        '
        Me.btnSave.Caption = "Save"
        Me.btnSave.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnSave.Description = "Save the template"
        Me.btnSave.Id = 178
        Me.btnSave.ImageOptions.SvgImage = CType(resources.GetObject("btnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnImportTemplate
        '
        Me.btnImportTemplate.Caption = "Import"
        Me.btnImportTemplate.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnImportTemplate.Hint = "Import an existing document to be the base of the template"
        Me.btnImportTemplate.Id = 179
        Me.btnImportTemplate.ImageOptions.SvgImage = CType(resources.GetObject("btnImportTemplate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnImportTemplate.Name = "btnImportTemplate"
        Me.btnImportTemplate.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'btnSaveResults
        '
        Me.btnSaveResults.Caption = "Save"
        Me.btnSaveResults.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnSaveResults.Id = 180
        Me.btnSaveResults.ImageOptions.SvgImage = CType(resources.GetObject("btnSaveResults.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSaveResults.Name = "btnSaveResults"
        '
        'btnEmailSendSelected
        '
        Me.btnEmailSendSelected.Caption = "Send Selected"
        Me.btnEmailSendSelected.Hint = "Send the selected emails"
        Me.btnEmailSendSelected.Id = 181
        Me.btnEmailSendSelected.ImageOptions.SvgImage = CType(resources.GetObject("btnEmailSendSelected.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnEmailSendSelected.Name = "btnEmailSendSelected"
        Me.btnEmailSendSelected.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnEmailSendAll
        '
        Me.btnEmailSendAll.Caption = "Send All"
        Me.btnEmailSendAll.Hint = "Send All the emails"
        Me.btnEmailSendAll.Id = 182
        Me.btnEmailSendAll.ImageOptions.SvgImage = CType(resources.GetObject("btnEmailSendAll.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnEmailSendAll.Name = "btnEmailSendAll"
        Me.btnEmailSendAll.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnEmailSendCurrent
        '
        Me.btnEmailSendCurrent.Caption = "Send Current"
        Me.btnEmailSendCurrent.Id = 183
        Me.btnEmailSendCurrent.ImageOptions.SvgImage = CType(resources.GetObject("btnEmailSendCurrent.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnEmailSendCurrent.Name = "btnEmailSendCurrent"
        Me.btnEmailSendCurrent.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnEmailDeleteSelected
        '
        Me.btnEmailDeleteSelected.Caption = "Delete Selected"
        Me.btnEmailDeleteSelected.Id = 184
        Me.btnEmailDeleteSelected.ImageOptions.SvgImage = CType(resources.GetObject("btnEmailDeleteSelected.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnEmailDeleteSelected.Name = "btnEmailDeleteSelected"
        Me.btnEmailDeleteSelected.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'btnEmailDeleteCurrent
        '
        Me.btnEmailDeleteCurrent.Caption = "Delete Current"
        Me.btnEmailDeleteCurrent.Id = 185
        Me.btnEmailDeleteCurrent.ImageOptions.SvgImage = CType(resources.GetObject("btnEmailDeleteCurrent.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnEmailDeleteCurrent.Name = "btnEmailDeleteCurrent"
        Me.btnEmailDeleteCurrent.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'btnMergeToReview
        '
        Me.btnMergeToReview.Caption = "Run Email"
        Me.btnMergeToReview.Id = 186
        Me.btnMergeToReview.ImageOptions.SvgImage = CType(resources.GetObject("btnMergeToReview.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnMergeToReview.Name = "btnMergeToReview"
        Me.btnMergeToReview.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnDownloadTemplates
        '
        Me.btnDownloadTemplates.Caption = "Download Templates"
        Me.btnDownloadTemplates.Hint = "Download the latest templates for your project"
        Me.btnDownloadTemplates.Id = 187
        Me.btnDownloadTemplates.ImageOptions.SvgImage = CType(resources.GetObject("btnDownloadTemplates.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnDownloadTemplates.Name = "btnDownloadTemplates"
        Me.btnDownloadTemplates.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnSaveToSentItems
        '
        Me.btnSaveToSentItems.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.btnSaveToSentItems.Caption = "Add to Sent Items"
        Me.btnSaveToSentItems.Down = True
        Me.btnSaveToSentItems.Hint = "Select if you want the emails you send to appear in your sent items e.g. when yo" &
    "u send a newsletter you don't want each copy in your sent items"
        Me.btnSaveToSentItems.Id = 188
        Me.btnSaveToSentItems.ImageOptions.SvgImage = CType(resources.GetObject("btnSaveToSentItems.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSaveToSentItems.Name = "btnSaveToSentItems"
        Me.btnSaveToSentItems.RibbonStyle = CType(((DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText) Or DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithoutText), DevExpress.XtraBars.Ribbon.RibbonItemStyles)
        Me.btnSaveToSentItems.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'lbOfficeAccount
        '
        Me.lbOfficeAccount.Caption = "Not Connected"
        Me.lbOfficeAccount.Id = 189
        Me.lbOfficeAccount.ImageOptions.SvgImage = CType(resources.GetObject("lbOfficeAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbOfficeAccount.Name = "lbOfficeAccount"
        '
        'RibbonPageCategory2
        '
        Me.RibbonPageCategory2.Name = "RibbonPageCategory2"
        Me.RibbonPageCategory2.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.HomeRibbonPage1, Me.RibbonPage6})
        Me.RibbonPageCategory2.Text = "galretiaWrite"
        '
        'HomeRibbonPage1
        '
        Me.HomeRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup2, Me.RibbonPageGroup3, Me.RibbonPageGroup5, Me.CommonRibbonPageGroup1})
        Me.HomeRibbonPage1.Name = "HomeRibbonPage1"
        Me.HomeRibbonPage1.Text = "galretiaWrite"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.becboReports)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.becboTemplates)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Reports"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.ItemLinks.Add(Me.bedtpSD)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.bedtpFD)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.becboOpt1)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.becboOpt2)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.beTxtOpt)
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "Criteria"
        '
        'RibbonPageGroup5
        '
        Me.RibbonPageGroup5.ItemLinks.Add(Me.btnRunReport)
        Me.RibbonPageGroup5.ItemLinks.Add(Me.btnMergeToReview)
        Me.RibbonPageGroup5.Name = "RibbonPageGroup5"
        Me.RibbonPageGroup5.Text = "Run"
        '
        'CommonRibbonPageGroup1
        '
        Me.CommonRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.CommonRibbonPageGroup1.ItemLinks.Add(Me.btnEmailLetter)
        Me.CommonRibbonPageGroup1.ItemLinks.Add(Me.PrintPreviewItem1)
        Me.CommonRibbonPageGroup1.ItemLinks.Add(Me.QuickPrintItem1)
        Me.CommonRibbonPageGroup1.ItemLinks.Add(Me.btnSaveResults)
        Me.CommonRibbonPageGroup1.ItemLinks.Add(Me.PrintItem1, "P")
        Me.CommonRibbonPageGroup1.ItemLinks.Add(Me.btnClose, True)
        Me.CommonRibbonPageGroup1.Name = "CommonRibbonPageGroup1"
        Me.CommonRibbonPageGroup1.Text = "Options"
        '
        'RibbonPage6
        '
        Me.RibbonPage6.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup8})
        Me.RibbonPage6.Name = "RibbonPage6"
        Me.RibbonPage6.Text = "Emails"
        '
        'RibbonPageGroup8
        '
        Me.RibbonPageGroup8.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup8.ItemLinks.Add(Me.btnEmailSendAll)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.btnEmailSendSelected)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.btnEmailSendCurrent)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.btnSaveToSentItems)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.btnEmailDeleteSelected, True)
        Me.RibbonPageGroup8.ItemLinks.Add(Me.btnEmailDeleteCurrent)
        Me.RibbonPageGroup8.Name = "RibbonPageGroup8"
        Me.RibbonPageGroup8.Text = "Email"
        '
        'RibbonPageCategory1
        '
        Me.RibbonPageCategory1.Name = "RibbonPageCategory1"
        Me.RibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1, Me.RibbonPage5, Me.InsertRibbonPage1, Me.RibbonPage2, Me.RibbonPage3, Me.PageLayoutRibbonPage1})
        Me.RibbonPageCategory1.Text = "Template"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup4, Me.RibbonPageGroup6})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Template"
        '
        'RibbonPageGroup4
        '
        Me.RibbonPageGroup4.ItemLinks.Add(Me.FileNewItem1, "N")
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnDownloadTemplates)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnImportTemplate)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnMakeMulti)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnSaveTemplateAs)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnSave)
        Me.RibbonPageGroup4.Name = "RibbonPageGroup4"
        Me.RibbonPageGroup4.Text = "File"
        '
        'RibbonPageGroup6
        '
        Me.RibbonPageGroup6.ItemLinks.Add(Me.CutItem1, "X")
        Me.RibbonPageGroup6.ItemLinks.Add(Me.CopyItem1, "C")
        Me.RibbonPageGroup6.ItemLinks.Add(Me.PasteItem1, "V")
        Me.RibbonPageGroup6.ItemLinks.Add(Me.FindItem1, "FD")
        Me.RibbonPageGroup6.ItemLinks.Add(Me.ReplaceItem1, "R")
        Me.RibbonPageGroup6.ItemLinks.Add(Me.UndoItem1)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.RedoItem1)
        Me.RibbonPageGroup6.Name = "RibbonPageGroup6"
        Me.RibbonPageGroup6.Text = "Edit"
        '
        'RibbonPage5
        '
        Me.RibbonPage5.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.MailMergeRibbonPageGroup1, Me.RibbonPageGroup7})
        Me.RibbonPage5.Name = "RibbonPage5"
        Me.RibbonPage5.Text = "Data"
        '
        'MailMergeRibbonPageGroup1
        '
        Me.MailMergeRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.MailMergeRibbonPageGroup1.ItemLinks.Add(Me.btnLoadData, True, "", "", True)
        Me.MailMergeRibbonPageGroup1.ItemLinks.Add(Me.InsertMergeFieldItem1)
        Me.MailMergeRibbonPageGroup1.ItemLinks.Add(Me.btnAddTodaysDate)
        Me.MailMergeRibbonPageGroup1.ItemLinks.Add(Me.btnAddCreateDate)
        Me.MailMergeRibbonPageGroup1.ItemLinks.Add(Me.ShowAllFieldCodesItem1, True)
        Me.MailMergeRibbonPageGroup1.ItemLinks.Add(Me.ShowAllFieldResultsItem1)
        Me.MailMergeRibbonPageGroup1.ItemLinks.Add(Me.ToggleViewMergedDataItem1, "P")
        Me.MailMergeRibbonPageGroup1.Name = "MailMergeRibbonPageGroup1"
        Me.MailMergeRibbonPageGroup1.Text = "Data"
        '
        'RibbonPageGroup7
        '
        Me.RibbonPageGroup7.ItemLinks.Add(Me.btnFirstRecord)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.btnPreviousRecord)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.btnNextRecord)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.btnLastRecord)
        Me.RibbonPageGroup7.Name = "RibbonPageGroup7"
        Me.RibbonPageGroup7.Text = "Vew Record"
        '
        'InsertRibbonPage1
        '
        Me.InsertRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.PagesRibbonPageGroup1, Me.IllustrationsRibbonPageGroup1, Me.TablesRibbonPageGroup1, Me.LinksRibbonPageGroup1, Me.HeaderFooterRibbonPageGroup1, Me.SymbolsRibbonPageGroup1})
        Me.InsertRibbonPage1.Name = "InsertRibbonPage1"
        '
        'PagesRibbonPageGroup1
        '
        Me.PagesRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.PagesRibbonPageGroup1.ItemLinks.Add(Me.InsertPageBreakItem1, "B")
        Me.PagesRibbonPageGroup1.Name = "PagesRibbonPageGroup1"
        '
        'IllustrationsRibbonPageGroup1
        '
        Me.IllustrationsRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.IllustrationsRibbonPageGroup1.ItemLinks.Add(Me.InsertPictureItem1, "P")
        Me.IllustrationsRibbonPageGroup1.Name = "IllustrationsRibbonPageGroup1"
        Me.IllustrationsRibbonPageGroup1.Text = "Images"
        '
        'TablesRibbonPageGroup1
        '
        Me.TablesRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.TablesRibbonPageGroup1.ItemLinks.Add(Me.InsertTableItem1, "T")
        Me.TablesRibbonPageGroup1.Name = "TablesRibbonPageGroup1"
        '
        'LinksRibbonPageGroup1
        '
        Me.LinksRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.LinksRibbonPageGroup1.ItemLinks.Add(Me.InsertBookmarkItem1, "K")
        Me.LinksRibbonPageGroup1.ItemLinks.Add(Me.InsertHyperlinkItem1, "I")
        Me.LinksRibbonPageGroup1.Name = "LinksRibbonPageGroup1"
        '
        'HeaderFooterRibbonPageGroup1
        '
        Me.HeaderFooterRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.HeaderFooterRibbonPageGroup1.ItemLinks.Add(Me.EditPageHeaderItem1, "H")
        Me.HeaderFooterRibbonPageGroup1.ItemLinks.Add(Me.EditPageFooterItem1, "O")
        Me.HeaderFooterRibbonPageGroup1.ItemLinks.Add(Me.InsertPageNumberItem1, "NU")
        Me.HeaderFooterRibbonPageGroup1.ItemLinks.Add(Me.InsertPageCountItem1)
        Me.HeaderFooterRibbonPageGroup1.Name = "HeaderFooterRibbonPageGroup1"
        '
        'SymbolsRibbonPageGroup1
        '
        Me.SymbolsRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.SymbolsRibbonPageGroup1.ItemLinks.Add(Me.InsertSymbolItem1, "U")
        Me.SymbolsRibbonPageGroup1.Name = "SymbolsRibbonPageGroup1"
        '
        'RibbonPage2
        '
        Me.RibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.FontRibbonPageGroup1, Me.EditingRibbonPageGroup1})
        Me.RibbonPage2.Name = "RibbonPage2"
        Me.RibbonPage2.Text = "Format"
        '
        'FontRibbonPageGroup1
        '
        Me.FontRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[True]
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ChangeFontNameItem1, "FF")
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.FontSizeIncreaseItem1, "FG")
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.FontSizeDecreaseItem1, "FK")
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ChangeFontColorItem1, "FC")
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontBoldItem1)
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ChangeFontBackColorItem1, "I")
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontItalicItem1)
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontUnderlineItem1)
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontDoubleUnderlineItem1)
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontStrikeoutItem1)
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontDoubleStrikeoutItem1)
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontSuperscriptItem1)
        Me.FontRibbonPageGroup1.ItemLinks.Add(Me.ToggleFontSubscriptItem1)
        Me.FontRibbonPageGroup1.Name = "FontRibbonPageGroup1"
        Me.FontRibbonPageGroup1.Text = "Text"
        '
        'EditingRibbonPageGroup1
        '
        Me.EditingRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.EditingRibbonPageGroup1.ItemLinks.Add(Me.UndoItem1, True, "", "", True)
        Me.EditingRibbonPageGroup1.ItemLinks.Add(Me.RedoItem1)
        Me.EditingRibbonPageGroup1.Name = "EditingRibbonPageGroup1"
        Me.EditingRibbonPageGroup1.Text = "Edit"
        '
        'RibbonPage3
        '
        Me.RibbonPage3.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ParagraphRibbonPageGroup1})
        Me.RibbonPage3.Name = "RibbonPage3"
        Me.RibbonPage3.Text = "Paragraph"
        '
        'ParagraphRibbonPageGroup1
        '
        Me.ParagraphRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[True]
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleParagraphAlignmentLeftItem1, "AL")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleParagraphAlignmentCenterItem1, "AC")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleParagraphAlignmentRightItem1, "AR")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleParagraphAlignmentJustifyItem1, "AJ")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ChangeStyleItem1, True, "", "", True)
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleNumberingListItem1, "N")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleBulletedListItem1, "U")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleMultiLevelListItem1, "M")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.DecreaseIndentItem1, True, "AO", "", True)
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.IncreaseIndentItem1, "AI")
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ToggleShowWhitespaceItem1, True)
        Me.ParagraphRibbonPageGroup1.ItemLinks.Add(Me.ShowParagraphFormItem1)
        Me.ParagraphRibbonPageGroup1.Name = "ParagraphRibbonPageGroup1"
        '
        'PageLayoutRibbonPage1
        '
        Me.PageLayoutRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.PageSetupRibbonPageGroup1})
        Me.PageLayoutRibbonPage1.Name = "PageLayoutRibbonPage1"
        '
        'PageSetupRibbonPageGroup1
        '
        Me.PageSetupRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[True]
        Me.PageSetupRibbonPageGroup1.ItemLinks.Add(Me.ChangeSectionPageMarginsItem1, "M")
        Me.PageSetupRibbonPageGroup1.ItemLinks.Add(Me.ChangeSectionPageOrientationItem1, "O")
        Me.PageSetupRibbonPageGroup1.ItemLinks.Add(Me.ChangeSectionPaperKindItem1, "SZ")
        Me.PageSetupRibbonPageGroup1.ItemLinks.Add(Me.ChangeSectionColumnsItem1, "J")
        Me.PageSetupRibbonPageGroup1.ItemLinks.Add(Me.InsertBreakItem1, "B")
        Me.PageSetupRibbonPageGroup1.ItemLinks.Add(Me.ChangeSectionLineNumberingItem1, "LN")
        Me.PageSetupRibbonPageGroup1.Name = "PageSetupRibbonPageGroup1"
        '
        'TableToolsRibbonPageCategory1
        '
        Me.TableToolsRibbonPageCategory1.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(20, Byte), Integer))
        Me.TableToolsRibbonPageCategory1.Appearance.Options.UseBackColor = True
        Me.TableToolsRibbonPageCategory1.Control = Me.rtfTemplate
        Me.TableToolsRibbonPageCategory1.Name = "TableToolsRibbonPageCategory1"
        Me.TableToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.TableDesignRibbonPage1, Me.TableLayoutRibbonPage1})
        '
        'TableDesignRibbonPage1
        '
        Me.TableDesignRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.TableStylesRibbonPageGroup1, Me.TableDrawBordersRibbonPageGroup1})
        Me.TableDesignRibbonPage1.Name = "TableDesignRibbonPage1"
        '
        'TableStylesRibbonPageGroup1
        '
        Me.TableStylesRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.TableStylesRibbonPageGroup1.ItemLinks.Add(Me.ChangeTableCellsShadingItem1, "H")
        Me.TableStylesRibbonPageGroup1.ItemLinks.Add(Me.ChangeTableBordersItem1, "B")
        Me.TableStylesRibbonPageGroup1.Name = "TableStylesRibbonPageGroup1"
        '
        'TableDrawBordersRibbonPageGroup1
        '
        Me.TableDrawBordersRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[True]
        Me.TableDrawBordersRibbonPageGroup1.ItemLinks.Add(Me.ChangeTableBorderLineStyleItem1)
        Me.TableDrawBordersRibbonPageGroup1.ItemLinks.Add(Me.ChangeTableBorderLineWeightItem1)
        Me.TableDrawBordersRibbonPageGroup1.ItemLinks.Add(Me.ChangeTableBorderColorItem1, "C")
        Me.TableDrawBordersRibbonPageGroup1.Name = "TableDrawBordersRibbonPageGroup1"
        '
        'TableLayoutRibbonPage1
        '
        Me.TableLayoutRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.TableTableRibbonPageGroup1, Me.TableRowsAndColumnsRibbonPageGroup1, Me.TableMergeRibbonPageGroup1, Me.TableAlignmentRibbonPageGroup1})
        Me.TableLayoutRibbonPage1.Name = "TableLayoutRibbonPage1"
        '
        'TableTableRibbonPageGroup1
        '
        Me.TableTableRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.TableTableRibbonPageGroup1.ItemLinks.Add(Me.SelectTableElementsItem1, "K")
        Me.TableTableRibbonPageGroup1.ItemLinks.Add(Me.ToggleShowTableGridLinesItem1, "TG")
        Me.TableTableRibbonPageGroup1.Name = "TableTableRibbonPageGroup1"
        '
        'TableRowsAndColumnsRibbonPageGroup1
        '
        Me.TableRowsAndColumnsRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[True]
        Me.TableRowsAndColumnsRibbonPageGroup1.ItemLinks.Add(Me.DeleteTableElementsItem1, "D")
        Me.TableRowsAndColumnsRibbonPageGroup1.ItemLinks.Add(Me.InsertTableRowAboveItem1, "A")
        Me.TableRowsAndColumnsRibbonPageGroup1.ItemLinks.Add(Me.InsertTableRowBelowItem1, "E")
        Me.TableRowsAndColumnsRibbonPageGroup1.ItemLinks.Add(Me.InsertTableColumnToLeftItem1, "L")
        Me.TableRowsAndColumnsRibbonPageGroup1.ItemLinks.Add(Me.InsertTableColumnToRightItem1, "R")
        Me.TableRowsAndColumnsRibbonPageGroup1.ItemLinks.Add(Me.ShowInsertTableCellsFormItem1)
        Me.TableRowsAndColumnsRibbonPageGroup1.Name = "TableRowsAndColumnsRibbonPageGroup1"
        '
        'TableMergeRibbonPageGroup1
        '
        Me.TableMergeRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.TableMergeRibbonPageGroup1.ItemLinks.Add(Me.MergeTableCellsItem1, "M")
        Me.TableMergeRibbonPageGroup1.ItemLinks.Add(Me.ShowSplitTableCellsForm1, "P")
        Me.TableMergeRibbonPageGroup1.ItemLinks.Add(Me.SplitTableItem1, "Q")
        Me.TableMergeRibbonPageGroup1.Name = "TableMergeRibbonPageGroup1"
        '
        'TableAlignmentRibbonPageGroup1
        '
        Me.TableAlignmentRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsTopLeftAlignmentItem1, "TL")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsTopCenterAlignmentItem1, "TC")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsTopRightAlignmentItem1, "TR")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsMiddleLeftAlignmentItem1, "CL")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsMiddleCenterAlignmentItem1, "CC")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsMiddleRightAlignmentItem1, "CR")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsBottomLeftAlignmentItem1, "BL")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsBottomCenterAlignmentItem1, "BC")
        Me.TableAlignmentRibbonPageGroup1.ItemLinks.Add(Me.ToggleTableCellsBottomRightAlignmentItem1, "BR")
        Me.TableAlignmentRibbonPageGroup1.Name = "TableAlignmentRibbonPageGroup1"
        '
        'HeaderFooterToolsRibbonPageCategory1
        '
        Me.HeaderFooterToolsRibbonPageCategory1.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(176, Byte), Integer), CType(CType(35, Byte), Integer))
        Me.HeaderFooterToolsRibbonPageCategory1.Appearance.Options.UseBackColor = True
        Me.HeaderFooterToolsRibbonPageCategory1.Control = Me.rtfTemplate
        Me.HeaderFooterToolsRibbonPageCategory1.Name = "HeaderFooterToolsRibbonPageCategory1"
        Me.HeaderFooterToolsRibbonPageCategory1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.HeaderFooterToolsDesignRibbonPage1})
        '
        'HeaderFooterToolsDesignRibbonPage1
        '
        Me.HeaderFooterToolsDesignRibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1, Me.HeaderFooterToolsDesignOptionsRibbonPageGroup1, Me.HeaderFooterToolsDesignCloseRibbonPageGroup1})
        Me.HeaderFooterToolsDesignRibbonPage1.Name = "HeaderFooterToolsDesignRibbonPage1"
        '
        'HeaderFooterToolsDesignNavigationRibbonPageGroup1
        '
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1.ItemLinks.Add(Me.GoToPageHeaderItem1, "E")
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1.ItemLinks.Add(Me.GoToPageFooterItem1, "G")
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1.ItemLinks.Add(Me.GoToNextHeaderFooterItem1, "X")
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1.ItemLinks.Add(Me.GoToPreviousHeaderFooterItem1, "R")
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1.ItemLinks.Add(Me.ToggleLinkToPreviousItem1, "K")
        Me.HeaderFooterToolsDesignNavigationRibbonPageGroup1.Name = "HeaderFooterToolsDesignNavigationRibbonPageGroup1"
        '
        'HeaderFooterToolsDesignOptionsRibbonPageGroup1
        '
        Me.HeaderFooterToolsDesignOptionsRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.HeaderFooterToolsDesignOptionsRibbonPageGroup1.ItemLinks.Add(Me.ToggleDifferentFirstPageItem1, "A")
        Me.HeaderFooterToolsDesignOptionsRibbonPageGroup1.ItemLinks.Add(Me.ToggleDifferentOddAndEvenPagesItem1, "V")
        Me.HeaderFooterToolsDesignOptionsRibbonPageGroup1.Name = "HeaderFooterToolsDesignOptionsRibbonPageGroup1"
        '
        'HeaderFooterToolsDesignCloseRibbonPageGroup1
        '
        Me.HeaderFooterToolsDesignCloseRibbonPageGroup1.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.HeaderFooterToolsDesignCloseRibbonPageGroup1.ItemLinks.Add(Me.ClosePageHeaderFooterItem1, "C")
        Me.HeaderFooterToolsDesignCloseRibbonPageGroup1.Name = "HeaderFooterToolsDesignCloseRibbonPageGroup1"
        '
        'RepositoryItemRichEditFontSizeEdit1
        '
        Me.RepositoryItemRichEditFontSizeEdit1.AutoHeight = False
        Me.RepositoryItemRichEditFontSizeEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemRichEditFontSizeEdit1.Control = Me.rtfTemplate
        Me.RepositoryItemRichEditFontSizeEdit1.Name = "RepositoryItemRichEditFontSizeEdit1"
        '
        'RepositoryItemDateEdit1
        '
        Me.RepositoryItemDateEdit1.AutoHeight = False
        Me.RepositoryItemDateEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemDateEdit1.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemDateEdit1.Name = "RepositoryItemDateEdit1"
        '
        'RepositoryItemButtonEdit1
        '
        Me.RepositoryItemButtonEdit1.AutoHeight = False
        Me.RepositoryItemButtonEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1"
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbOfficeAccount)
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbRecordCount)
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbCurrentRecord)
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbReportName)
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbReportPath)
        Me.RibbonStatusBar.ItemLinks.Add(Me.bcSucessSQL)
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 643)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(1173, 26)
        '
        'rtfResults
        '
        Me.rtfResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtfResults.Location = New System.Drawing.Point(0, 0)
        Me.rtfResults.MenuManager = Me.RibbonControl
        Me.rtfResults.Name = "rtfResults"
        Me.rtfResults.Size = New System.Drawing.Size(894, 432)
        Me.rtfResults.TabIndex = 1
        '
        'PopupMenu1
        '
        Me.PopupMenu1.ItemLinks.Add(Me.btnEdit)
        Me.PopupMenu1.ItemLinks.Add(Me.btnConvertFromOld)
        Me.PopupMenu1.ItemLinks.Add(Me.btnClose)
        Me.PopupMenu1.Name = "PopupMenu1"
        Me.PopupMenu1.Ribbon = Me.RibbonControl
        '
        'ClientPanel
        '
        Me.ClientPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ClientPanel.Controls.Add(Me.progWait)
        Me.ClientPanel.Controls.Add(Me.XtraTabControl1)
        Me.ClientPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ClientPanel.Location = New System.Drawing.Point(0, 162)
        Me.ClientPanel.Name = "ClientPanel"
        Me.ClientPanel.Size = New System.Drawing.Size(1173, 481)
        Me.ClientPanel.TabIndex = 2
        '
        'progWait
        '
        Me.progWait.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.progWait.Appearance.Options.UseBackColor = True
        Me.progWait.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.progWait.Location = New System.Drawing.Point(28, 24)
        Me.progWait.Name = "progWait"
        Me.progWait.Size = New System.Drawing.Size(197, 322)
        Me.progWait.TabIndex = 11
        Me.progWait.Text = "ProgressPanel1"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(275, 33)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.tabTemplate
        Me.XtraTabControl1.Size = New System.Drawing.Size(896, 461)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tabResults, Me.tabTemplate, Me.XtraTabPage1, Me.tabEmail})
        '
        'tabTemplate
        '
        Me.tabTemplate.Controls.Add(Me.rtfTemplate)
        Me.tabTemplate.Name = "tabTemplate"
        Me.tabTemplate.Size = New System.Drawing.Size(894, 432)
        Me.tabTemplate.Text = "Template"
        '
        'tabResults
        '
        Me.tabResults.Controls.Add(Me.rtfResults)
        Me.tabResults.Name = "tabResults"
        Me.tabResults.Size = New System.Drawing.Size(894, 432)
        Me.tabResults.Text = "Results"
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.rtfSub)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.PageVisible = False
        Me.XtraTabPage1.Size = New System.Drawing.Size(894, 432)
        Me.XtraTabPage1.Text = "Sub Report"
        '
        'rtfSub
        '
        Me.rtfSub.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtfSub.Location = New System.Drawing.Point(0, 0)
        Me.rtfSub.MenuManager = Me.RibbonControl
        Me.rtfSub.Name = "rtfSub"
        Me.rtfSub.Size = New System.Drawing.Size(894, 432)
        Me.rtfSub.TabIndex = 1
        '
        'tabEmail
        '
        Me.tabEmail.Controls.Add(Me.rtfEmail)
        Me.tabEmail.Controls.Add(Me.lstEmails)
        Me.tabEmail.Controls.Add(Me.PanelControl1)
        Me.tabEmail.Name = "tabEmail"
        Me.tabEmail.Padding = New System.Windows.Forms.Padding(4)
        Me.tabEmail.Size = New System.Drawing.Size(894, 432)
        Me.tabEmail.Text = "Emails"
        '
        'rtfEmail
        '
        Me.rtfEmail.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple
        Me.rtfEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtfEmail.LayoutUnit = DevExpress.XtraRichEdit.DocumentLayoutUnit.Pixel
        Me.rtfEmail.Location = New System.Drawing.Point(198, 46)
        Me.rtfEmail.MenuManager = Me.RibbonControl
        Me.rtfEmail.Name = "rtfEmail"
        Me.rtfEmail.Padding = New System.Windows.Forms.Padding(2)
        Me.rtfEmail.Size = New System.Drawing.Size(692, 382)
        Me.rtfEmail.TabIndex = 2
        '
        'lstEmails
        '
        Me.lstEmails.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lstEmails.Appearance.Options.UseFont = True
        Me.lstEmails.Dock = System.Windows.Forms.DockStyle.Left
        Me.lstEmails.HorizontalScrollbar = True
        Me.lstEmails.Location = New System.Drawing.Point(4, 46)
        Me.lstEmails.Name = "lstEmails"
        Me.lstEmails.Padding = New System.Windows.Forms.Padding(2)
        Me.lstEmails.ShowToolTipForTrimmedText = DevExpress.Utils.DefaultBoolean.[True]
        Me.lstEmails.Size = New System.Drawing.Size(194, 382)
        Me.lstEmails.TabIndex = 5
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.txtSubject)
        Me.PanelControl1.Controls.Add(Me.LabelControl2)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl1.Location = New System.Drawing.Point(4, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Padding = New System.Windows.Forms.Padding(4)
        Me.PanelControl1.Size = New System.Drawing.Size(886, 42)
        Me.PanelControl1.TabIndex = 4
        '
        'txtSubject
        '
        Me.txtSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubject.Location = New System.Drawing.Point(72, 9)
        Me.txtSubject.MenuManager = Me.RibbonControl
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.txtSubject.Properties.Appearance.Options.UseFont = True
        Me.txtSubject.Properties.NullValuePrompt = "The subject for the email"
        Me.txtSubject.Size = New System.Drawing.Size(805, 26)
        Me.txtSubject.TabIndex = 0
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(9, 9)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(58, 19)
        Me.LabelControl2.TabIndex = 1
        Me.LabelControl2.Text = "Subject:"
        '
        'RichEditBarController1
        '
        Me.RichEditBarController1.BarItems.Add(Me.ChangeFontNameItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeFontColorItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeFontBackColorItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontBoldItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontItalicItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontUnderlineItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontDoubleUnderlineItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontStrikeoutItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontDoubleStrikeoutItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontSuperscriptItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleFontSubscriptItem1)
        Me.RichEditBarController1.BarItems.Add(Me.FontSizeIncreaseItem1)
        Me.RichEditBarController1.BarItems.Add(Me.FontSizeDecreaseItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowFontFormItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleParagraphAlignmentLeftItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleParagraphAlignmentCenterItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleParagraphAlignmentRightItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleParagraphAlignmentJustifyItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleNumberingListItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleBulletedListItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleMultiLevelListItem1)
        Me.RichEditBarController1.BarItems.Add(Me.DecreaseIndentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.IncreaseIndentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleShowWhitespaceItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowParagraphFormItem1)
        Me.RichEditBarController1.BarItems.Add(Me.CutItem1)
        Me.RichEditBarController1.BarItems.Add(Me.CopyItem1)
        Me.RichEditBarController1.BarItems.Add(Me.PasteItem1)
        Me.RichEditBarController1.BarItems.Add(Me.FileNewItem1)
        Me.RichEditBarController1.BarItems.Add(Me.FileOpenItem1)
        Me.RichEditBarController1.BarItems.Add(Me.UndoItem1)
        Me.RichEditBarController1.BarItems.Add(Me.RedoItem1)
        Me.RichEditBarController1.BarItems.Add(Me.FindItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ReplaceItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeStyleItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ZoomOutItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ZoomInItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertPictureItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertMergeFieldItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowAllFieldCodesItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowAllFieldResultsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleViewMergedDataItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertPageBreakItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeTableCellsShadingItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeTableBordersItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsBottomBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsTopBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsLeftBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsRightBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ResetTableCellsAllBordersItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsAllBordersItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsOutsideBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsInsideBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsInsideHorizontalBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsInsideVerticalBorderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleShowTableGridLinesItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeTableBorderLineStyleItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeTableBorderLineWeightItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeTableBorderColorItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SelectTableElementsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SelectTableCellItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SelectTableColumnItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SelectTableRowItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SelectTableItem1)
        Me.RichEditBarController1.BarItems.Add(Me.DeleteTableElementsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowDeleteTableCellsFormItem1)
        Me.RichEditBarController1.BarItems.Add(Me.DeleteTableColumnsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.DeleteTableRowsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.DeleteTableItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertTableRowAboveItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertTableRowBelowItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertTableColumnToLeftItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertTableColumnToRightItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowInsertTableCellsFormItem1)
        Me.RichEditBarController1.BarItems.Add(Me.MergeTableCellsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowSplitTableCellsForm1)
        Me.RichEditBarController1.BarItems.Add(Me.SplitTableItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsTopLeftAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsTopCenterAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsTopRightAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsMiddleLeftAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsMiddleCenterAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsMiddleRightAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsBottomLeftAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsBottomCenterAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleTableCellsBottomRightAlignmentItem1)
        Me.RichEditBarController1.BarItems.Add(Me.GoToPageHeaderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.GoToPageFooterItem1)
        Me.RichEditBarController1.BarItems.Add(Me.GoToNextHeaderFooterItem1)
        Me.RichEditBarController1.BarItems.Add(Me.GoToPreviousHeaderFooterItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleLinkToPreviousItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleDifferentFirstPageItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleDifferentOddAndEvenPagesItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ClosePageHeaderFooterItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertTableItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertBookmarkItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertHyperlinkItem1)
        Me.RichEditBarController1.BarItems.Add(Me.EditPageHeaderItem1)
        Me.RichEditBarController1.BarItems.Add(Me.EditPageFooterItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertPageNumberItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertPageCountItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertSymbolItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeSectionPageMarginsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetNormalSectionPageMarginsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetNarrowSectionPageMarginsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetModerateSectionPageMarginsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetWideSectionPageMarginsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeSectionPageOrientationItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetPortraitPageOrientationItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetLandscapePageOrientationItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeSectionPaperKindItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeSectionColumnsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetSectionOneColumnItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetSectionTwoColumnsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetSectionThreeColumnsItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowColumnsSetupFormItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertBreakItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertPageBreakItem2)
        Me.RichEditBarController1.BarItems.Add(Me.InsertColumnBreakItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertSectionBreakNextPageItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertSectionBreakEvenPageItem1)
        Me.RichEditBarController1.BarItems.Add(Me.InsertSectionBreakOddPageItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ChangeSectionLineNumberingItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetSectionLineNumberingNoneItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetSectionLineNumberingContinuousItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetSectionLineNumberingRestartNewPageItem1)
        Me.RichEditBarController1.BarItems.Add(Me.SetSectionLineNumberingRestartNewSectionItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ToggleParagraphSuppressLineNumbersItem1)
        Me.RichEditBarController1.BarItems.Add(Me.ShowLineNumberingFormItem1)
        Me.RichEditBarController1.Control = Me.rtfTemplate
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'RichEditBarController2
        '
        Me.RichEditBarController2.BarItems.Add(Me.FileNewItem2)
        Me.RichEditBarController2.BarItems.Add(Me.FileOpenItem2)
        Me.RichEditBarController2.BarItems.Add(Me.QuickPrintItem1)
        Me.RichEditBarController2.BarItems.Add(Me.PrintItem1)
        Me.RichEditBarController2.BarItems.Add(Me.PrintPreviewItem1)
        Me.RichEditBarController2.BarItems.Add(Me.UndoItem2)
        Me.RichEditBarController2.BarItems.Add(Me.RedoItem2)
        Me.RichEditBarController2.Control = Me.rtfResults
        '
        'sdTemplate
        '
        Me.sdTemplate.Filter = "Rich Text Files|*.rtf|Word Files|*.docx|All Files|*.*"
        '
        'PopupMenu2
        '
        Me.PopupMenu2.Name = "PopupMenu2"
        Me.PopupMenu2.Ribbon = Me.RibbonControl
        '
        'frmWriteRib
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1173, 669)
        Me.Controls.Add(Me.ClientPanel)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.RibbonControl)
        Me.IconOptions.Icon = CType(resources.GetObject("frmWriteRib.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "frmWriteRib"
        Me.Ribbon = Me.RibbonControl
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "galretiaWrite"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemFontEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemRichEditStyleEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboReports, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpSD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpSD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpFD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpFD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOpt1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOpt2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOpt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboTemplates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemBorderLineStyle1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemBorderLineWeight1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemRichEditFontSizeEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit1.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.tabTemplate.ResumeLayout(False)
        Me.tabResults.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.tabEmail.ResumeLayout(False)
        CType(Me.lstEmails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.txtSubject.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RichEditBarController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RichEditBarController2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ApplicationMenu1 As DevExpress.XtraBars.Ribbon.ApplicationMenu
    Friend WithEvents btnConvertFromOld As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ChangeFontNameItem1 As DevExpress.XtraRichEdit.UI.ChangeFontNameItem
    Friend WithEvents RepositoryItemFontEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemFontEdit
    Friend WithEvents ChangeFontColorItem1 As DevExpress.XtraRichEdit.UI.ChangeFontColorItem
    Friend WithEvents ChangeFontBackColorItem1 As DevExpress.XtraRichEdit.UI.ChangeFontBackColorItem
    Friend WithEvents ToggleFontBoldItem1 As DevExpress.XtraRichEdit.UI.ToggleFontBoldItem
    Friend WithEvents ToggleFontItalicItem1 As DevExpress.XtraRichEdit.UI.ToggleFontItalicItem
    Friend WithEvents ToggleFontUnderlineItem1 As DevExpress.XtraRichEdit.UI.ToggleFontUnderlineItem
    Friend WithEvents ToggleFontDoubleUnderlineItem1 As DevExpress.XtraRichEdit.UI.ToggleFontDoubleUnderlineItem
    Friend WithEvents ToggleFontStrikeoutItem1 As DevExpress.XtraRichEdit.UI.ToggleFontStrikeoutItem
    Friend WithEvents ToggleFontDoubleStrikeoutItem1 As DevExpress.XtraRichEdit.UI.ToggleFontDoubleStrikeoutItem
    Friend WithEvents ToggleFontSuperscriptItem1 As DevExpress.XtraRichEdit.UI.ToggleFontSuperscriptItem
    Friend WithEvents ToggleFontSubscriptItem1 As DevExpress.XtraRichEdit.UI.ToggleFontSubscriptItem
    Friend WithEvents FontSizeIncreaseItem1 As DevExpress.XtraRichEdit.UI.FontSizeIncreaseItem
    Friend WithEvents FontSizeDecreaseItem1 As DevExpress.XtraRichEdit.UI.FontSizeDecreaseItem
    Friend WithEvents ShowFontFormItem1 As DevExpress.XtraRichEdit.UI.ShowFontFormItem
    Friend WithEvents ToggleParagraphAlignmentLeftItem1 As DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentLeftItem
    Friend WithEvents ToggleParagraphAlignmentCenterItem1 As DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentCenterItem
    Friend WithEvents ToggleParagraphAlignmentRightItem1 As DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentRightItem
    Friend WithEvents ToggleParagraphAlignmentJustifyItem1 As DevExpress.XtraRichEdit.UI.ToggleParagraphAlignmentJustifyItem
    Friend WithEvents ToggleNumberingListItem1 As DevExpress.XtraRichEdit.UI.ToggleNumberingListItem
    Friend WithEvents ToggleBulletedListItem1 As DevExpress.XtraRichEdit.UI.ToggleBulletedListItem
    Friend WithEvents ToggleMultiLevelListItem1 As DevExpress.XtraRichEdit.UI.ToggleMultiLevelListItem
    Friend WithEvents DecreaseIndentItem1 As DevExpress.XtraRichEdit.UI.DecreaseIndentItem
    Friend WithEvents IncreaseIndentItem1 As DevExpress.XtraRichEdit.UI.IncreaseIndentItem
    Friend WithEvents ToggleShowWhitespaceItem1 As DevExpress.XtraRichEdit.UI.ToggleShowWhitespaceItem
    Friend WithEvents ShowParagraphFormItem1 As DevExpress.XtraRichEdit.UI.ShowParagraphFormItem
    Friend WithEvents CutItem1 As DevExpress.XtraRichEdit.UI.CutItem
    Friend WithEvents CopyItem1 As DevExpress.XtraRichEdit.UI.CopyItem
    Friend WithEvents PasteItem1 As DevExpress.XtraRichEdit.UI.PasteItem
    Friend WithEvents FileNewItem1 As DevExpress.XtraRichEdit.UI.FileNewItem
    Friend WithEvents FileOpenItem1 As DevExpress.XtraRichEdit.UI.FileOpenItem
    Friend WithEvents UndoItem1 As DevExpress.XtraRichEdit.UI.UndoItem
    Friend WithEvents RedoItem1 As DevExpress.XtraRichEdit.UI.RedoItem
    Friend WithEvents FindItem1 As DevExpress.XtraRichEdit.UI.FindItem
    Friend WithEvents ReplaceItem1 As DevExpress.XtraRichEdit.UI.ReplaceItem
    Friend WithEvents ChangeStyleItem1 As DevExpress.XtraRichEdit.UI.ChangeStyleItem
    Friend WithEvents RepositoryItemRichEditStyleEdit1 As DevExpress.XtraRichEdit.Design.RepositoryItemRichEditStyleEdit
    Friend WithEvents ZoomOutItem1 As DevExpress.XtraRichEdit.UI.ZoomOutItem
    Friend WithEvents ZoomInItem1 As DevExpress.XtraRichEdit.UI.ZoomInItem
    Friend WithEvents InsertPictureItem1 As DevExpress.XtraRichEdit.UI.InsertPictureItem
    Friend WithEvents lbCurrentRecord As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents btnAddTodaysDate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnAddCreateDate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ChangeTableCellsShadingItem1 As DevExpress.XtraRichEdit.UI.ChangeTableCellsShadingItem
    Friend WithEvents ChangeTableBordersItem1 As DevExpress.XtraRichEdit.UI.ChangeTableBordersItem
    Friend WithEvents ToggleTableCellsBottomBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomBorderItem
    Friend WithEvents ToggleTableCellsTopBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsTopBorderItem
    Friend WithEvents ToggleTableCellsLeftBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsLeftBorderItem
    Friend WithEvents ToggleTableCellsRightBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsRightBorderItem
    Friend WithEvents ResetTableCellsAllBordersItem1 As DevExpress.XtraRichEdit.UI.ResetTableCellsAllBordersItem
    Friend WithEvents ToggleTableCellsAllBordersItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsAllBordersItem
    Friend WithEvents ToggleTableCellsOutsideBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsOutsideBorderItem
    Friend WithEvents ToggleTableCellsInsideBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsInsideBorderItem
    Friend WithEvents ToggleTableCellsInsideHorizontalBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsInsideHorizontalBorderItem
    Friend WithEvents ToggleTableCellsInsideVerticalBorderItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsInsideVerticalBorderItem
    Friend WithEvents ToggleShowTableGridLinesItem1 As DevExpress.XtraRichEdit.UI.ToggleShowTableGridLinesItem
    Friend WithEvents ChangeTableBorderLineStyleItem1 As DevExpress.XtraRichEdit.UI.ChangeTableBorderLineStyleItem
    Friend WithEvents RepositoryItemBorderLineStyle1 As DevExpress.XtraRichEdit.Forms.Design.RepositoryItemBorderLineStyle
    Friend WithEvents ChangeTableBorderLineWeightItem1 As DevExpress.XtraRichEdit.UI.ChangeTableBorderLineWeightItem
    Friend WithEvents RepositoryItemBorderLineWeight1 As DevExpress.XtraRichEdit.Forms.Design.RepositoryItemBorderLineWeight
    Friend WithEvents ChangeTableBorderColorItem1 As DevExpress.XtraRichEdit.UI.ChangeTableBorderColorItem
    Friend WithEvents SelectTableElementsItem1 As DevExpress.XtraRichEdit.UI.SelectTableElementsItem
    Friend WithEvents SelectTableCellItem1 As DevExpress.XtraRichEdit.UI.SelectTableCellItem
    Friend WithEvents SelectTableColumnItem1 As DevExpress.XtraRichEdit.UI.SelectTableColumnItem
    Friend WithEvents SelectTableRowItem1 As DevExpress.XtraRichEdit.UI.SelectTableRowItem
    Friend WithEvents SelectTableItem1 As DevExpress.XtraRichEdit.UI.SelectTableItem
    Friend WithEvents DeleteTableElementsItem1 As DevExpress.XtraRichEdit.UI.DeleteTableElementsItem
    Friend WithEvents ShowDeleteTableCellsFormItem1 As DevExpress.XtraRichEdit.UI.ShowDeleteTableCellsFormItem
    Friend WithEvents DeleteTableColumnsItem1 As DevExpress.XtraRichEdit.UI.DeleteTableColumnsItem
    Friend WithEvents DeleteTableRowsItem1 As DevExpress.XtraRichEdit.UI.DeleteTableRowsItem
    Friend WithEvents DeleteTableItem1 As DevExpress.XtraRichEdit.UI.DeleteTableItem
    Friend WithEvents InsertTableRowAboveItem1 As DevExpress.XtraRichEdit.UI.InsertTableRowAboveItem
    Friend WithEvents InsertTableRowBelowItem1 As DevExpress.XtraRichEdit.UI.InsertTableRowBelowItem
    Friend WithEvents InsertTableColumnToLeftItem1 As DevExpress.XtraRichEdit.UI.InsertTableColumnToLeftItem
    Friend WithEvents InsertTableColumnToRightItem1 As DevExpress.XtraRichEdit.UI.InsertTableColumnToRightItem
    Friend WithEvents ShowInsertTableCellsFormItem1 As DevExpress.XtraRichEdit.UI.ShowInsertTableCellsFormItem
    Friend WithEvents MergeTableCellsItem1 As DevExpress.XtraRichEdit.UI.MergeTableCellsItem
    Friend WithEvents ShowSplitTableCellsForm1 As DevExpress.XtraRichEdit.UI.ShowSplitTableCellsForm
    Friend WithEvents SplitTableItem1 As DevExpress.XtraRichEdit.UI.SplitTableItem
    Friend WithEvents ToggleTableCellsTopLeftAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsTopLeftAlignmentItem
    Friend WithEvents ToggleTableCellsTopCenterAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsTopCenterAlignmentItem
    Friend WithEvents ToggleTableCellsTopRightAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsTopRightAlignmentItem
    Friend WithEvents ToggleTableCellsMiddleLeftAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsMiddleLeftAlignmentItem
    Friend WithEvents ToggleTableCellsMiddleCenterAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsMiddleCenterAlignmentItem
    Friend WithEvents ToggleTableCellsMiddleRightAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsMiddleRightAlignmentItem
    Friend WithEvents ToggleTableCellsBottomLeftAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomLeftAlignmentItem
    Friend WithEvents ToggleTableCellsBottomCenterAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomCenterAlignmentItem
    Friend WithEvents ToggleTableCellsBottomRightAlignmentItem1 As DevExpress.XtraRichEdit.UI.ToggleTableCellsBottomRightAlignmentItem
    Friend WithEvents GoToPageHeaderItem1 As DevExpress.XtraRichEdit.UI.GoToPageHeaderItem
    Friend WithEvents GoToPageFooterItem1 As DevExpress.XtraRichEdit.UI.GoToPageFooterItem
    Friend WithEvents GoToNextHeaderFooterItem1 As DevExpress.XtraRichEdit.UI.GoToNextHeaderFooterItem
    Friend WithEvents GoToPreviousHeaderFooterItem1 As DevExpress.XtraRichEdit.UI.GoToPreviousHeaderFooterItem
    Friend WithEvents ToggleLinkToPreviousItem1 As DevExpress.XtraRichEdit.UI.ToggleLinkToPreviousItem
    Friend WithEvents ToggleDifferentFirstPageItem1 As DevExpress.XtraRichEdit.UI.ToggleDifferentFirstPageItem
    Friend WithEvents ToggleDifferentOddAndEvenPagesItem1 As DevExpress.XtraRichEdit.UI.ToggleDifferentOddAndEvenPagesItem
    Friend WithEvents ClosePageHeaderFooterItem1 As DevExpress.XtraRichEdit.UI.ClosePageHeaderFooterItem
    Friend WithEvents InsertTableItem1 As DevExpress.XtraRichEdit.UI.InsertTableItem
    Friend WithEvents InsertBookmarkItem1 As DevExpress.XtraRichEdit.UI.InsertBookmarkItem
    Friend WithEvents InsertHyperlinkItem1 As DevExpress.XtraRichEdit.UI.InsertHyperlinkItem
    Friend WithEvents EditPageHeaderItem1 As DevExpress.XtraRichEdit.UI.EditPageHeaderItem
    Friend WithEvents EditPageFooterItem1 As DevExpress.XtraRichEdit.UI.EditPageFooterItem
    Friend WithEvents InsertPageNumberItem1 As DevExpress.XtraRichEdit.UI.InsertPageNumberItem
    Friend WithEvents InsertPageCountItem1 As DevExpress.XtraRichEdit.UI.InsertPageCountItem
    Friend WithEvents InsertSymbolItem1 As DevExpress.XtraRichEdit.UI.InsertSymbolItem
    Friend WithEvents ChangeSectionPageMarginsItem1 As DevExpress.XtraRichEdit.UI.ChangeSectionPageMarginsItem
    Friend WithEvents SetNormalSectionPageMarginsItem1 As DevExpress.XtraRichEdit.UI.SetNormalSectionPageMarginsItem
    Friend WithEvents SetNarrowSectionPageMarginsItem1 As DevExpress.XtraRichEdit.UI.SetNarrowSectionPageMarginsItem
    Friend WithEvents SetModerateSectionPageMarginsItem1 As DevExpress.XtraRichEdit.UI.SetModerateSectionPageMarginsItem
    Friend WithEvents SetWideSectionPageMarginsItem1 As DevExpress.XtraRichEdit.UI.SetWideSectionPageMarginsItem
    Friend WithEvents ChangeSectionPageOrientationItem1 As DevExpress.XtraRichEdit.UI.ChangeSectionPageOrientationItem
    Friend WithEvents SetPortraitPageOrientationItem1 As DevExpress.XtraRichEdit.UI.SetPortraitPageOrientationItem
    Friend WithEvents SetLandscapePageOrientationItem1 As DevExpress.XtraRichEdit.UI.SetLandscapePageOrientationItem
    Friend WithEvents ChangeSectionPaperKindItem1 As DevExpress.XtraRichEdit.UI.ChangeSectionPaperKindItem
    Friend WithEvents ChangeSectionColumnsItem1 As DevExpress.XtraRichEdit.UI.ChangeSectionColumnsItem
    Friend WithEvents SetSectionOneColumnItem1 As DevExpress.XtraRichEdit.UI.SetSectionOneColumnItem
    Friend WithEvents SetSectionTwoColumnsItem1 As DevExpress.XtraRichEdit.UI.SetSectionTwoColumnsItem
    Friend WithEvents SetSectionThreeColumnsItem1 As DevExpress.XtraRichEdit.UI.SetSectionThreeColumnsItem
    Friend WithEvents ShowColumnsSetupFormItem1 As DevExpress.XtraRichEdit.UI.ShowColumnsSetupFormItem
    Friend WithEvents InsertBreakItem1 As DevExpress.XtraRichEdit.UI.InsertBreakItem
    Friend WithEvents InsertPageBreakItem2 As DevExpress.XtraRichEdit.UI.InsertPageBreakItem
    Friend WithEvents InsertColumnBreakItem1 As DevExpress.XtraRichEdit.UI.InsertColumnBreakItem
    Friend WithEvents InsertSectionBreakNextPageItem1 As DevExpress.XtraRichEdit.UI.InsertSectionBreakNextPageItem
    Friend WithEvents InsertSectionBreakEvenPageItem1 As DevExpress.XtraRichEdit.UI.InsertSectionBreakEvenPageItem
    Friend WithEvents InsertSectionBreakOddPageItem1 As DevExpress.XtraRichEdit.UI.InsertSectionBreakOddPageItem
    Friend WithEvents ChangeSectionLineNumberingItem1 As DevExpress.XtraRichEdit.UI.ChangeSectionLineNumberingItem
    Friend WithEvents SetSectionLineNumberingNoneItem1 As DevExpress.XtraRichEdit.UI.SetSectionLineNumberingNoneItem
    Friend WithEvents SetSectionLineNumberingContinuousItem1 As DevExpress.XtraRichEdit.UI.SetSectionLineNumberingContinuousItem
    Friend WithEvents SetSectionLineNumberingRestartNewPageItem1 As DevExpress.XtraRichEdit.UI.SetSectionLineNumberingRestartNewPageItem
    Friend WithEvents SetSectionLineNumberingRestartNewSectionItem1 As DevExpress.XtraRichEdit.UI.SetSectionLineNumberingRestartNewSectionItem
    Friend WithEvents ToggleParagraphSuppressLineNumbersItem1 As DevExpress.XtraRichEdit.UI.ToggleParagraphSuppressLineNumbersItem
    Friend WithEvents ShowLineNumberingFormItem1 As DevExpress.XtraRichEdit.UI.ShowLineNumberingFormItem
    Friend WithEvents bcSucessSQL As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents btnEmailLetter As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage5 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents InsertRibbonPage1 As DevExpress.XtraRichEdit.UI.InsertRibbonPage
    Friend WithEvents IllustrationsRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.IllustrationsRibbonPageGroup
    Friend WithEvents TablesRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.TablesRibbonPageGroup
    Friend WithEvents LinksRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.LinksRibbonPageGroup
    Friend WithEvents HeaderFooterRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.HeaderFooterRibbonPageGroup
    Friend WithEvents SymbolsRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.SymbolsRibbonPageGroup
    Friend WithEvents RibbonPage2 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents FontRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.FontRibbonPageGroup
    Friend WithEvents EditingRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.EditingRibbonPageGroup
    Friend WithEvents RibbonPage3 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents ParagraphRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.ParagraphRibbonPageGroup
    Friend WithEvents PageLayoutRibbonPage1 As DevExpress.XtraRichEdit.UI.PageLayoutRibbonPage
    Friend WithEvents PageSetupRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.PageSetupRibbonPageGroup
    Friend WithEvents TableToolsRibbonPageCategory1 As DevExpress.XtraRichEdit.UI.TableToolsRibbonPageCategory
    Friend WithEvents TableDesignRibbonPage1 As DevExpress.XtraRichEdit.UI.TableDesignRibbonPage
    Friend WithEvents TableStylesRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.TableStylesRibbonPageGroup
    Friend WithEvents TableDrawBordersRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.TableDrawBordersRibbonPageGroup
    Friend WithEvents TableLayoutRibbonPage1 As DevExpress.XtraRichEdit.UI.TableLayoutRibbonPage
    Friend WithEvents TableTableRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.TableTableRibbonPageGroup
    Friend WithEvents TableRowsAndColumnsRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.TableRowsAndColumnsRibbonPageGroup
    Friend WithEvents TableMergeRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.TableMergeRibbonPageGroup
    Friend WithEvents TableAlignmentRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.TableAlignmentRibbonPageGroup
    Friend WithEvents HeaderFooterToolsRibbonPageCategory1 As DevExpress.XtraRichEdit.UI.HeaderFooterToolsRibbonPageCategory
    Friend WithEvents HeaderFooterToolsDesignRibbonPage1 As DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignRibbonPage
    Friend WithEvents HeaderFooterToolsDesignNavigationRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignNavigationRibbonPageGroup
    Friend WithEvents HeaderFooterToolsDesignOptionsRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignOptionsRibbonPageGroup
    Friend WithEvents HeaderFooterToolsDesignCloseRibbonPageGroup1 As DevExpress.XtraRichEdit.UI.HeaderFooterToolsDesignCloseRibbonPageGroup
    Friend WithEvents RepositoryItemRichEditFontSizeEdit1 As DevExpress.XtraRichEdit.Design.RepositoryItemRichEditFontSizeEdit
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents ClientPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tabTemplate As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RichEditBarController1 As DevExpress.XtraRichEdit.UI.RichEditBarController

End Class
