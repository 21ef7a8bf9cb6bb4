Partial Class Form1
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn7 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn8 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn9 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn10 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn11 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn12 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn20 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btnCompanies = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPrivacy = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAutoSignIn = New DevExpress.XtraBars.BarButtonItem()
        Me.btnUpdateReports = New DevExpress.XtraBars.BarButtonItem()
        Me.btnMS365 = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSignOutOfApp = New DevExpress.XtraBars.BarButtonItem()
        Me.lbDbName = New DevExpress.XtraBars.BarStaticItem()
        Me.lbUserName = New DevExpress.XtraBars.BarStaticItem()
        Me.btnGenInvoices = New DevExpress.XtraBars.BarButtonItem()
        Me.beSelectOption = New DevExpress.XtraBars.BarEditItem()
        Me.cboOptMenu = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.bedtpFD = New DevExpress.XtraBars.BarEditItem()
        Me.dtpFD = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.bedtpSD = New DevExpress.XtraBars.BarEditItem()
        Me.dtpSDs = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.becboOpt1 = New DevExpress.XtraBars.BarEditItem()
        Me.cboOpt1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.becboOpt2 = New DevExpress.XtraBars.BarEditItem()
        Me.cboOpt2 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.lbGenCount = New DevExpress.XtraBars.BarStaticItem()
        Me.lbCustCount = New DevExpress.XtraBars.BarStaticItem()
        Me.btnSaveGenned = New DevExpress.XtraBars.BarButtonItem()
        Me.lbSelCompany = New DevExpress.XtraBars.BarStaticItem()
        Me.becboBatches = New DevExpress.XtraBars.BarEditItem()
        Me.cboBatches = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.btnLoadBatch = New DevExpress.XtraBars.BarButtonItem()
        Me.btnNewInvoice = New DevExpress.XtraBars.BarButtonItem()
        Me.btnNewCreditNote = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSaveInvoice = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPrintBatch = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPrintInv = New DevExpress.XtraBars.BarButtonItem()
        Me.lbCurBatch = New DevExpress.XtraBars.BarStaticItem()
        Me.lbSelInvInfo = New DevExpress.XtraBars.BarStaticItem()
        Me.btnConfirmBatch = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSignIntoSage = New DevExpress.XtraBars.BarButtonItem()
        Me.btnCheckCustomersSage = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAddCustomersSage = New DevExpress.XtraBars.BarButtonItem()
        Me.btnTrialPostSage = New DevExpress.XtraBars.BarButtonItem()
        Me.btnPostInvoicesSage = New DevExpress.XtraBars.BarButtonItem()
        Me.btnSignOutOfSage = New DevExpress.XtraBars.BarButtonItem()
        Me.bePostingDate = New DevExpress.XtraBars.BarEditItem()
        Me.dtePostingDate = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.btnNewBatch = New DevExpress.XtraBars.BarButtonItem()
        Me.btnCancelInvoice = New DevExpress.XtraBars.BarButtonItem()
        Me.btnQBConnect = New DevExpress.XtraBars.BarButtonItem()
        Me.btnQBCheckCustomers = New DevExpress.XtraBars.BarButtonItem()
        Me.btnQBAddCustomers = New DevExpress.XtraBars.BarButtonItem()
        Me.btnQBPostInvoices = New DevExpress.XtraBars.BarButtonItem()
        Me.btnUpdatesAvailable = New DevExpress.XtraBars.BarButtonItem()
        Me.btnReleaseNotes = New DevExpress.XtraBars.BarButtonItem()
        Me.btnFixMissingAccountRefs = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAssignCompany = New DevExpress.XtraBars.BarButtonItem()
        Me.lbVer = New DevExpress.XtraBars.BarStaticItem()
        Me.btnCustomers = New DevExpress.XtraBars.BarButtonItem()
        Me.beColPosted = New DevExpress.XtraBars.BarEditItem()
        Me.colPosted = New DevExpress.XtraEditors.Repository.RepositoryItemColorEdit()
        Me.beColInvalidInv = New DevExpress.XtraBars.BarEditItem()
        Me.colInvalidInv = New DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit()
        Me.beColCancInv = New DevExpress.XtraBars.BarEditItem()
        Me.colCancelInv = New DevExpress.XtraEditors.Repository.RepositoryItemColorEdit()
        Me.beColWarnText = New DevExpress.XtraBars.BarEditItem()
        Me.colWarnText = New DevExpress.XtraEditors.Repository.RepositoryItemColorEdit()
        Me.btnDisconnectQB = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup6 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage2 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage4 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage5 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup5 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPage3 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPage6 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup7 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RibbonStatusBar1 = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.dtpSD = New DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.FlyoutPanel1 = New DevExpress.Utils.FlyoutPanel()
        Me.gbCompanies = New DevExpress.XtraEditors.GroupControl()
        Me.cboCompanies = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.gpInvoice = New DevExpress.XtraEditors.GroupControl()
        Me.GridIns = New DevExpress.XtraGrid.GridControl()
        Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn13 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn14 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn21 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cboVatRates = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.GridColumn15 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn16 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn17 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn18 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn19 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txtOrderNo = New DevExpress.XtraEditors.TextEdit()
        Me.txtCustOrderNo = New DevExpress.XtraEditors.TextEdit()
        Me.lbConfirmed = New DevExpress.XtraEditors.LabelControl()
        Me.lbMobile = New DevExpress.XtraEditors.LabelControl()
        Me.lbContactName = New DevExpress.XtraEditors.LabelControl()
        Me.lbEmail = New DevExpress.XtraEditors.LabelControl()
        Me.lbPhone = New DevExpress.XtraEditors.LabelControl()
        Me.lbAccName = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.lbAddress = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.txtAccRef = New DevExpress.XtraEditors.ButtonEdit()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.lbInvoiceStatus = New DevExpress.XtraEditors.LabelControl()
        Me.lbInvStatus = New DevExpress.XtraEditors.LabelControl()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.progWait = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.bwPost = New System.ComponentModel.BackgroundWorker()
        Me.SvgImageCollection1 = New DevExpress.Utils.SvgImageCollection(Me.components)
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOptMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpFD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpFD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpSDs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpSDs.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOpt1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOpt2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboBatches, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtePostingDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtePostingDate.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.colPosted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.colInvalidInv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.colCancelInv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.colWarnText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpSD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.Panel1.SuspendLayout()
        CType(Me.SplitContainerControl1.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.Panel2.SuspendLayout()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.FlyoutPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gbCompanies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCompanies.SuspendLayout()
        CType(Me.cboCompanies.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gpInvoice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpInvoice.SuspendLayout()
        CType(Me.GridIns, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboVatRates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.txtOrderNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustOrderNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.txtAccRef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.SvgImageCollection1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn6, Me.GridColumn7, Me.GridColumn8, Me.GridColumn9, Me.GridColumn10, Me.GridColumn11, Me.GridColumn12})
        Me.GridView2.GridControl = Me.Grid
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView2.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView2.OptionsBehavior.Editable = False
        Me.GridView2.OptionsBehavior.[ReadOnly] = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'GridColumn6
        '
        Me.GridColumn6.Caption = "Detail"
        Me.GridColumn6.FieldName = "Details"
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 0
        '
        'GridColumn7
        '
        Me.GridColumn7.Caption = "Net"
        Me.GridColumn7.DisplayFormat.FormatString = "c"
        Me.GridColumn7.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn7.FieldName = "Net"
        Me.GridColumn7.Name = "GridColumn7"
        Me.GridColumn7.Visible = True
        Me.GridColumn7.VisibleIndex = 1
        '
        'GridColumn8
        '
        Me.GridColumn8.Caption = "VatRate"
        Me.GridColumn8.DisplayFormat.FormatString = "p"
        Me.GridColumn8.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn8.FieldName = "VATRate"
        Me.GridColumn8.Name = "GridColumn8"
        Me.GridColumn8.Visible = True
        Me.GridColumn8.VisibleIndex = 2
        '
        'GridColumn9
        '
        Me.GridColumn9.Caption = "VAT"
        Me.GridColumn9.DisplayFormat.FormatString = "c"
        Me.GridColumn9.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn9.FieldName = "VAT"
        Me.GridColumn9.Name = "GridColumn9"
        Me.GridColumn9.Visible = True
        Me.GridColumn9.VisibleIndex = 3
        '
        'GridColumn10
        '
        Me.GridColumn10.Caption = "Gross"
        Me.GridColumn10.DisplayFormat.FormatString = "c"
        Me.GridColumn10.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn10.FieldName = "Gross"
        Me.GridColumn10.Name = "GridColumn10"
        Me.GridColumn10.Visible = True
        Me.GridColumn10.VisibleIndex = 4
        '
        'GridColumn11
        '
        Me.GridColumn11.Caption = "Nominal"
        Me.GridColumn11.FieldName = "Nominal"
        Me.GridColumn11.Name = "GridColumn11"
        Me.GridColumn11.Visible = True
        Me.GridColumn11.VisibleIndex = 5
        '
        'GridColumn12
        '
        Me.GridColumn12.Caption = "Dept"
        Me.GridColumn12.FieldName = "Department"
        Me.GridColumn12.Name = "GridColumn12"
        Me.GridColumn12.Visible = True
        Me.GridColumn12.VisibleIndex = 6
        '
        'Grid
        '
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.Location = New System.Drawing.Point(3, 57)
        Me.Grid.MainView = Me.GridView1
        Me.Grid.MenuManager = Me.RibbonControl1
        Me.Grid.Name = "Grid"
        Me.Grid.ShowOnlyPredefinedDetails = True
        Me.Grid.Size = New System.Drawing.Size(684, 492)
        Me.Grid.TabIndex = 0
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1, Me.GridView2})
        '
        'GridView1
        '
        Me.GridView1.Appearance.FooterPanel.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.GridView1.Appearance.FooterPanel.Options.UseFont = True
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn20, Me.GridColumn1, Me.GridColumn2, Me.GridColumn3, Me.GridColumn4, Me.GridColumn5})
        Me.GridView1.GridControl = Me.Grid
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsDetail.DetailMode = DevExpress.XtraGrid.Views.Grid.DetailMode.Embedded
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridView1.OptionsSelection.EnableAppearanceHideSelection = False
        Me.GridView1.OptionsSelection.ShowCheckBoxSelectorInColumnHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'GridColumn20
        '
        Me.GridColumn20.Caption = "T"
        Me.GridColumn20.FieldName = "InvTypeInit"
        Me.GridColumn20.Name = "GridColumn20"
        Me.GridColumn20.Visible = True
        Me.GridColumn20.VisibleIndex = 0
        Me.GridColumn20.Width = 20
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "AccRef"
        Me.GridColumn1.FieldName = "AccRef"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "AccRef", " Invoices={0:}")})
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 1
        Me.GridColumn1.Width = 127
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "Name"
        Me.GridColumn2.FieldName = "AccName"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 2
        Me.GridColumn2.Width = 127
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "Net"
        Me.GridColumn3.DisplayFormat.FormatString = "c"
        Me.GridColumn3.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn3.FieldName = "DisplayNet"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "DisplayNet", "{0:c}")})
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 3
        Me.GridColumn3.Width = 127
        '
        'GridColumn4
        '
        Me.GridColumn4.Caption = "VAT"
        Me.GridColumn4.DisplayFormat.FormatString = "c"
        Me.GridColumn4.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn4.FieldName = "DisplayVAT"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "DisplayVAT", "{0:c}")})
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 4
        Me.GridColumn4.Width = 127
        '
        'GridColumn5
        '
        Me.GridColumn5.Caption = "Gross"
        Me.GridColumn5.DisplayFormat.FormatString = "c"
        Me.GridColumn5.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn5.FieldName = "DisplayGross"
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "DisplayGross", "{0:c}")})
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 5
        Me.GridColumn5.Width = 135
        '
        'RibbonControl1
        '
        Me.RibbonControl1.ApplicationButtonDropDownControl = Me.PopupMenu1
        Me.RibbonControl1.ApplicationButtonText = "GALRETIA"
        Me.RibbonControl1.ApplicationCaption = "valroLia"
        Me.RibbonControl1.ColorScheme = DevExpress.XtraBars.Ribbon.RibbonControlColorScheme.Blue
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.lbDbName, Me.lbUserName, Me.btnUpdateReports, Me.btnCompanies, Me.btnGenInvoices, Me.beSelectOption, Me.bedtpFD, Me.bedtpSD, Me.becboOpt1, Me.becboOpt2, Me.lbGenCount, Me.lbCustCount, Me.btnSaveGenned, Me.lbSelCompany, Me.becboBatches, Me.btnLoadBatch, Me.btnNewInvoice, Me.btnNewCreditNote, Me.btnSaveInvoice, Me.btnPrintBatch, Me.btnPrintInv, Me.lbCurBatch, Me.lbSelInvInfo, Me.btnConfirmBatch, Me.btnSignIntoSage, Me.btnCheckCustomersSage, Me.btnAddCustomersSage, Me.btnTrialPostSage, Me.btnPostInvoicesSage, Me.btnSignOutOfSage, Me.bePostingDate, Me.btnSignOutOfApp, Me.btnNewBatch, Me.btnCancelInvoice, Me.btnQBConnect, Me.btnQBCheckCustomers, Me.btnQBAddCustomers, Me.btnQBPostInvoices, Me.btnPrivacy, Me.btnUpdatesAvailable, Me.btnReleaseNotes, Me.btnAutoSignIn, Me.btnFixMissingAccountRefs, Me.btnAssignCompany, Me.lbVer, Me.btnCustomers, Me.beColPosted, Me.beColInvalidInv, Me.beColCancInv, Me.beColWarnText, Me.btnMS365, Me.btnDisconnectQB})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.MaxItemId = 60
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1, Me.RibbonPage2, Me.RibbonPage4, Me.RibbonPage5, Me.RibbonPage3, Me.RibbonPage6})
        Me.RibbonControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cboOptMenu, Me.dtpFD, Me.dtpSDs, Me.cboOpt1, Me.cboOpt2, Me.cboBatches, Me.RepositoryItemComboBox1, Me.dtePostingDate, Me.colPosted, Me.colInvalidInv, Me.colCancelInv, Me.colWarnText})
        Me.RibbonControl1.Size = New System.Drawing.Size(1269, 162)
        Me.RibbonControl1.StatusBar = Me.RibbonStatusBar1
        '
        'PopupMenu1
        '
        Me.PopupMenu1.ItemLinks.Add(Me.btnCompanies)
        Me.PopupMenu1.ItemLinks.Add(Me.btnPrivacy)
        Me.PopupMenu1.ItemLinks.Add(Me.btnAutoSignIn, True)
        Me.PopupMenu1.ItemLinks.Add(Me.btnUpdateReports)
        Me.PopupMenu1.ItemLinks.Add(Me.btnMS365)
        Me.PopupMenu1.ItemLinks.Add(Me.btnSignOutOfApp)
        Me.PopupMenu1.Name = "PopupMenu1"
        Me.PopupMenu1.Ribbon = Me.RibbonControl1
        '
        'btnCompanies
        '
        Me.btnCompanies.Caption = "Settings"
        Me.btnCompanies.Hint = "Configure company options"
        Me.btnCompanies.Id = 5
        Me.btnCompanies.ImageOptions.SvgImage = CType(resources.GetObject("btnCompanies.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnCompanies.Name = "btnCompanies"
        '
        'btnPrivacy
        '
        Me.btnPrivacy.Caption = "Privacy"
        Me.btnPrivacy.Id = 45
        Me.btnPrivacy.ImageOptions.SvgImage = CType(resources.GetObject("btnPrivacy.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPrivacy.Name = "btnPrivacy"
        '
        'btnAutoSignIn
        '
        Me.btnAutoSignIn.Caption = "Auto Sign In"
        Me.btnAutoSignIn.Hint = "Enables or disabled automatic sign in for this computer"
        Me.btnAutoSignIn.Id = 48
        Me.btnAutoSignIn.ImageOptions.SvgImage = CType(resources.GetObject("btnAutoSignIn.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnAutoSignIn.Name = "btnAutoSignIn"
        '
        'btnUpdateReports
        '
        Me.btnUpdateReports.Caption = "Update Report Templates"
        Me.btnUpdateReports.Hint = "Download your latest report templates"
        Me.btnUpdateReports.Id = 4
        Me.btnUpdateReports.ImageOptions.SvgImage = CType(resources.GetObject("btnUpdateReports.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnUpdateReports.Name = "btnUpdateReports"
        '
        'btnMS365
        '
        Me.btnMS365.Caption = "MS365"
        Me.btnMS365.Hint = "Sign in or out of your MS365 Account "
        Me.btnMS365.Id = 58
        Me.btnMS365.ImageOptions.SvgImage = CType(resources.GetObject("btnMS365.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnMS365.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnMS365.Name = "btnMS365"
        '
        'btnSignOutOfApp
        '
        Me.btnSignOutOfApp.Caption = "Sign Out"
        Me.btnSignOutOfApp.Id = 37
        Me.btnSignOutOfApp.ImageOptions.Image = CType(resources.GetObject("btnSignOutOfApp.ImageOptions.Image"), System.Drawing.Image)
        Me.btnSignOutOfApp.Name = "btnSignOutOfApp"
        '
        'lbDbName
        '
        Me.lbDbName.Caption = "Not Signed In"
        Me.lbDbName.Id = 2
        Me.lbDbName.ImageOptions.SvgImage = CType(resources.GetObject("lbDbName.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbDbName.Name = "lbDbName"
        Me.lbDbName.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'lbUserName
        '
        Me.lbUserName.Caption = "Not Signed In"
        Me.lbUserName.Id = 3
        Me.lbUserName.ImageOptions.SvgImage = CType(resources.GetObject("lbUserName.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbUserName.Name = "lbUserName"
        Me.lbUserName.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'btnGenInvoices
        '
        Me.btnGenInvoices.Caption = "Generate Invoices"
        Me.btnGenInvoices.Id = 6
        Me.btnGenInvoices.ImageOptions.SvgImage = CType(resources.GetObject("btnGenInvoices.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnGenInvoices.Name = "btnGenInvoices"
        Me.btnGenInvoices.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'beSelectOption
        '
        Me.beSelectOption.Caption = "Invoice Type"
        Me.beSelectOption.Edit = Me.cboOptMenu
        Me.beSelectOption.EditWidth = 150
        Me.beSelectOption.Id = 7
        Me.beSelectOption.Name = "beSelectOption"
        '
        'cboOptMenu
        '
        Me.cboOptMenu.AutoHeight = False
        Me.cboOptMenu.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOptMenu.Name = "cboOptMenu"
        Me.cboOptMenu.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'bedtpFD
        '
        Me.bedtpFD.Caption = "Finish Date"
        Me.bedtpFD.Edit = Me.dtpFD
        Me.bedtpFD.EditWidth = 150
        Me.bedtpFD.Id = 9
        Me.bedtpFD.Name = "bedtpFD"
        '
        'dtpFD
        '
        Me.dtpFD.AutoHeight = False
        Me.dtpFD.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpFD.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpFD.Name = "dtpFD"
        '
        'bedtpSD
        '
        Me.bedtpSD.Caption = "Start Date "
        Me.bedtpSD.Edit = Me.dtpSDs
        Me.bedtpSD.EditWidth = 150
        Me.bedtpSD.Id = 10
        Me.bedtpSD.Name = "bedtpSD"
        '
        'dtpSDs
        '
        Me.dtpSDs.AutoHeight = False
        Me.dtpSDs.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpSDs.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpSDs.Name = "dtpSDs"
        '
        'becboOpt1
        '
        Me.becboOpt1.Caption = "Option"
        Me.becboOpt1.Edit = Me.cboOpt1
        Me.becboOpt1.EditWidth = 150
        Me.becboOpt1.Id = 11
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
        Me.becboOpt2.Caption = "Option 1"
        Me.becboOpt2.Edit = Me.cboOpt2
        Me.becboOpt2.EditWidth = 150
        Me.becboOpt2.Id = 12
        Me.becboOpt2.Name = "becboOpt2"
        '
        'cboOpt2
        '
        Me.cboOpt2.AutoHeight = False
        Me.cboOpt2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboOpt2.Name = "cboOpt2"
        '
        'lbGenCount
        '
        Me.lbGenCount.Caption = "No Records Loaded"
        Me.lbGenCount.Id = 13
        Me.lbGenCount.ImageOptions.SvgImage = CType(resources.GetObject("lbGenCount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbGenCount.Name = "lbGenCount"
        Me.lbGenCount.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'lbCustCount
        '
        Me.lbCustCount.Caption = "No Customers Loaded"
        Me.lbCustCount.Id = 14
        Me.lbCustCount.ImageOptions.SvgImage = CType(resources.GetObject("lbCustCount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbCustCount.Name = "lbCustCount"
        Me.lbCustCount.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'btnSaveGenned
        '
        Me.btnSaveGenned.Caption = "Commit Invoices"
        Me.btnSaveGenned.Enabled = False
        Me.btnSaveGenned.Hint = "Commits the generated transactions to invoices and updates the associated journey" &
    "s  accordingly"
        Me.btnSaveGenned.Id = 15
        Me.btnSaveGenned.ImageOptions.SvgImage = CType(resources.GetObject("btnSaveGenned.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSaveGenned.Name = "btnSaveGenned"
        Me.btnSaveGenned.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'lbSelCompany
        '
        Me.lbSelCompany.Caption = "No Company"
        Me.lbSelCompany.Id = 17
        Me.lbSelCompany.ImageOptions.SvgImage = CType(resources.GetObject("lbSelCompany.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbSelCompany.Name = "lbSelCompany"
        Me.lbSelCompany.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'becboBatches
        '
        Me.becboBatches.Caption = "Current Batch"
        Me.becboBatches.Edit = Me.cboBatches
        Me.becboBatches.EditWidth = 225
        Me.becboBatches.Hint = "The active batch of invoices"
        Me.becboBatches.Id = 19
        Me.becboBatches.Name = "becboBatches"
        Me.becboBatches.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'cboBatches
        '
        Me.cboBatches.AutoHeight = False
        Me.cboBatches.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboBatches.Name = "cboBatches"
        Me.cboBatches.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'btnLoadBatch
        '
        Me.btnLoadBatch.Caption = "Open Batch"
        Me.btnLoadBatch.Hint = "Open the selected batch of invoices"
        Me.btnLoadBatch.Id = 20
        Me.btnLoadBatch.ImageOptions.SvgImage = CType(resources.GetObject("btnLoadBatch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLoadBatch.Name = "btnLoadBatch"
        Me.btnLoadBatch.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnNewInvoice
        '
        Me.btnNewInvoice.Caption = "New Invoice"
        Me.btnNewInvoice.Hint = "Add a new invoice to this "
        Me.btnNewInvoice.Id = 21
        Me.btnNewInvoice.ImageOptions.SvgImage = CType(resources.GetObject("btnNewInvoice.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNewInvoice.Name = "btnNewInvoice"
        '
        'btnNewCreditNote
        '
        Me.btnNewCreditNote.Caption = "New Credit Note"
        Me.btnNewCreditNote.Hint = "Create a new Credit Note"
        Me.btnNewCreditNote.Id = 22
        Me.btnNewCreditNote.ImageOptions.SvgImage = CType(resources.GetObject("btnNewCreditNote.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNewCreditNote.Name = "btnNewCreditNote"
        '
        'btnSaveInvoice
        '
        Me.btnSaveInvoice.Caption = "Save Invoice\Credit Note"
        Me.btnSaveInvoice.Hint = "Save any changes you might have made to the selected invoice or credit note"
        Me.btnSaveInvoice.Id = 23
        Me.btnSaveInvoice.ImageOptions.SvgImage = CType(resources.GetObject("btnSaveInvoice.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSaveInvoice.Name = "btnSaveInvoice"
        Me.btnSaveInvoice.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnPrintBatch
        '
        Me.btnPrintBatch.Caption = "Print Batch"
        Me.btnPrintBatch.Enabled = False
        Me.btnPrintBatch.Hint = "Print the current batch of invoices"
        Me.btnPrintBatch.Id = 24
        Me.btnPrintBatch.ImageOptions.Image = CType(resources.GetObject("btnPrintBatch.ImageOptions.Image"), System.Drawing.Image)
        Me.btnPrintBatch.ImageOptions.SvgImage = CType(resources.GetObject("btnPrintBatch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPrintBatch.Name = "btnPrintBatch"
        Me.btnPrintBatch.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnPrintInv
        '
        Me.btnPrintInv.Caption = "Print Invoice\Credit Note"
        Me.btnPrintInv.Enabled = False
        Me.btnPrintInv.Id = 25
        Me.btnPrintInv.ImageOptions.SvgImage = CType(resources.GetObject("btnPrintInv.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPrintInv.Name = "btnPrintInv"
        Me.btnPrintInv.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'lbCurBatch
        '
        Me.lbCurBatch.Caption = "No Batch Selected"
        Me.lbCurBatch.Id = 26
        Me.lbCurBatch.ImageOptions.SvgImage = CType(resources.GetObject("lbCurBatch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbCurBatch.Name = "lbCurBatch"
        Me.lbCurBatch.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'lbSelInvInfo
        '
        Me.lbSelInvInfo.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Far
        Me.lbSelInvInfo.Caption = "No Item Selected"
        Me.lbSelInvInfo.Id = 27
        Me.lbSelInvInfo.ImageOptions.SvgImage = CType(resources.GetObject("lbSelInvInfo.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.lbSelInvInfo.Name = "lbSelInvInfo"
        Me.lbSelInvInfo.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'btnConfirmBatch
        '
        Me.btnConfirmBatch.Caption = "Confirm Batch"
        Me.btnConfirmBatch.Hint = "Confirms that the batch has been printed and sent"
        Me.btnConfirmBatch.Id = 28
        Me.btnConfirmBatch.ImageOptions.SvgImage = CType(resources.GetObject("btnConfirmBatch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnConfirmBatch.Name = "btnConfirmBatch"
        Me.btnConfirmBatch.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnSignIntoSage
        '
        Me.btnSignIntoSage.Caption = "1. Sign Into Sage"
        Me.btnSignIntoSage.Hint = "Sign into your sage accounts"
        Me.btnSignIntoSage.Id = 29
        Me.btnSignIntoSage.ImageOptions.SvgImage = CType(resources.GetObject("btnSignIntoSage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSignIntoSage.Name = "btnSignIntoSage"
        Me.btnSignIntoSage.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnCheckCustomersSage
        '
        Me.btnCheckCustomersSage.Caption = "2. Check Customers"
        Me.btnCheckCustomersSage.Enabled = False
        Me.btnCheckCustomersSage.Hint = "Check that all the invoices have valid accounts in Sage"
        Me.btnCheckCustomersSage.Id = 30
        Me.btnCheckCustomersSage.ImageOptions.SvgImage = CType(resources.GetObject("btnCheckCustomersSage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnCheckCustomersSage.Name = "btnCheckCustomersSage"
        Me.btnCheckCustomersSage.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnAddCustomersSage
        '
        Me.btnAddCustomersSage.Caption = "Add Customers"
        Me.btnAddCustomersSage.Enabled = False
        Me.btnAddCustomersSage.Hint = "Create accounts for the missing customers"
        Me.btnAddCustomersSage.Id = 31
        Me.btnAddCustomersSage.ImageOptions.SvgImage = CType(resources.GetObject("btnAddCustomersSage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnAddCustomersSage.Name = "btnAddCustomersSage"
        Me.btnAddCustomersSage.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnTrialPostSage
        '
        Me.btnTrialPostSage.Caption = "3. Trial Post"
        Me.btnTrialPostSage.Enabled = False
        Me.btnTrialPostSage.Hint = "Perform a Trial Post to ensure the invoices are all good"
        Me.btnTrialPostSage.Id = 32
        Me.btnTrialPostSage.ImageOptions.SvgImage = CType(resources.GetObject("btnTrialPostSage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnTrialPostSage.Name = "btnTrialPostSage"
        Me.btnTrialPostSage.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnPostInvoicesSage
        '
        Me.btnPostInvoicesSage.Caption = "4. Post Invoices"
        Me.btnPostInvoicesSage.Enabled = False
        Me.btnPostInvoicesSage.Hint = "Post the invoices into Sage Account"
        Me.btnPostInvoicesSage.Id = 33
        Me.btnPostInvoicesSage.ImageOptions.SvgImage = CType(resources.GetObject("btnPostInvoicesSage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPostInvoicesSage.Name = "btnPostInvoicesSage"
        Me.btnPostInvoicesSage.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnSignOutOfSage
        '
        Me.btnSignOutOfSage.Caption = "5. Sign Out of Sage"
        Me.btnSignOutOfSage.Enabled = False
        Me.btnSignOutOfSage.Hint = "Sign out of Sage Accounts"
        Me.btnSignOutOfSage.Id = 34
        Me.btnSignOutOfSage.ImageOptions.SvgImage = CType(resources.GetObject("btnSignOutOfSage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSignOutOfSage.Name = "btnSignOutOfSage"
        Me.btnSignOutOfSage.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bePostingDate
        '
        Me.bePostingDate.Caption = "Posting Date"
        Me.bePostingDate.Edit = Me.dtePostingDate
        Me.bePostingDate.EditWidth = 150
        Me.bePostingDate.Hint = "The date the invoices will be posted as created  on"
        Me.bePostingDate.Id = 36
        Me.bePostingDate.Name = "bePostingDate"
        '
        'dtePostingDate
        '
        Me.dtePostingDate.AutoHeight = False
        Me.dtePostingDate.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtePostingDate.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtePostingDate.Name = "dtePostingDate"
        '
        'btnNewBatch
        '
        Me.btnNewBatch.Caption = "New Batch"
        Me.btnNewBatch.Hint = "Sets up a new batch to add invoices or credit notes"
        Me.btnNewBatch.Id = 39
        Me.btnNewBatch.ImageOptions.SvgImage = CType(resources.GetObject("btnNewBatch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNewBatch.Name = "btnNewBatch"
        '
        'btnCancelInvoice
        '
        Me.btnCancelInvoice.Caption = "Cancel Invoice\Credit Note"
        Me.btnCancelInvoice.Hint = "Cancels the invoice -will not be posted or printed - it can be restored by resavi" &
    "ng it"
        Me.btnCancelInvoice.Id = 40
        Me.btnCancelInvoice.ImageOptions.SvgImage = CType(resources.GetObject("btnCancelInvoice.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnCancelInvoice.Name = "btnCancelInvoice"
        Me.btnCancelInvoice.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnQBConnect
        '
        Me.btnQBConnect.Caption = "1. Connect"
        Me.btnQBConnect.Hint = "Connect to QuickBooks Online"
        Me.btnQBConnect.Id = 41
        Me.btnQBConnect.ImageOptions.SvgImage = CType(resources.GetObject("btnQBConnect.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnQBConnect.Name = "btnQBConnect"
        Me.btnQBConnect.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnQBCheckCustomers
        '
        Me.btnQBCheckCustomers.Caption = "2. Check Customers"
        Me.btnQBCheckCustomers.Enabled = False
        Me.btnQBCheckCustomers.Hint = "Check that the invoice customers  have accounts in QuickBooks Online"
        Me.btnQBCheckCustomers.Id = 42
        Me.btnQBCheckCustomers.ImageOptions.Image = CType(resources.GetObject("btnQBCheckCustomers.ImageOptions.Image"), System.Drawing.Image)
        Me.btnQBCheckCustomers.ImageOptions.SvgImage = CType(resources.GetObject("btnQBCheckCustomers.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnQBCheckCustomers.Name = "btnQBCheckCustomers"
        Me.btnQBCheckCustomers.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnQBAddCustomers
        '
        Me.btnQBAddCustomers.Caption = "3. Add Customers"
        Me.btnQBAddCustomers.Enabled = False
        Me.btnQBAddCustomers.Hint = "Add the missing customers to QuickBooks online"
        Me.btnQBAddCustomers.Id = 43
        Me.btnQBAddCustomers.ImageOptions.SvgImage = CType(resources.GetObject("btnQBAddCustomers.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnQBAddCustomers.Name = "btnQBAddCustomers"
        Me.btnQBAddCustomers.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnQBPostInvoices
        '
        Me.btnQBPostInvoices.Caption = "4. Post Invoices"
        Me.btnQBPostInvoices.Hint = "Post the invoices to QuickBooks Online"
        Me.btnQBPostInvoices.Id = 44
        Me.btnQBPostInvoices.ImageOptions.SvgImage = CType(resources.GetObject("btnQBPostInvoices.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnQBPostInvoices.Name = "btnQBPostInvoices"
        Me.btnQBPostInvoices.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnUpdatesAvailable
        '
        Me.btnUpdatesAvailable.Caption = "Update"
        Me.btnUpdatesAvailable.Hint = "A new version of valroLia is now available - click to update now"
        Me.btnUpdatesAvailable.Id = 46
        Me.btnUpdatesAvailable.ImageOptions.SvgImage = CType(resources.GetObject("btnUpdatesAvailable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnUpdatesAvailable.Name = "btnUpdatesAvailable"
        Me.btnUpdatesAvailable.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnReleaseNotes
        '
        Me.btnReleaseNotes.Caption = "Whats New"
        Me.btnReleaseNotes.Hint = "Read the release notes for the new version - to find out what's new"
        Me.btnReleaseNotes.Id = 47
        Me.btnReleaseNotes.ImageOptions.SvgImage = CType(resources.GetObject("btnReleaseNotes.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnReleaseNotes.Name = "btnReleaseNotes"
        Me.btnReleaseNotes.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnFixMissingAccountRefs
        '
        Me.btnFixMissingAccountRefs.Caption = "Fix Invoices"
        Me.btnFixMissingAccountRefs.Enabled = False
        Me.btnFixMissingAccountRefs.Hint = "Fix generated invoices that have no account reference or company"
        Me.btnFixMissingAccountRefs.Id = 50
        Me.btnFixMissingAccountRefs.ImageOptions.SvgImage = CType(resources.GetObject("btnFixMissingAccountRefs.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnFixMissingAccountRefs.Name = "btnFixMissingAccountRefs"
        Me.btnFixMissingAccountRefs.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'btnAssignCompany
        '
        Me.btnAssignCompany.Caption = "Assign Company"
        Me.btnAssignCompany.Enabled = False
        Me.btnAssignCompany.Hint = "Assign a company to the selected invoices where there isn't one"
        Me.btnAssignCompany.Id = 51
        Me.btnAssignCompany.ImageOptions.SvgImage = CType(resources.GetObject("btnAssignCompany.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnAssignCompany.Name = "btnAssignCompany"
        Me.btnAssignCompany.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'lbVer
        '
        Me.lbVer.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Near
        Me.lbVer.Caption = "Version:"
        Me.lbVer.Id = 52
        Me.lbVer.Name = "lbVer"
        Me.lbVer.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'btnCustomers
        '
        Me.btnCustomers.Caption = "Customer"
        Me.btnCustomers.Hint = "View or Edit the selected invoices customer"
        Me.btnCustomers.Id = 53
        Me.btnCustomers.ImageOptions.SvgImage = CType(resources.GetObject("btnCustomers.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnCustomers.Name = "btnCustomers"
        Me.btnCustomers.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        Me.btnCustomers.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'beColPosted
        '
        Me.beColPosted.Caption = "Posted Invoices"
        Me.beColPosted.Edit = Me.colPosted
        Me.beColPosted.EditWidth = 151
        Me.beColPosted.Hint = "The background colour for posted invoices"
        Me.beColPosted.Id = 54
        Me.beColPosted.Name = "beColPosted"
        Me.beColPosted.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'colPosted
        '
        Me.colPosted.AutoHeight = False
        Me.colPosted.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.colPosted.ColorDialogType = DevExpress.XtraEditors.Popup.ColorDialogType.NamedColors
        Me.colPosted.Name = "colPosted"
        Me.colPosted.ShowCustomColors = False
        Me.colPosted.ShowMoreColorsButton = False
        Me.colPosted.ShowSystemColors = False
        '
        'beColInvalidInv
        '
        Me.beColInvalidInv.Caption = "Invalid Invoices"
        Me.beColInvalidInv.Edit = Me.colInvalidInv
        Me.beColInvalidInv.EditWidth = 152
        Me.beColInvalidInv.Hint = "The background colour for invoices with a problem"
        Me.beColInvalidInv.Id = 55
        Me.beColInvalidInv.Name = "beColInvalidInv"
        Me.beColInvalidInv.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'colInvalidInv
        '
        Me.colInvalidInv.AutoHeight = False
        Me.colInvalidInv.AutomaticColor = System.Drawing.Color.Black
        Me.colInvalidInv.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.colInvalidInv.Name = "colInvalidInv"
        Me.colInvalidInv.ShowCustomColors = False
        Me.colInvalidInv.ShowMoreColorsButton = False
        Me.colInvalidInv.ShowSystemColors = False
        '
        'beColCancInv
        '
        Me.beColCancInv.Caption = "Canceled Invoices"
        Me.beColCancInv.Edit = Me.colCancelInv
        Me.beColCancInv.EditWidth = 140
        Me.beColCancInv.Hint = "The colour for cancelled invoices"
        Me.beColCancInv.Id = 56
        Me.beColCancInv.Name = "beColCancInv"
        Me.beColCancInv.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'colCancelInv
        '
        Me.colCancelInv.AutoHeight = False
        Me.colCancelInv.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.colCancelInv.Name = "colCancelInv"
        Me.colCancelInv.ShowCustomColors = False
        Me.colCancelInv.ShowMoreColorsButton = False
        Me.colCancelInv.ShowSystemColors = False
        '
        'beColWarnText
        '
        Me.beColWarnText.Caption = "Warning Text"
        Me.beColWarnText.Edit = Me.colWarnText
        Me.beColWarnText.EditWidth = 150
        Me.beColWarnText.Hint = "The color of the text that you need to be aware of e.g. Cancelled Lines"
        Me.beColWarnText.Id = 57
        Me.beColWarnText.Name = "beColWarnText"
        '
        'colWarnText
        '
        Me.colWarnText.AutoHeight = False
        Me.colWarnText.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.colWarnText.Name = "colWarnText"
        Me.colWarnText.ShowCustomColors = False
        Me.colWarnText.ShowMoreColorsButton = False
        Me.colWarnText.ShowSystemColors = False
        '
        'btnDisconnectQB
        '
        Me.btnDisconnectQB.Caption = "Disconnect"
        Me.btnDisconnectQB.Hint = "Disconnect from QuickBooks Online"
        Me.btnDisconnectQB.Id = 59
        Me.btnDisconnectQB.ImageOptions.SvgImage = CType(resources.GetObject("btnDisconnectQB.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnDisconnectQB.Name = "btnDisconnectQB"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup6})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Generate"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.beSelectOption)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.bedtpSD, True)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.bedtpFD)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.becboOpt1, True)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.becboOpt2)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnGenInvoices, True)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnSaveGenned)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Generate"
        '
        'RibbonPageGroup6
        '
        Me.RibbonPageGroup6.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnFixMissingAccountRefs)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.btnCustomers)
        Me.RibbonPageGroup6.Name = "RibbonPageGroup6"
        Me.RibbonPageGroup6.Text = "Tools"
        '
        'RibbonPage2
        '
        Me.RibbonPage2.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup2, Me.RibbonPageGroup3})
        Me.RibbonPage2.Name = "RibbonPage2"
        Me.RibbonPage2.Text = "Batches"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup2.ItemLinks.Add(Me.becboBatches)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnNewBatch)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnLoadBatch)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnPrintBatch)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnConfirmBatch, True)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnNewInvoice)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnNewCreditNote)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnPrintInv, True)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Selected Batch"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup3.ItemLinks.Add(Me.btnSaveInvoice)
        Me.RibbonPageGroup3.ItemLinks.Add(Me.btnCancelInvoice)
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "Selected Invoice"
        '
        'RibbonPage4
        '
        Me.RibbonPage4.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup4})
        Me.RibbonPage4.Name = "RibbonPage4"
        Me.RibbonPage4.Text = "Sage Accounts"
        Me.RibbonPage4.Visible = False
        '
        'RibbonPageGroup4
        '
        Me.RibbonPageGroup4.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup4.ItemLinks.Add(Me.bePostingDate)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnSignIntoSage)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnCheckCustomersSage)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnAddCustomersSage)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnTrialPostSage)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnPostInvoicesSage)
        Me.RibbonPageGroup4.ItemLinks.Add(Me.btnSignOutOfSage)
        Me.RibbonPageGroup4.Name = "RibbonPageGroup4"
        Me.RibbonPageGroup4.Text = "Sage Accounts"
        '
        'RibbonPage5
        '
        Me.RibbonPage5.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup5})
        Me.RibbonPage5.Name = "RibbonPage5"
        Me.RibbonPage5.Text = "QuickBooks Online"
        Me.RibbonPage5.Visible = False
        '
        'RibbonPageGroup5
        '
        Me.RibbonPageGroup5.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup5.ItemLinks.Add(Me.bePostingDate)
        Me.RibbonPageGroup5.ItemLinks.Add(Me.btnQBConnect)
        Me.RibbonPageGroup5.ItemLinks.Add(Me.btnQBCheckCustomers)
        Me.RibbonPageGroup5.ItemLinks.Add(Me.btnQBAddCustomers)
        Me.RibbonPageGroup5.ItemLinks.Add(Me.btnQBPostInvoices)
        Me.RibbonPageGroup5.ItemLinks.Add(Me.btnDisconnectQB)
        Me.RibbonPageGroup5.Name = "RibbonPageGroup5"
        Me.RibbonPageGroup5.Text = "QuickBooks Online"
        '
        'RibbonPage3
        '
        Me.RibbonPage3.Name = "RibbonPage3"
        Me.RibbonPage3.Text = "Reports"
        '
        'RibbonPage6
        '
        Me.RibbonPage6.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup7})
        Me.RibbonPage6.Name = "RibbonPage6"
        Me.RibbonPage6.Text = "Preferences"
        '
        'RibbonPageGroup7
        '
        Me.RibbonPageGroup7.ItemLinks.Add(Me.beColPosted)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.beColCancInv)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.beColInvalidInv)
        Me.RibbonPageGroup7.ItemLinks.Add(Me.beColWarnText)
        Me.RibbonPageGroup7.Name = "RibbonPageGroup7"
        Me.RibbonPageGroup7.Text = "Colours"
        '
        'RepositoryItemComboBox1
        '
        Me.RepositoryItemComboBox1.AutoHeight = False
        Me.RepositoryItemComboBox1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1"
        '
        'RibbonStatusBar1
        '
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbVer)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbDbName)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbUserName)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbGenCount)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbCustCount)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbSelCompany)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbCurBatch)
        Me.RibbonStatusBar1.ItemLinks.Add(Me.lbSelInvInfo)
        Me.RibbonStatusBar1.Location = New System.Drawing.Point(0, 714)
        Me.RibbonStatusBar1.Name = "RibbonStatusBar1"
        Me.RibbonStatusBar1.Ribbon = Me.RibbonControl1
        Me.RibbonStatusBar1.Size = New System.Drawing.Size(1269, 24)
        '
        'dtpSD
        '
        Me.dtpSD.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dtpSD.Name = "dtpSD"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.CollapsePanel = DevExpress.XtraEditors.SplitCollapsePanel.Panel2
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 162)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.FlyoutPanel1)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.Grid)
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.gbCompanies)
        Me.SplitContainerControl1.Panel1.Padding = New System.Windows.Forms.Padding(3)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.gpInvoice)
        Me.SplitContainerControl1.Panel2.MinSize = 200
        Me.SplitContainerControl1.Panel2.Padding = New System.Windows.Forms.Padding(3, 3, 6, 3)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(1269, 552)
        Me.SplitContainerControl1.SplitterPosition = 690
        Me.SplitContainerControl1.TabIndex = 2
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'FlyoutPanel1
        '
        Me.FlyoutPanel1.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.FlyoutPanel1.Appearance.Options.UseFont = True
        Me.FlyoutPanel1.AutoSize = True
        Me.FlyoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlyoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlyoutPanel1.Name = "FlyoutPanel1"
        Me.FlyoutPanel1.Options.AnimationType = DevExpress.Utils.Win.PopupToolWindowAnimation.None
        Me.FlyoutPanel1.OptionsBeakPanel.Opacity = 0.8R
        Me.FlyoutPanel1.OwnerControl = Me.gbCompanies
        Me.FlyoutPanel1.ParentForm = Me
        Me.FlyoutPanel1.Size = New System.Drawing.Size(0, 0)
        Me.FlyoutPanel1.TabIndex = 15
        '
        'gbCompanies
        '
        Me.gbCompanies.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.gbCompanies.AppearanceCaption.Options.UseFont = True
        Me.gbCompanies.Controls.Add(Me.cboCompanies)
        Me.gbCompanies.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbCompanies.Location = New System.Drawing.Point(3, 3)
        Me.gbCompanies.Name = "gbCompanies"
        Me.gbCompanies.Padding = New System.Windows.Forms.Padding(5, 1, 5, 1)
        Me.gbCompanies.Size = New System.Drawing.Size(684, 54)
        Me.gbCompanies.TabIndex = 14
        Me.gbCompanies.Text = "Companies"
        '
        'cboCompanies
        '
        Me.cboCompanies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCompanies.Location = New System.Drawing.Point(7, 28)
        Me.cboCompanies.MenuManager = Me.RibbonControl1
        Me.cboCompanies.Name = "cboCompanies"
        Me.cboCompanies.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cboCompanies.Properties.Appearance.Options.UseFont = True
        Me.cboCompanies.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cboCompanies.Properties.AppearanceDropDown.Options.UseFont = True
        Me.cboCompanies.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboCompanies.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboCompanies.Size = New System.Drawing.Size(670, 26)
        Me.cboCompanies.TabIndex = 0
        '
        'gpInvoice
        '
        Me.gpInvoice.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.gpInvoice.AppearanceCaption.Options.UseFont = True
        Me.gpInvoice.Controls.Add(Me.GridIns)
        Me.gpInvoice.Controls.Add(Me.GroupControl1)
        Me.gpInvoice.Controls.Add(Me.PanelControl2)
        Me.gpInvoice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gpInvoice.Location = New System.Drawing.Point(3, 3)
        Me.gpInvoice.Name = "gpInvoice"
        Me.gpInvoice.Padding = New System.Windows.Forms.Padding(3)
        Me.gpInvoice.Size = New System.Drawing.Size(560, 546)
        Me.gpInvoice.TabIndex = 0
        Me.gpInvoice.Text = "Invoice"
        '
        'GridIns
        '
        Me.GridIns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridIns.Location = New System.Drawing.Point(5, 258)
        Me.GridIns.MainView = Me.GridView3
        Me.GridIns.MenuManager = Me.RibbonControl1
        Me.GridIns.Name = "GridIns"
        Me.GridIns.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cboVatRates})
        Me.GridIns.Size = New System.Drawing.Size(550, 229)
        Me.GridIns.TabIndex = 2
        Me.GridIns.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView3})
        '
        'GridView3
        '
        Me.GridView3.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn13, Me.GridColumn14, Me.GridColumn21, Me.GridColumn15, Me.GridColumn16, Me.GridColumn17, Me.GridColumn18, Me.GridColumn19})
        Me.GridView3.GridControl = Me.GridIns
        Me.GridView3.Name = "GridView3"
        Me.GridView3.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView3.OptionsBehavior.EditingMode = DevExpress.XtraGrid.Views.Grid.GridEditingMode.Inplace
        Me.GridView3.OptionsCustomization.AllowFilter = False
        Me.GridView3.OptionsSelection.MultiSelect = True
        Me.GridView3.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.GridView3.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
        Me.GridView3.OptionsView.ShowFooter = True
        Me.GridView3.OptionsView.ShowGroupPanel = False
        '
        'GridColumn13
        '
        Me.GridColumn13.Caption = "Detail"
        Me.GridColumn13.FieldName = "Details"
        Me.GridColumn13.Name = "GridColumn13"
        Me.GridColumn13.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "Details", "{0} Lines")})
        Me.GridColumn13.Visible = True
        Me.GridColumn13.VisibleIndex = 1
        '
        'GridColumn14
        '
        Me.GridColumn14.Caption = "Net"
        Me.GridColumn14.DisplayFormat.FormatString = "c"
        Me.GridColumn14.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn14.FieldName = "Net"
        Me.GridColumn14.Name = "GridColumn14"
        Me.GridColumn14.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "Net", "Total={0:c}")})
        Me.GridColumn14.Visible = True
        Me.GridColumn14.VisibleIndex = 2
        '
        'GridColumn21
        '
        Me.GridColumn21.Caption = "Rate"
        Me.GridColumn21.ColumnEdit = Me.cboVatRates
        Me.GridColumn21.FieldName = "VATRate"
        Me.GridColumn21.Name = "GridColumn21"
        Me.GridColumn21.Visible = True
        Me.GridColumn21.VisibleIndex = 3
        '
        'cboVatRates
        '
        Me.cboVatRates.AutoHeight = False
        Me.cboVatRates.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboVatRates.Name = "cboVatRates"
        Me.cboVatRates.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboVatRates.UseCtrlScroll = False
        '
        'GridColumn15
        '
        Me.GridColumn15.Caption = "VAT"
        Me.GridColumn15.DisplayFormat.FormatString = "c"
        Me.GridColumn15.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn15.FieldName = "VAT"
        Me.GridColumn15.Name = "GridColumn15"
        Me.GridColumn15.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "VAT", "Total={0:c}")})
        Me.GridColumn15.Visible = True
        Me.GridColumn15.VisibleIndex = 4
        '
        'GridColumn16
        '
        Me.GridColumn16.Caption = "Gross"
        Me.GridColumn16.DisplayFormat.FormatString = "c"
        Me.GridColumn16.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn16.FieldName = "Gross"
        Me.GridColumn16.Name = "GridColumn16"
        Me.GridColumn16.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "Gross", "Total={0:c}")})
        Me.GridColumn16.Visible = True
        Me.GridColumn16.VisibleIndex = 5
        '
        'GridColumn17
        '
        Me.GridColumn17.Caption = "Nominal"
        Me.GridColumn17.FieldName = "Nominal"
        Me.GridColumn17.Name = "GridColumn17"
        Me.GridColumn17.Visible = True
        Me.GridColumn17.VisibleIndex = 6
        '
        'GridColumn18
        '
        Me.GridColumn18.Caption = "Dept"
        Me.GridColumn18.FieldName = "Department"
        Me.GridColumn18.Name = "GridColumn18"
        Me.GridColumn18.Visible = True
        Me.GridColumn18.VisibleIndex = 7
        '
        'GridColumn19
        '
        Me.GridColumn19.Caption = "Customer"
        Me.GridColumn19.FieldName = "CustName"
        Me.GridColumn19.Name = "GridColumn19"
        '
        'GroupControl1
        '
        Me.GroupControl1.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.AfterText
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.txtOrderNo)
        Me.GroupControl1.Controls.Add(Me.txtCustOrderNo)
        Me.GroupControl1.Controls.Add(Me.lbConfirmed)
        Me.GroupControl1.Controls.Add(Me.lbMobile)
        Me.GroupControl1.Controls.Add(Me.lbContactName)
        Me.GroupControl1.Controls.Add(Me.lbEmail)
        Me.GroupControl1.Controls.Add(Me.lbPhone)
        Me.GroupControl1.Controls.Add(Me.lbAccName)
        Me.GroupControl1.Controls.Add(Me.PanelControl1)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.txtAccRef)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(5, 30)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(550, 228)
        Me.GroupControl1.TabIndex = 0
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(50, 194)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(66, 19)
        Me.LabelControl3.TabIndex = 12
        Me.LabelControl3.Text = "Order No"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(14, 162)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(102, 19)
        Me.LabelControl2.TabIndex = 11
        Me.LabelControl2.Text = "Cust Order No"
        '
        'txtOrderNo
        '
        Me.txtOrderNo.EditValue = "Order No"
        Me.txtOrderNo.Location = New System.Drawing.Point(127, 191)
        Me.txtOrderNo.MenuManager = Me.RibbonControl1
        Me.txtOrderNo.Name = "txtOrderNo"
        Me.txtOrderNo.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.txtOrderNo.Properties.Appearance.Options.UseFont = True
        Me.txtOrderNo.Properties.MaxLength = 50
        Me.txtOrderNo.Properties.NullText = "Customer Order No"
        Me.txtOrderNo.Size = New System.Drawing.Size(200, 26)
        Me.txtOrderNo.TabIndex = 10
        Me.txtOrderNo.ToolTip = "Order Number"
        '
        'txtCustOrderNo
        '
        Me.txtCustOrderNo.Location = New System.Drawing.Point(127, 159)
        Me.txtCustOrderNo.MenuManager = Me.RibbonControl1
        Me.txtCustOrderNo.Name = "txtCustOrderNo"
        Me.txtCustOrderNo.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.txtCustOrderNo.Properties.Appearance.Options.UseFont = True
        Me.txtCustOrderNo.Properties.MaxLength = 50
        Me.txtCustOrderNo.Properties.NullText = "Customer Order No"
        Me.txtCustOrderNo.Size = New System.Drawing.Size(200, 26)
        Me.txtCustOrderNo.TabIndex = 9
        Me.txtCustOrderNo.ToolTip = "Customer Order Number"
        '
        'lbConfirmed
        '
        Me.lbConfirmed.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lbConfirmed.Appearance.Options.UseFont = True
        Me.lbConfirmed.Appearance.Options.UseTextOptions = True
        Me.lbConfirmed.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbConfirmed.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lbConfirmed.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lbConfirmed.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.lbConfirmed.ImageOptions.Alignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbConfirmed.ImageOptions.Image = CType(resources.GetObject("lbConfirmed.ImageOptions.Image"), System.Drawing.Image)
        Me.lbConfirmed.Location = New System.Drawing.Point(4, 204)
        Me.lbConfirmed.Name = "lbConfirmed"
        Me.lbConfirmed.Size = New System.Drawing.Size(542, 20)
        Me.lbConfirmed.TabIndex = 8
        Me.lbConfirmed.Text = "Confirmed"
        Me.lbConfirmed.ToolTip = "The account has already been confirmed in your accounts"
        Me.lbConfirmed.Visible = False
        '
        'lbMobile
        '
        Me.lbMobile.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbMobile.Appearance.Options.UseFont = True
        Me.lbMobile.Location = New System.Drawing.Point(277, 98)
        Me.lbMobile.Name = "lbMobile"
        Me.lbMobile.Size = New System.Drawing.Size(52, 19)
        Me.lbMobile.TabIndex = 7
        Me.lbMobile.Text = "Mobile:"
        '
        'lbContactName
        '
        Me.lbContactName.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbContactName.Appearance.Options.UseFont = True
        Me.lbContactName.Location = New System.Drawing.Point(7, 48)
        Me.lbContactName.Name = "lbContactName"
        Me.lbContactName.Size = New System.Drawing.Size(99, 19)
        Me.lbContactName.TabIndex = 6
        Me.lbContactName.Text = "Contact Name"
        '
        'lbEmail
        '
        Me.lbEmail.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbEmail.Appearance.Options.UseFont = True
        Me.lbEmail.Location = New System.Drawing.Point(277, 123)
        Me.lbEmail.Name = "lbEmail"
        Me.lbEmail.Size = New System.Drawing.Size(45, 19)
        Me.lbEmail.TabIndex = 5
        Me.lbEmail.Text = "Email:"
        '
        'lbPhone
        '
        Me.lbPhone.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbPhone.Appearance.Options.UseFont = True
        Me.lbPhone.Location = New System.Drawing.Point(277, 73)
        Me.lbPhone.Name = "lbPhone"
        Me.lbPhone.Size = New System.Drawing.Size(50, 19)
        Me.lbPhone.TabIndex = 4
        Me.lbPhone.Text = "Phone:"
        '
        'lbAccName
        '
        Me.lbAccName.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbAccName.Appearance.Options.UseFont = True
        Me.lbAccName.ImageOptions.Alignment = System.Drawing.ContentAlignment.BottomLeft
        Me.lbAccName.Location = New System.Drawing.Point(119, 19)
        Me.lbAccName.Name = "lbAccName"
        Me.lbAccName.Size = New System.Drawing.Size(103, 19)
        Me.lbAccName.TabIndex = 3
        Me.lbAccName.Text = "Account Name"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.lbAddress)
        Me.PanelControl1.Location = New System.Drawing.Point(7, 73)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(259, 83)
        Me.PanelControl1.TabIndex = 2
        '
        'lbAddress
        '
        Me.lbAddress.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lbAddress.Appearance.Options.UseFont = True
        Me.lbAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbAddress.Location = New System.Drawing.Point(2, 2)
        Me.lbAddress.Name = "lbAddress"
        Me.lbAddress.Size = New System.Drawing.Size(0, 16)
        Me.lbAddress.TabIndex = 2
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(-57, -9)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(40, 16)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "AccRef"
        '
        'txtAccRef
        '
        Me.txtAccRef.Location = New System.Drawing.Point(7, 16)
        Me.txtAccRef.MenuManager = Me.RibbonControl1
        Me.txtAccRef.Name = "txtAccRef"
        Me.txtAccRef.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.txtAccRef.Properties.Appearance.Options.UseFont = True
        Me.txtAccRef.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txtAccRef.Properties.[ReadOnly] = True
        Me.txtAccRef.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.txtAccRef.Size = New System.Drawing.Size(104, 26)
        Me.txtAccRef.TabIndex = 0
        '
        'PanelControl2
        '
        Me.PanelControl2.Controls.Add(Me.lbInvoiceStatus)
        Me.PanelControl2.Controls.Add(Me.lbInvStatus)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl2.Location = New System.Drawing.Point(5, 487)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(550, 54)
        Me.PanelControl2.TabIndex = 1
        '
        'lbInvoiceStatus
        '
        Me.lbInvoiceStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbInvoiceStatus.Appearance.Options.UseFont = True
        Me.lbInvoiceStatus.Appearance.Options.UseTextOptions = True
        Me.lbInvoiceStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lbInvoiceStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lbInvoiceStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbInvoiceStatus.Location = New System.Drawing.Point(2, 2)
        Me.lbInvoiceStatus.Name = "lbInvoiceStatus"
        Me.lbInvoiceStatus.Size = New System.Drawing.Size(546, 19)
        Me.lbInvoiceStatus.TabIndex = 5
        Me.lbInvoiceStatus.Text = "New Invoice"
        '
        'lbInvStatus
        '
        Me.lbInvStatus.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbInvStatus.Appearance.Options.UseFont = True
        Me.lbInvStatus.Location = New System.Drawing.Point(5, 30)
        Me.lbInvStatus.Name = "lbInvStatus"
        Me.lbInvStatus.Size = New System.Drawing.Size(87, 19)
        Me.lbInvStatus.TabIndex = 4
        Me.lbInvStatus.Text = "New Invoice"
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.SkinName = "The Bezier"
        '
        'progWait
        '
        Me.progWait.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.progWait.Appearance.Options.UseBackColor = True
        Me.progWait.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.progWait.Dock = System.Windows.Forms.DockStyle.Fill
        Me.progWait.Location = New System.Drawing.Point(0, 162)
        Me.progWait.Name = "progWait"
        Me.progWait.Size = New System.Drawing.Size(1269, 576)
        Me.progWait.TabIndex = 11
        Me.progWait.Text = "ProgressPanel1"
        '
        'bwPost
        '
        Me.bwPost.WorkerReportsProgress = True
        '
        'SvgImageCollection1
        '
        Me.SvgImageCollection1.ImageSize = New System.Drawing.Size(32, 32)
        Me.SvgImageCollection1.Add("actions_checkcircled", "image://svgimages/icon builder/actions_checkcircled.svg")
        Me.SvgImageCollection1.Add("about", "image://svgimages/outlook inspired/about.svg")
        Me.SvgImageCollection1.Add("repeatallitemlabelspivottable", "image://svgimages/spreadsheet/repeatallitemlabelspivottable.svg")
        Me.SvgImageCollection1.Add("bo_document", "image://svgimages/business objects/bo_document.svg")
        Me.SvgImageCollection1.Add("bo_dashboard", "image://svgimages/business objects/bo_dashboard.svg")
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1269, 738)
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.RibbonStatusBar1)
        Me.Controls.Add(Me.progWait)
        Me.Controls.Add(Me.RibbonControl1)
        Me.IconOptions.Icon = CType(resources.GetObject("Form1.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Ribbon = Me.RibbonControl1
        Me.StatusBar = Me.RibbonStatusBar1
        Me.Text = "valroLia"
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOptMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpFD.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpFD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpSDs.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpSDs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOpt1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOpt2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboBatches, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtePostingDate.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtePostingDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.colPosted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.colInvalidInv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.colCancelInv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.colWarnText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpSD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl1.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.Panel1.ResumeLayout(False)
        Me.SplitContainerControl1.Panel1.PerformLayout()
        CType(Me.SplitContainerControl1.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.FlyoutPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gbCompanies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCompanies.ResumeLayout(False)
        CType(Me.cboCompanies.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gpInvoice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpInvoice.ResumeLayout(False)
        CType(Me.GridIns, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboVatRates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.txtOrderNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustOrderNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.txtAccRef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        Me.PanelControl2.PerformLayout()
        CType(Me.SvgImageCollection1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
