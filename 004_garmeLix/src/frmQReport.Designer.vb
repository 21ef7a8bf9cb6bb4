<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQReport))
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.btnEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.lbReportPath = New DevExpress.XtraBars.BarStaticItem()
        Me.lbRecordCount = New DevExpress.XtraBars.BarStaticItem()
        Me.lbLayout = New DevExpress.XtraBars.BarStaticItem()
        Me.bcSucessSQL = New DevExpress.XtraBars.BarCheckItem()
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.ApplicationMenu1 = New DevExpress.XtraBars.Ribbon.ApplicationMenu(Me.components)
        Me.becboReports = New DevExpress.XtraBars.BarEditItem()
        Me.cboReports = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.btnRunReport = New DevExpress.XtraBars.BarButtonItem()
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
        Me.btnCloseReport = New DevExpress.XtraBars.BarButtonItem()
        Me.btnGridPrintPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.btnGridPrint = New DevExpress.XtraBars.BarButtonItem()
        Me.btnGridCopy = New DevExpress.XtraBars.BarButtonItem()
        Me.btnShowWorksheet = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPrintReport = New DevExpress.XtraBars.BarButtonItem()
        Me.btnExport = New DevExpress.XtraBars.BarButtonItem()
        Me.btnExportToExcel = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSaveLayout = New DevExpress.XtraBars.BarButtonItem()
        Me.btnOpenLayout = New DevExpress.XtraBars.BarButtonItem()
        Me.btnDeleteLayout = New DevExpress.XtraBars.BarButtonItem()
        Me.btnWorkSheetMenu = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btnSaveLayoutAs = New DevExpress.XtraBars.BarButtonItem()
        Me.btnEmailReport = New DevExpress.XtraBars.BarButtonItem()
        Me.btnMergeToEmail = New DevExpress.XtraBars.BarButtonItem()
        Me.btnRunEmailList = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPreviewSelected = New DevExpress.XtraBars.BarButtonItem()
        Me.bendFont = New DevExpress.XtraBars.BarEditItem()
        Me.ndFontSize = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.btnClearLayout = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAddToMap = New DevExpress.XtraBars.BarButtonItem()
        Me.ReportsPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup6 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem2 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem3 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem4 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarEditItem1 = New DevExpress.XtraBars.BarEditItem()
        Me.BarCheckItem1 = New DevExpress.XtraBars.BarCheckItem()
        Me.mnuApp = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.bw = New System.ComponentModel.BackgroundWorker()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.BarEditItem2 = New DevExpress.XtraBars.BarEditItem()
        Me.progWait = New DevExpress.XtraWaitForm.ProgressPanel()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApplicationMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboReports, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpSD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpSD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpFD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpFD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOpt1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOpt2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOpt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ndFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuApp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.ItemLinks.Add(Me.btnEdit)
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbReportPath)
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbRecordCount)
        Me.RibbonStatusBar.ItemLinks.Add(Me.lbLayout)
        Me.RibbonStatusBar.ItemLinks.Add(Me.bcSucessSQL)
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 642)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(1247, 27)
        '
        'btnEdit
        '
        Me.btnEdit.Caption = "Edit Report Definition"
        Me.btnEdit.Id = 19
        Me.btnEdit.ImageOptions.Image = CType(resources.GetObject("btnEdit.ImageOptions.Image"), System.Drawing.Image)
        Me.btnEdit.Name = "btnEdit"
        '
        'lbReportPath
        '
        Me.lbReportPath.Caption = "No Reports Loaded"
        Me.lbReportPath.Id = 14
        Me.lbReportPath.Name = "lbReportPath"
        '
        'lbRecordCount
        '
        Me.lbRecordCount.Caption = "No Records Loaded"
        Me.lbRecordCount.Id = 13
        Me.lbRecordCount.Name = "lbRecordCount"
        '
        'lbLayout
        '
        Me.lbLayout.Caption = "No Layout Loaded"
        Me.lbLayout.Id = 31
        Me.lbLayout.Name = "lbLayout"
        '
        'bcSucessSQL
        '
        Me.bcSucessSQL.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bcSucessSQL.Caption = "No Confirmation Required"
        Me.bcSucessSQL.Id = 26
        Me.bcSucessSQL.Name = "bcSucessSQL"
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonDropDownControl = Me.ApplicationMenu1
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ApplicationButtonText = "CTX"
        Me.RibbonControl.ColorScheme = DevExpress.XtraBars.Ribbon.RibbonControlColorScheme.Blue
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.RibbonControl.SearchEditItem, Me.becboReports, Me.btnRunReport, Me.bedtpSD, Me.bedtpFD, Me.becboOpt1, Me.becboOpt2, Me.beTxtOpt, Me.btnCloseReport, Me.btnGridPrintPreview, Me.btnGridPrint, Me.btnGridCopy, Me.lbRecordCount, Me.lbReportPath, Me.btnShowWorksheet, Me.btnEdit, Me.btnPrintReport, Me.btnExport, Me.btnExportToExcel, Me.bcSucessSQL, Me.btnSaveLayout, Me.btnOpenLayout, Me.btnDeleteLayout, Me.btnWorkSheetMenu, Me.lbLayout, Me.btnSaveLayoutAs, Me.btnEmailReport, Me.btnMergeToEmail, Me.btnRunEmailList, Me.btnPreviewSelected, Me.bendFont, Me.btnClearLayout, Me.btnAddToMap})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 41
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.ReportsPage, Me.RibbonPage1})
        Me.RibbonControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cboReports, Me.dtpSD, Me.dtpFD, Me.cboOpt1, Me.cboOpt2, Me.ndFontSize, Me.txtOpt})
        Me.RibbonControl.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office2013
        Me.RibbonControl.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(1247, 150)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'ApplicationMenu1
        '
        Me.ApplicationMenu1.Name = "ApplicationMenu1"
        '
        'becboReports
        '
        Me.becboReports.Caption = "Reports"
        Me.becboReports.Edit = Me.cboReports
        Me.becboReports.EditWidth = 250
        Me.becboReports.Id = 0
        Me.becboReports.Name = "becboReports"
        '
        'cboReports
        '
        Me.cboReports.AutoHeight = False
        Me.cboReports.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboReports.Name = "cboReports"
        Me.cboReports.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'btnRunReport
        '
        Me.btnRunReport.Caption = "Run Report"
        Me.btnRunReport.Id = 1
        Me.btnRunReport.ImageOptions.Image = CType(resources.GetObject("btnRunReport.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRunReport.Name = "btnRunReport"
        Me.btnRunReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bedtpSD
        '
        Me.bedtpSD.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.bedtpSD.Caption = "Start Date"
        Me.bedtpSD.Edit = Me.dtpSD
        Me.bedtpSD.EditWidth = 100
        Me.bedtpSD.Id = 2
        Me.bedtpSD.Name = "bedtpSD"
        '
        'dtpSD
        '
        Me.dtpSD.AutoHeight = False
        Me.dtpSD.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpSD.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpSD.Name = "dtpSD"
        '
        'bedtpFD
        '
        Me.bedtpFD.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.bedtpFD.Caption = "Finish Date"
        Me.bedtpFD.Edit = Me.dtpFD
        Me.bedtpFD.EditWidth = 100
        Me.bedtpFD.Id = 3
        Me.bedtpFD.Name = "bedtpFD"
        '
        'dtpFD
        '
        Me.dtpFD.AutoHeight = False
        Me.dtpFD.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpFD.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpFD.Name = "dtpFD"
        '
        'becboOpt1
        '
        Me.becboOpt1.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.becboOpt1.Caption = "Options"
        Me.becboOpt1.Edit = Me.cboOpt1
        Me.becboOpt1.EditWidth = 100
        Me.becboOpt1.Id = 4
        Me.becboOpt1.Name = "becboOpt1"
        '
        'cboOpt1
        '
        Me.cboOpt1.AutoHeight = False
        Me.cboOpt1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOpt1.Name = "cboOpt1"
        Me.cboOpt1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'becboOpt2
        '
        Me.becboOpt2.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.becboOpt2.Caption = "Options1"
        Me.becboOpt2.Edit = Me.cboOpt2
        Me.becboOpt2.EditWidth = 80
        Me.becboOpt2.Id = 5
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
        Me.beTxtOpt.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Left
        Me.beTxtOpt.Caption = "Text"
        Me.beTxtOpt.Edit = Me.txtOpt
        Me.beTxtOpt.EditWidth = 80
        Me.beTxtOpt.Id = 6
        Me.beTxtOpt.Name = "beTxtOpt"
        '
        'txtOpt
        '
        Me.txtOpt.AutoHeight = False
        Me.txtOpt.Name = "txtOpt"
        '
        'btnCloseReport
        '
        Me.btnCloseReport.Caption = "Close Report"
        Me.btnCloseReport.Id = 7
        Me.btnCloseReport.ImageOptions.Image = CType(resources.GetObject("btnCloseReport.ImageOptions.Image"), System.Drawing.Image)
        Me.btnCloseReport.Name = "btnCloseReport"
        Me.btnCloseReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnGridPrintPreview
        '
        Me.btnGridPrintPreview.Caption = "Preview"
        Me.btnGridPrintPreview.Id = 8
        Me.btnGridPrintPreview.ImageOptions.Image = CType(resources.GetObject("btnGridPrintPreview.ImageOptions.Image"), System.Drawing.Image)
        Me.btnGridPrintPreview.Name = "btnGridPrintPreview"
        Me.btnGridPrintPreview.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnGridPrint
        '
        Me.btnGridPrint.Caption = "Print"
        Me.btnGridPrint.Id = 9
        Me.btnGridPrint.ImageOptions.Image = CType(resources.GetObject("btnGridPrint.ImageOptions.Image"), System.Drawing.Image)
        Me.btnGridPrint.Name = "btnGridPrint"
        Me.btnGridPrint.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnGridCopy
        '
        Me.btnGridCopy.Caption = "Copy Grid"
        Me.btnGridCopy.Id = 11
        Me.btnGridCopy.ImageOptions.Image = CType(resources.GetObject("btnGridCopy.ImageOptions.Image"), System.Drawing.Image)
        Me.btnGridCopy.Name = "btnGridCopy"
        Me.btnGridCopy.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnShowWorksheet
        '
        Me.btnShowWorksheet.Caption = "Show Worksheet"
        Me.btnShowWorksheet.Id = 15
        Me.btnShowWorksheet.ImageOptions.Image = CType(resources.GetObject("btnShowWorksheet.ImageOptions.Image"), System.Drawing.Image)
        Me.btnShowWorksheet.Name = "btnShowWorksheet"
        '
        'btnPrintReport
        '
        Me.btnPrintReport.Caption = "Print Report"
        Me.btnPrintReport.Id = 20
        Me.btnPrintReport.ImageOptions.Image = CType(resources.GetObject("btnPrintReport.ImageOptions.Image"), System.Drawing.Image)
        Me.btnPrintReport.Name = "btnPrintReport"
        Me.btnPrintReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnExport
        '
        Me.btnExport.Caption = "Export to PDF"
        Me.btnExport.Id = 21
        Me.btnExport.ImageOptions.Image = CType(resources.GetObject("btnExport.ImageOptions.Image"), System.Drawing.Image)
        Me.btnExport.Name = "btnExport"
        '
        'btnExportToExcel
        '
        Me.btnExportToExcel.Caption = "Export to Excel"
        Me.btnExportToExcel.Id = 22
        Me.btnExportToExcel.ImageOptions.Image = CType(resources.GetObject("btnExportToExcel.ImageOptions.Image"), System.Drawing.Image)
        Me.btnExportToExcel.Name = "btnExportToExcel"
        '
        'btnSaveLayout
        '
        Me.btnSaveLayout.Caption = "Save Layout"
        Me.btnSaveLayout.Hint = "Save your worksheet layout to a quick report layout file"
        Me.btnSaveLayout.Id = 27
        Me.btnSaveLayout.ImageOptions.Image = CType(resources.GetObject("btnSaveLayout.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveLayout.Name = "btnSaveLayout"
        Me.btnSaveLayout.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnOpenLayout
        '
        Me.btnOpenLayout.Caption = "Open Layout"
        Me.btnOpenLayout.Hint = "Open a quick report layout file"
        Me.btnOpenLayout.Id = 28
        Me.btnOpenLayout.ImageOptions.Image = CType(resources.GetObject("btnOpenLayout.ImageOptions.Image"), System.Drawing.Image)
        Me.btnOpenLayout.Name = "btnOpenLayout"
        Me.btnOpenLayout.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnDeleteLayout
        '
        Me.btnDeleteLayout.Caption = "Delete Layout"
        Me.btnDeleteLayout.Hint = "Delete the current layout definition"
        Me.btnDeleteLayout.Id = 29
        Me.btnDeleteLayout.ImageOptions.Image = CType(resources.GetObject("btnDeleteLayout.ImageOptions.Image"), System.Drawing.Image)
        Me.btnDeleteLayout.Name = "btnDeleteLayout"
        '
        'btnWorkSheetMenu
        '
        Me.btnWorkSheetMenu.ActAsDropDown = True
        Me.btnWorkSheetMenu.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnWorkSheetMenu.Caption = "Worksheet Layouts"
        Me.btnWorkSheetMenu.DropDownControl = Me.PopupMenu1
        Me.btnWorkSheetMenu.Hint = "Save and Open worksheet layouts"
        Me.btnWorkSheetMenu.Id = 30
        Me.btnWorkSheetMenu.ImageOptions.Image = CType(resources.GetObject("btnWorkSheetMenu.ImageOptions.Image"), System.Drawing.Image)
        Me.btnWorkSheetMenu.Name = "btnWorkSheetMenu"
        '
        'PopupMenu1
        '
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'btnSaveLayoutAs
        '
        Me.btnSaveLayoutAs.Caption = "Save Layout As..."
        Me.btnSaveLayoutAs.Hint = "Save the layout of the worksheet "
        Me.btnSaveLayoutAs.Id = 32
        Me.btnSaveLayoutAs.ImageOptions.Image = CType(resources.GetObject("btnSaveLayoutAs.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSaveLayoutAs.Name = "btnSaveLayoutAs"
        '
        'btnEmailReport
        '
        Me.btnEmailReport.Caption = "Email Report"
        Me.btnEmailReport.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnEmailReport.Enabled = False
        Me.btnEmailReport.Id = 33
        Me.btnEmailReport.ImageOptions.Image = CType(resources.GetObject("btnEmailReport.ImageOptions.Image"), System.Drawing.Image)
        Me.btnEmailReport.Name = "btnEmailReport"
        '
        'btnMergeToEmail
        '
        Me.btnMergeToEmail.Caption = "Merge to Email"
        Me.btnMergeToEmail.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnMergeToEmail.Id = 34
        Me.btnMergeToEmail.ImageOptions.Image = CType(resources.GetObject("btnMergeToEmail.ImageOptions.Image"), System.Drawing.Image)
        Me.btnMergeToEmail.Name = "btnMergeToEmail"
        '
        'btnRunEmailList
        '
        Me.btnRunEmailList.Caption = "Run List"
        Me.btnRunEmailList.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnRunEmailList.Id = 35
        Me.btnRunEmailList.ImageOptions.Image = CType(resources.GetObject("btnRunEmailList.ImageOptions.Image"), System.Drawing.Image)
        Me.btnRunEmailList.Name = "btnRunEmailList"
        Me.btnRunEmailList.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnPreviewSelected
        '
        Me.btnPreviewSelected.Caption = "Preview Selected"
        Me.btnPreviewSelected.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnPreviewSelected.Id = 36
        Me.btnPreviewSelected.ImageOptions.Image = CType(resources.GetObject("btnPreviewSelected.ImageOptions.Image"), System.Drawing.Image)
        Me.btnPreviewSelected.Name = "btnPreviewSelected"
        '
        'bendFont
        '
        Me.bendFont.Caption = "Font Size"
        Me.bendFont.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.bendFont.Edit = Me.ndFontSize
        Me.bendFont.Id = 37
        Me.bendFont.Name = "bendFont"
        Me.bendFont.Tag = "10"
        '
        'ndFontSize
        '
        Me.ndFontSize.AutoHeight = False
        Me.ndFontSize.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ndFontSize.IsFloatValue = False
        Me.ndFontSize.Mask.EditMask = "N00"
        Me.ndFontSize.MaxValue = New Decimal(New Integer() {50, 0, 0, 0})
        Me.ndFontSize.Name = "ndFontSize"
        '
        'btnClearLayout
        '
        Me.btnClearLayout.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.Check
        Me.btnClearLayout.Caption = "Apply\Clear Layout"
        Me.btnClearLayout.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.btnClearLayout.Id = 38
        Me.btnClearLayout.ImageOptions.Image = CType(resources.GetObject("btnClearLayout.ImageOptions.Image"), System.Drawing.Image)
        Me.btnClearLayout.Name = "btnClearLayout"
        Me.btnClearLayout.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnAddToMap
        '
        Me.btnAddToMap.Caption = "Add to Map"
        Me.btnAddToMap.Hint = "If the report data contains co-ordinates the items will be added to the map"
        Me.btnAddToMap.Id = 40
        Me.btnAddToMap.ImageOptions.Image = CType(resources.GetObject("btnAddToMap.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAddToMap.Name = "btnAddToMap"
        Me.btnAddToMap.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.btnAddToMap.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'ReportsPage
        '
        Me.ReportsPage.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2, Me.RibbonPageGroup4})
        Me.ReportsPage.Name = "ReportsPage"
        Me.ReportsPage.Text = "Quick Report"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnCloseReport)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.becboReports, True)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Reports"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.bedtpSD)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.bedtpFD)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.becboOpt1)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.becboOpt2)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.beTxtOpt)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnRunReport, True, "", "", True)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Criteria"
        '
        'RibbonPageGroup4
        '
        Me.RibbonPageGroup4.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnGridCopy)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnGridPrintPreview)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnGridPrint)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnAddToMap)
        Me.RibbonPageGroup4.Name = "RibbonPageGroup4"
        Me.RibbonPageGroup4.Text = "Report Printing"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup6})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Options"
        '
        'RibbonPageGroup6
        '
        Me.RibbonPageGroup6.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnClearLayout)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnSaveLayout)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnOpenLayout)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnDeleteLayout)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnSaveLayoutAs)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.bendFont)
        Me.RibbonPageGroup6.Name = "RibbonPageGroup6"
        Me.RibbonPageGroup6.Text = "Layouts"
        '
        'BarStaticItem1
        '
        Me.BarStaticItem1.Caption = "No Records Loaded"
        Me.BarStaticItem1.Id = 13
        Me.BarStaticItem1.Name = "BarStaticItem1"
        '
        'BarStaticItem2
        '
        Me.BarStaticItem2.Caption = "No Report Loaded"
        Me.BarStaticItem2.Id = 16
        Me.BarStaticItem2.Name = "BarStaticItem2"
        '
        'BarStaticItem3
        '
        Me.BarStaticItem3.Caption = "No Reports Loaded"
        Me.BarStaticItem3.Id = 14
        Me.BarStaticItem3.Name = "BarStaticItem3"
        '
        'BarStaticItem4
        '
        Me.BarStaticItem4.Caption = "No Layout Loaded"
        Me.BarStaticItem4.Id = 31
        Me.BarStaticItem4.Name = "BarStaticItem4"
        '
        'BarEditItem1
        '
        Me.BarEditItem1.Caption = "Font Size"
        Me.BarEditItem1.CategoryGuid = New System.Guid("6ffddb2b-9015-4d97-a4c1-91613e0ef537")
        Me.BarEditItem1.Edit = Nothing
        Me.BarEditItem1.Id = 37
        Me.BarEditItem1.Name = "BarEditItem1"
        Me.BarEditItem1.Tag = "10"
        '
        'BarCheckItem1
        '
        Me.BarCheckItem1.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.BarCheckItem1.Caption = "No Confirmation Required"
        Me.BarCheckItem1.Id = 26
        Me.BarCheckItem1.Name = "BarCheckItem1"
        '
        'mnuApp
        '
        Me.mnuApp.Name = "mnuApp"
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.Title = "Export CTX Report"
        '
        'Grid
        '
        Me.Grid.Location = New System.Drawing.Point(398, 171)
        Me.Grid.LookAndFeel.SkinName = "Blue"
        Me.Grid.LookAndFeel.UseWindowsXPTheme = True
        Me.Grid.MainView = Me.GridView1
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(795, 403)
        Me.Grid.TabIndex = 3
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.Grid
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AlignGroupSummaryInGroupRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsCustomization.AllowRowSizing = True
        Me.GridView1.OptionsMenu.EnableGroupRowMenu = True
        Me.GridView1.OptionsMenu.ShowConditionalFormattingItem = True
        Me.GridView1.OptionsMenu.ShowFooterItem = True
        Me.GridView1.OptionsSelection.MultiSelect = True
        Me.GridView1.OptionsView.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.VisibleAlways
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupedColumns = True
        '
        'BarEditItem2
        '
        Me.BarEditItem2.Caption = "Reports"
        Me.BarEditItem2.Edit = Nothing
        Me.BarEditItem2.EditWidth = 250
        Me.BarEditItem2.Id = 0
        Me.BarEditItem2.Name = "BarEditItem2"
        '
        'progWait
        '
        Me.progWait.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.progWait.Appearance.Options.UseBackColor = True
        Me.progWait.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.progWait.Location = New System.Drawing.Point(25, 156)
        Me.progWait.Name = "progWait"
        Me.progWait.Size = New System.Drawing.Size(349, 335)
        Me.progWait.TabIndex = 10
        Me.progWait.Text = "ProgressPanel1"
        '
        'frmQReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1247, 669)
        Me.Controls.Add(Me.progWait)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.RibbonControl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmQReport"
        Me.Text = "Quick Report"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboReports, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpSD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpSD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpFD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpFD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOpt1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOpt2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOpt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ndFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuApp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents BarStaticItem1 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarStaticItem2 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarStaticItem3 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarStaticItem4 As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarEditItem1 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents BarCheckItem1 As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents mnuApp As DevExpress.XtraBars.PopupMenu
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ApplicationMenu1 As DevExpress.XtraBars.Ribbon.ApplicationMenu
    Friend WithEvents PopupMenu1 As DevExpress.XtraBars.PopupMenu
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents becboReports As DevExpress.XtraBars.BarEditItem
    Friend WithEvents btnRunReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bedtpSD As DevExpress.XtraBars.BarEditItem
    Friend WithEvents bedtpFD As DevExpress.XtraBars.BarEditItem
    Friend WithEvents becboOpt1 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents becboOpt2 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents beTxtOpt As DevExpress.XtraBars.BarEditItem
    Friend WithEvents btnCloseReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnGridPrintPreview As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnGridPrint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnGridCopy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lbRecordCount As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents lbReportPath As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents btnShowWorksheet As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnPrintReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnExport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnExportToExcel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bcSucessSQL As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents btnSaveLayout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnOpenLayout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnDeleteLayout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnWorkSheetMenu As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lbLayout As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents btnSaveLayoutAs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnEmailReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnMergeToEmail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnRunEmailList As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnPreviewSelected As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bendFont As DevExpress.XtraBars.BarEditItem
    Friend WithEvents btnClearLayout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportsPage As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup4 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup6 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarEditItem2 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents cboReports As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents dtpSD As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents dtpFD As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents cboOpt1 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents cboOpt2 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents txtOpt As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ndFontSize As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents btnAddToMap As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents progWait As DevExpress.XtraWaitForm.ProgressPanel
End Class
