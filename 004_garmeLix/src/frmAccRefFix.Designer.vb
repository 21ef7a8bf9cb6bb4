<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccRefFix
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccRefFix))
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.btnUpdateRequests = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAutoMatch = New DevExpress.XtraBars.BarButtonItem()
        Me.beCustSrch = New DevExpress.XtraBars.BarEditItem()
        Me.custSrch = New DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit()
        Me.RepositoryItemSearchLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn13 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn14 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.btnAddCustomer = New DevExpress.XtraBars.BarButtonItem()
        Me.btnAddCompany = New DevExpress.XtraBars.BarButtonItem()
        Me.becboCompany = New DevExpress.XtraBars.BarEditItem()
        Me.cboCompanies = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.cboCompany = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.btnDone = New DevExpress.XtraEditors.SimpleButton()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn19 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn21 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cboVatRates = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.GridColumn15 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn16 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn17 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn18 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cboGridCompanies = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.custSrch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboCompanies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboCompany, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboVatRates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboGridCompanies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'RibbonControl
        Me.RibbonControl.ApplicationButtonText = "CTX"
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.RibbonControl.SearchEditItem, Me.btnUpdateRequests, Me.btnAutoMatch, Me.beCustSrch, Me.btnAddCustomer, Me.btnAddCompany, Me.becboCompany})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 10
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.custSrch, Me.cboCompany, Me.cboCompanies})
        Me.RibbonControl.ShowToolbarCustomizeItem = False
        Me.RibbonControl.Size = New System.Drawing.Size(892, 147)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        'btnUpdateRequests
        Me.btnUpdateRequests.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        Me.btnUpdateRequests.Caption = "Update Requests"
        Me.btnUpdateRequests.Hint = "Update the requests that the invoices are based on with the assigned account ref"
        Me.btnUpdateRequests.Id = 1
        Me.btnUpdateRequests.ImageOptions.Image = CType(resources.GetObject("btnUpdateRequests.ImageOptions.Image"), System.Drawing.Image)
        Me.btnUpdateRequests.Name = "btnUpdateRequests"
        Me.btnUpdateRequests.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'btnAutoMatch
        Me.btnAutoMatch.Caption = "Auto Match"
        Me.btnAutoMatch.Hint = "valroLia will attempt to match as many of the invoices to customers as posiblle" & _
    ""
        Me.btnAutoMatch.Id = 3
        Me.btnAutoMatch.ImageOptions.Image = CType(resources.GetObject("btnAutoMatch.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAutoMatch.Name = "btnAutoMatch"
        Me.btnAutoMatch.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'beCustSrch
        Me.beCustSrch.Caption = "Find Customer"
        Me.beCustSrch.Edit = Me.custSrch
        Me.beCustSrch.EditWidth = 200
        Me.beCustSrch.Hint = "Search for existing customers"
        Me.beCustSrch.Id = 5
        Me.beCustSrch.Name = "beCustSrch"
        Me.beCustSrch.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'custSrch
        Me.custSrch.AutoHeight = False
        Me.custSrch.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.custSrch.DisplayMember = "AccName"
        Me.custSrch.KeyMember = "AccRef"
        Me.custSrch.Name = "custSrch"
        Me.custSrch.NullText = ""
        Me.custSrch.PopupView = Me.RepositoryItemSearchLookUpEdit1View
        Me.custSrch.ShowFooter = False
        'RepositoryItemSearchLookUpEdit1View
        Me.RepositoryItemSearchLookUpEdit1View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn13, Me.GridColumn14})
        Me.RepositoryItemSearchLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.RepositoryItemSearchLookUpEdit1View.Name = "RepositoryItemSearchLookUpEdit1View"
        Me.RepositoryItemSearchLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RepositoryItemSearchLookUpEdit1View.OptionsView.ShowGroupPanel = False
        Me.RepositoryItemSearchLookUpEdit1View.PreviewFieldName = "AccName"
        Me.RepositoryItemSearchLookUpEdit1View.ViewCaption = "Customers"
        'GridColumn13
        Me.GridColumn13.Caption = "AccRef"
        Me.GridColumn13.FieldName = "AccRef"
        Me.GridColumn13.Name = "GridColumn13"
        Me.GridColumn13.OptionsColumn.AllowEdit = False
        Me.GridColumn13.OptionsColumn.ReadOnly = True
        Me.GridColumn13.Visible = True
        Me.GridColumn13.VisibleIndex = 0
        'GridColumn14
        Me.GridColumn14.Caption = "Name"
        Me.GridColumn14.FieldName = "AccName"
        Me.GridColumn14.Name = "GridColumn14"
        Me.GridColumn14.OptionsColumn.AllowEdit = False
        Me.GridColumn14.OptionsColumn.ReadOnly = True
        Me.GridColumn14.Visible = True
        Me.GridColumn14.VisibleIndex = 1
        'btnAddCustomer
        Me.btnAddCustomer.Caption = "Add Customer"
        Me.btnAddCustomer.Hint = "Adds the selected customer to the selected invoices"
        Me.btnAddCustomer.Id = 6
        Me.btnAddCustomer.ImageOptions.Image = CType(resources.GetObject("btnAddCustomer.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAddCustomer.Name = "btnAddCustomer"
        Me.btnAddCustomer.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'btnAddCompany
        Me.btnAddCompany.Caption = "Assign Company"
        Me.btnAddCompany.Id = 7
        Me.btnAddCompany.ImageOptions.Image = CType(resources.GetObject("btnAddCompany.ImageOptions.Image"), System.Drawing.Image)
        Me.btnAddCompany.Name = "btnAddCompany"
        Me.btnAddCompany.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'becboCompany
        Me.becboCompany.Caption = "Company"
        Me.becboCompany.Edit = Me.cboCompanies
        Me.becboCompany.EditWidth = 200
        Me.becboCompany.Hint = "Select the company to allocate"
        Me.becboCompany.Id = 9
        Me.becboCompany.Name = "becboCompany"
        'cboCompanies
        Me.cboCompanies.AutoHeight = False
        Me.cboCompanies.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboCompanies.Name = "cboCompanies"
        Me.cboCompanies.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        'RibbonPage1
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup2, Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Missing Account Refs"
        'RibbonPageGroup2
        Me.RibbonPageGroup2.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonPageGroup2.ItemLinks.Add(Me.beCustSrch)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.btnAddCustomer)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Assign Account Refs"
        'RibbonPageGroup1
        Me.RibbonPageGroup1.ItemLinks.Add(Me.becboCompany)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnAddCompany)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Assign Company"
        'cboCompany
        Me.cboCompany.AutoHeight = False
        Me.cboCompany.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboCompany.Name = "cboCompany"
        Me.cboCompany.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        'RibbonStatusBar
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 472)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(892, 25)
        'PanelControl1
        Me.PanelControl1.Controls.Add(Me.btnDone)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 497)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Padding = New System.Windows.Forms.Padding(5)
        Me.PanelControl1.Size = New System.Drawing.Size(892, 50)
        Me.PanelControl1.TabIndex = 5
        'btnDone
        Me.btnDone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDone.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.btnDone.Appearance.Options.UseFont = True
        Me.btnDone.Location = New System.Drawing.Point(791, 12)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(91, 28)
        Me.btnDone.TabIndex = 0
        Me.btnDone.Text = "Done"
        'Grid
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.Location = New System.Drawing.Point(0, 147)
        Me.Grid.MainView = Me.GridView3
        Me.Grid.Name = "Grid"
        Me.Grid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cboVatRates, Me.cboGridCompanies})
        Me.Grid.Size = New System.Drawing.Size(892, 325)
        Me.Grid.TabIndex = 7
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView3})
        'GridView3
        Me.GridView3.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn4, Me.GridColumn3, Me.GridColumn19, Me.GridColumn1, Me.GridColumn2, Me.GridColumn21, Me.GridColumn15, Me.GridColumn16, Me.GridColumn17, Me.GridColumn18})
        Me.GridView3.GridControl = Me.Grid
        Me.GridView3.Name = "GridView3"
        Me.GridView3.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView3.OptionsBehavior.Editable = False
        Me.GridView3.OptionsBehavior.EditingMode = DevExpress.XtraGrid.Views.Grid.GridEditingMode.Inplace
        Me.GridView3.OptionsCustomization.AllowFilter = False
        Me.GridView3.OptionsMenu.EnableFooterMenu = False
        Me.GridView3.OptionsSelection.MultiSelect = True
        Me.GridView3.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
        Me.GridView3.OptionsView.ShowGroupPanel = False
        'GridColumn4
        Me.GridColumn4.Caption = "Company"
        Me.GridColumn4.FieldName = "CompanyName"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 0
        'GridColumn3
        Me.GridColumn3.Caption = "AccRef"
        Me.GridColumn3.FieldName = "AccRef"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.OptionsColumn.AllowEdit = False
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 1
        'GridColumn19
        Me.GridColumn19.Caption = "Customer"
        Me.GridColumn19.FieldName = "CustName"
        Me.GridColumn19.Name = "GridColumn19"
        Me.GridColumn19.OptionsColumn.AllowEdit = False
        Me.GridColumn19.Visible = True
        Me.GridColumn19.VisibleIndex = 2
        'GridColumn1
        Me.GridColumn1.Caption = "Detail"
        Me.GridColumn1.FieldName = "Details"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.OptionsColumn.AllowEdit = False
        Me.GridColumn1.OptionsColumn.ReadOnly = True
        Me.GridColumn1.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "Details", "{0} Lines")})
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 3
        'GridColumn2
        Me.GridColumn2.Caption = "Net"
        Me.GridColumn2.DisplayFormat.FormatString = "c"
        Me.GridColumn2.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn2.FieldName = "Net"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.OptionsColumn.AllowEdit = False
        Me.GridColumn2.OptionsColumn.ReadOnly = True
        Me.GridColumn2.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "Net", "Total={0:c}")})
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 4
        'GridColumn21
        Me.GridColumn21.Caption = "Rate"
        Me.GridColumn21.ColumnEdit = Me.cboVatRates
        Me.GridColumn21.FieldName = "VATRate"
        Me.GridColumn21.Name = "GridColumn21"
        Me.GridColumn21.OptionsColumn.AllowEdit = False
        Me.GridColumn21.OptionsColumn.ReadOnly = True
        Me.GridColumn21.Visible = True
        Me.GridColumn21.VisibleIndex = 5
        'cboVatRates
        Me.cboVatRates.AutoHeight = False
        Me.cboVatRates.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboVatRates.Name = "cboVatRates"
        Me.cboVatRates.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cboVatRates.UseCtrlScroll = False
        'GridColumn15
        Me.GridColumn15.Caption = "VAT"
        Me.GridColumn15.DisplayFormat.FormatString = "c"
        Me.GridColumn15.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn15.FieldName = "VAT"
        Me.GridColumn15.Name = "GridColumn15"
        Me.GridColumn15.OptionsColumn.AllowEdit = False
        Me.GridColumn15.OptionsColumn.ReadOnly = True
        Me.GridColumn15.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "VAT", "Total={0:c}")})
        Me.GridColumn15.Visible = True
        Me.GridColumn15.VisibleIndex = 6
        'GridColumn16
        Me.GridColumn16.Caption = "Gross"
        Me.GridColumn16.DisplayFormat.FormatString = "c"
        Me.GridColumn16.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn16.FieldName = "Gross"
        Me.GridColumn16.Name = "GridColumn16"
        Me.GridColumn16.OptionsColumn.AllowEdit = False
        Me.GridColumn16.OptionsColumn.ReadOnly = True
        Me.GridColumn16.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "Gross", "Total={0:c}")})
        Me.GridColumn16.Visible = True
        Me.GridColumn16.VisibleIndex = 7
        'GridColumn17
        Me.GridColumn17.Caption = "Nominal"
        Me.GridColumn17.FieldName = "Nominal"
        Me.GridColumn17.Name = "GridColumn17"
        Me.GridColumn17.OptionsColumn.AllowEdit = False
        Me.GridColumn17.OptionsColumn.ReadOnly = True
        Me.GridColumn17.Visible = True
        Me.GridColumn17.VisibleIndex = 8
        'GridColumn18
        Me.GridColumn18.Caption = "Dept"
        Me.GridColumn18.FieldName = "Department"
        Me.GridColumn18.Name = "GridColumn18"
        Me.GridColumn18.OptionsColumn.AllowEdit = False
        Me.GridColumn18.OptionsColumn.ReadOnly = True
        Me.GridColumn18.Visible = True
        Me.GridColumn18.VisibleIndex = 9
        'cboGridCompanies
        Me.cboGridCompanies.AutoHeight = False
        Me.cboGridCompanies.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboGridCompanies.Name = "cboGridCompanies"
        'frmAccRefFix
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(892, 547)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.RibbonControl)
        Me.IconOptions.Icon = CType(resources.GetObject("frmAccRefFix.IconOptions.Icon"), System.Drawing.Icon)
        Me.IconOptions.ShowIcon = False
        Me.Name = "frmAccRefFix"
        Me.Ribbon = Me.RibbonControl
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "Fix Missing Account Refs"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.custSrch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboCompanies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboCompany, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboVatRates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboGridCompanies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents btnUpdateRequests As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnAutoMatch As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents beCustSrch As DevExpress.XtraBars.BarEditItem
    Friend WithEvents custSrch As DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit
    Friend WithEvents RepositoryItemSearchLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn13 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn14 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnAddCustomer As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnDone As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView3 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn21 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cboVatRates As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GridColumn15 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn16 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn17 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn18 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn19 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnAddCompany As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents becboCompany As DevExpress.XtraBars.BarEditItem
    Friend WithEvents cboCompanies As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents cboCompany As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cboGridCompanies As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
End Class
