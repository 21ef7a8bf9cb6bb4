<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmInvoiceSettings
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvoiceSettings))
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.btnDisconnect = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.cboDefPostDate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.txtQbTerms = New DevExpress.XtraEditors.TextEdit()
        Me.lbQbTerms = New DevExpress.XtraEditors.LabelControl()
        Me.chkCombine = New DevExpress.XtraEditors.CheckEdit()
        Me.btnQBConnect = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.cboAccounts = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.chkStartMax = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDirectX = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.cboDIP = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.prog = New DevExpress.XtraWaitForm.ProgressPanel()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.cboDefPostDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQbTerms.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCombine.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboAccounts.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.chkStartMax.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDirectX.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboDIP.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.btnCancel)
        Me.PanelControl1.Controls.Add(Me.btnOK)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(4, 343)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(772, 68)
        Me.PanelControl1.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.btnCancel.Appearance.Options.UseFont = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnCancel.Location = New System.Drawing.Point(12, 14)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(94, 42)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.btnOK.Appearance.Options.UseFont = True
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(666, 14)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(94, 42)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'PanelControl2
        '
        Me.PanelControl2.Controls.Add(Me.btnDisconnect)
        Me.PanelControl2.Controls.Add(Me.LabelControl3)
        Me.PanelControl2.Controls.Add(Me.cboDefPostDate)
        Me.PanelControl2.Controls.Add(Me.txtQbTerms)
        Me.PanelControl2.Controls.Add(Me.lbQbTerms)
        Me.PanelControl2.Controls.Add(Me.chkCombine)
        Me.PanelControl2.Controls.Add(Me.btnQBConnect)
        Me.PanelControl2.Controls.Add(Me.LabelControl1)
        Me.PanelControl2.Controls.Add(Me.cboAccounts)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl2.Location = New System.Drawing.Point(4, 4)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(599, 139)
        Me.PanelControl2.TabIndex = 1
        '
        'btnDisconnect
        '
        Me.btnDisconnect.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.btnDisconnect.Appearance.Options.UseFont = True
        Me.btnDisconnect.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.btnDisconnect.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.btnDisconnect.Location = New System.Drawing.Point(316, 27)
        Me.btnDisconnect.Name = "btnDisconnect"
        Me.btnDisconnect.Size = New System.Drawing.Size(319, 37)
        Me.btnDisconnect.TabIndex = 9
        Me.btnDisconnect.Text = "Disconnect from QuickBooks"
        Me.btnDisconnect.ToolTip = "Disconnect from  your QuickBooks Online"
        Me.btnDisconnect.Visible = False
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(236, 74)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(144, 19)
        Me.LabelControl3.TabIndex = 8
        Me.LabelControl3.Text = "Default Posting Date"
        '
        'cboDefPostDate
        '
        Me.cboDefPostDate.Location = New System.Drawing.Point(236, 97)
        Me.cboDefPostDate.Name = "cboDefPostDate"
        Me.cboDefPostDate.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cboDefPostDate.Properties.Appearance.Options.UseFont = True
        Me.cboDefPostDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboDefPostDate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboDefPostDate.Size = New System.Drawing.Size(298, 26)
        Me.cboDefPostDate.TabIndex = 7
        '
        'txtQbTerms
        '
        Me.txtQbTerms.EditValue = "Net 30"
        Me.txtQbTerms.Location = New System.Drawing.Point(130, 97)
        Me.txtQbTerms.Name = "txtQbTerms"
        Me.txtQbTerms.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.txtQbTerms.Properties.Appearance.Options.UseFont = True
        Me.txtQbTerms.Properties.NullText = "Net 30"
        Me.txtQbTerms.Size = New System.Drawing.Size(100, 26)
        Me.txtQbTerms.TabIndex = 6
        Me.txtQbTerms.ToolTip = "The invoice terms - the name of the terms in QuickBooks or Sage  e.g. Net 30 "
        '
        'lbQbTerms
        '
        Me.lbQbTerms.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbQbTerms.Appearance.Options.UseFont = True
        Me.lbQbTerms.Location = New System.Drawing.Point(13, 100)
        Me.lbQbTerms.Name = "lbQbTerms"
        Me.lbQbTerms.Size = New System.Drawing.Size(101, 19)
        Me.lbQbTerms.TabIndex = 5
        Me.lbQbTerms.Text = "Invoice Terms"
        '
        'chkCombine
        '
        Me.chkCombine.Location = New System.Drawing.Point(12, 70)
        Me.chkCombine.Name = "chkCombine"
        Me.chkCombine.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.chkCombine.Properties.Appearance.Options.UseFont = True
        Me.chkCombine.Properties.Caption = "Combine Lines"
        Me.chkCombine.Size = New System.Drawing.Size(167, 23)
        Me.chkCombine.TabIndex = 4
        Me.chkCombine.ToolTip = "Combine invoice positive and negative invoice line, if total positive create invo" &
    "ice, negative create credit note"
        '
        'btnQBConnect
        '
        Me.btnQBConnect.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.btnQBConnect.Appearance.Options.UseFont = True
        Me.btnQBConnect.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        Me.btnQBConnect.ImageOptions.SvgImage = CType(resources.GetObject("btnQBConnect.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnQBConnect.Location = New System.Drawing.Point(316, 17)
        Me.btnQBConnect.Name = "btnQBConnect"
        Me.btnQBConnect.Size = New System.Drawing.Size(236, 51)
        Me.btnQBConnect.TabIndex = 3
        Me.btnQBConnect.ToolTip = "Connect to your QuickBooks Online"
        Me.btnQBConnect.Visible = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(12, 12)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(148, 19)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "Accounts Application"
        '
        'cboAccounts
        '
        Me.cboAccounts.Location = New System.Drawing.Point(12, 37)
        Me.cboAccounts.Name = "cboAccounts"
        Me.cboAccounts.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cboAccounts.Properties.Appearance.Options.UseFont = True
        Me.cboAccounts.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboAccounts.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboAccounts.Size = New System.Drawing.Size(298, 26)
        Me.cboAccounts.TabIndex = 0
        '
        'Grid
        '
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.Location = New System.Drawing.Point(4, 143)
        Me.Grid.MainView = Me.GridView1
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(599, 49)
        Me.Grid.TabIndex = 2
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2, Me.GridColumn3, Me.GridColumn4, Me.GridColumn5, Me.GridColumn6})
        Me.GridView1.GridControl = Me.Grid
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "Name"
        Me.GridColumn1.FieldName = "CompanyName"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "InvoiceCounter"
        Me.GridColumn2.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.GridColumn2.FieldName = "InvCounter"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "Credit Counter"
        Me.GridColumn3.FieldName = "CredCounter"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 2
        '
        'GridColumn4
        '
        Me.GridColumn4.Caption = "Batch Counter"
        Me.GridColumn4.FieldName = "BatchCounter"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 3
        '
        'GridColumn5
        '
        Me.GridColumn5.Caption = "Company Path"
        Me.GridColumn5.FieldName = "CompanyPath"
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 4
        '
        'GridColumn6
        '
        Me.GridColumn6.Caption = "DescMode"
        Me.GridColumn6.FieldName = "DescMode"
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 5
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(165, 4)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(609, 225)
        Me.XtraTabControl1.TabIndex = 3
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.Grid)
        Me.XtraTabPage1.Controls.Add(Me.PanelControl2)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.XtraTabPage1.Size = New System.Drawing.Size(607, 196)
        Me.XtraTabPage1.Text = "Invoicing"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.chkStartMax)
        Me.XtraTabPage2.Controls.Add(Me.chkDirectX)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl2)
        Me.XtraTabPage2.Controls.Add(Me.cboDIP)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(607, 200)
        Me.XtraTabPage2.Text = "valroLia"
        '
        'chkStartMax
        '
        Me.chkStartMax.Location = New System.Drawing.Point(315, 39)
        Me.chkStartMax.Name = "chkStartMax"
        Me.chkStartMax.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.chkStartMax.Properties.Appearance.Options.UseFont = True
        Me.chkStartMax.Properties.Caption = "Start Maximised"
        Me.chkStartMax.Size = New System.Drawing.Size(167, 23)
        Me.chkStartMax.TabIndex = 5
        Me.chkStartMax.ToolTip = "Maximise the window on start"
        '
        'chkDirectX
        '
        Me.chkDirectX.Location = New System.Drawing.Point(11, 70)
        Me.chkDirectX.Name = "chkDirectX"
        Me.chkDirectX.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.chkDirectX.Properties.Appearance.Options.UseFont = True
        Me.chkDirectX.Properties.Caption = "Use Direct X"
        Me.chkDirectX.Size = New System.Drawing.Size(167, 23)
        Me.chkDirectX.TabIndex = 4
        Me.chkDirectX.ToolTip = "Improves graphics performance if your machine supports it"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(11, 13)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(69, 19)
        Me.LabelControl2.TabIndex = 3
        Me.LabelControl2.Text = "DPI Mode"
        '
        'cboDIP
        '
        Me.cboDIP.Location = New System.Drawing.Point(11, 38)
        Me.cboDIP.Name = "cboDIP"
        Me.cboDIP.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cboDIP.Properties.Appearance.Options.UseFont = True
        Me.cboDIP.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboDIP.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboDIP.Size = New System.Drawing.Size(298, 26)
        Me.cboDIP.TabIndex = 2
        '
        'prog
        '
        Me.prog.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.prog.Appearance.Options.UseBackColor = True
        Me.prog.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.prog.Location = New System.Drawing.Point(73, 257)
        Me.prog.Name = "prog"
        Me.prog.Size = New System.Drawing.Size(246, 66)
        Me.prog.TabIndex = 4
        Me.prog.Text = "ProgressPanel1"
        '
        'frmInvoiceSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(780, 415)
        Me.Controls.Add(Me.prog)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.IconOptions.Icon = CType(resources.GetObject("frmInvoiceSettings.IconOptions.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInvoiceSettings"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Accounts Settings"
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        Me.PanelControl2.PerformLayout()
        CType(Me.cboDefPostDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQbTerms.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCombine.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboAccounts.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        CType(Me.chkStartMax.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDirectX.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboDIP.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboAccounts As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnQBConnect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents chkCombine As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtQbTerms As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lbQbTerms As DevExpress.XtraEditors.LabelControl
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents chkDirectX As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboDIP As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents chkStartMax As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboDefPostDate As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents btnDisconnect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents prog As DevExpress.XtraWaitForm.ProgressPanel
End Class
