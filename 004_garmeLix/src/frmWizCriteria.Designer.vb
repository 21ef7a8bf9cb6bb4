<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizCriteria
    Inherits DevExpress.XtraEditors.XtraForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizCriteria))
        Me.WizardControl1 = New DevExpress.XtraWizard.WizardControl()
        Me.WelcomeWizardPage1 = New DevExpress.XtraWizard.WelcomeWizardPage()
        Me.cboReports = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CompletionWizardPage1 = New DevExpress.XtraWizard.CompletionWizardPage()
        Me.lbFin = New DevExpress.XtraEditors.LabelControl()
        Me.WizardPage2 = New DevExpress.XtraWizard.WizardPage()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.bedtpFD = New DevExpress.XtraEditors.DateEdit()
        Me.lbFD = New DevExpress.XtraEditors.LabelControl()
        Me.bedtpSD = New DevExpress.XtraEditors.DateEdit()
        Me.lbSD = New DevExpress.XtraEditors.LabelControl()
        Me.WizardPage3 = New DevExpress.XtraWizard.WizardPage()
        Me.pan3 = New DevExpress.XtraEditors.PanelControl()
        Me.beTxtOpt = New DevExpress.XtraEditors.TextEdit()
        Me.lbTxt = New DevExpress.XtraEditors.LabelControl()
        Me.pan2 = New DevExpress.XtraEditors.PanelControl()
        Me.becboOpt2 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lbOpt2 = New DevExpress.XtraEditors.LabelControl()
        Me.pan1 = New DevExpress.XtraEditors.PanelControl()
        Me.becboOpt1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lbOpt1 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardControl1.SuspendLayout()
        Me.WelcomeWizardPage1.SuspendLayout()
        CType(Me.cboReports.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CompletionWizardPage1.SuspendLayout()
        Me.WizardPage2.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.bedtpFD.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bedtpFD.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bedtpSD.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bedtpSD.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardPage3.SuspendLayout()
        CType(Me.pan3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pan3.SuspendLayout()
        CType(Me.beTxtOpt.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pan2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pan2.SuspendLayout()
        CType(Me.becboOpt2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pan1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pan1.SuspendLayout()
        CType(Me.becboOpt1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.Controls.Add(Me.WelcomeWizardPage1)
        Me.WizardControl1.Controls.Add(Me.CompletionWizardPage1)
        Me.WizardControl1.Controls.Add(Me.WizardPage2)
        Me.WizardControl1.Controls.Add(Me.WizardPage3)
        Me.WizardControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.WelcomeWizardPage1, Me.WizardPage2, Me.WizardPage3, Me.CompletionWizardPage1})
        Me.WizardControl1.Size = New System.Drawing.Size(681, 365)
        Me.WizardControl1.Text = "ctXtra Reports"
        Me.WizardControl1.WizardStyle = DevExpress.XtraWizard.WizardStyle.WizardAero
        '
        'WelcomeWizardPage1
        '
        Me.WelcomeWizardPage1.Controls.Add(Me.cboReports)
        Me.WelcomeWizardPage1.Name = "WelcomeWizardPage1"
        Me.WelcomeWizardPage1.Size = New System.Drawing.Size(621, 198)
        Me.WelcomeWizardPage1.Text = "Select the report you wish to run"
        '
        'cboReports
        '
        Me.cboReports.Dock = System.Windows.Forms.DockStyle.Top
        Me.cboReports.Location = New System.Drawing.Point(0, 0)
        Me.cboReports.Name = "cboReports"
        Me.cboReports.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.cboReports.Properties.Appearance.Options.UseFont = True
        Me.cboReports.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.cboReports.Properties.AppearanceDropDown.Options.UseFont = True
        Me.cboReports.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboReports.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cboReports.Size = New System.Drawing.Size(621, 30)
        Me.cboReports.TabIndex = 0
        Me.cboReports.ToolTip = "Select the report you wish to run"
        '
        'CompletionWizardPage1
        '
        Me.CompletionWizardPage1.Controls.Add(Me.lbFin)
        Me.CompletionWizardPage1.Name = "CompletionWizardPage1"
        Me.CompletionWizardPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.CompletionWizardPage1.Size = New System.Drawing.Size(621, 198)
        Me.CompletionWizardPage1.Text = "Your selection"
        '
        'lbFin
        '
        Me.lbFin.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbFin.Appearance.Options.UseFont = True
        Me.lbFin.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbFin.Location = New System.Drawing.Point(4, 4)
        Me.lbFin.Name = "lbFin"
        Me.lbFin.Size = New System.Drawing.Size(119, 19)
        Me.lbFin.TabIndex = 2
        Me.lbFin.Text = "Nothing Selected"
        '
        'WizardPage2
        '
        Me.WizardPage2.Controls.Add(Me.PanelControl1)
        Me.WizardPage2.Name = "WizardPage2"
        Me.WizardPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.WizardPage2.Size = New System.Drawing.Size(621, 198)
        Me.WizardPage2.Text = "Select Dates"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.bedtpFD)
        Me.PanelControl1.Controls.Add(Me.lbFD)
        Me.PanelControl1.Controls.Add(Me.bedtpSD)
        Me.PanelControl1.Controls.Add(Me.lbSD)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(4, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(613, 190)
        Me.PanelControl1.TabIndex = 4
        '
        'bedtpFD
        '
        Me.bedtpFD.Dock = System.Windows.Forms.DockStyle.Top
        Me.bedtpFD.EditValue = Nothing
        Me.bedtpFD.Location = New System.Drawing.Point(2, 70)
        Me.bedtpFD.Name = "bedtpFD"
        Me.bedtpFD.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.bedtpFD.Properties.Appearance.Options.UseFont = True
        Me.bedtpFD.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.bedtpFD.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.bedtpFD.Size = New System.Drawing.Size(609, 30)
        Me.bedtpFD.TabIndex = 4
        '
        'lbFD
        '
        Me.lbFD.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbFD.Appearance.Options.UseFont = True
        Me.lbFD.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbFD.Location = New System.Drawing.Point(2, 51)
        Me.lbFD.Name = "lbFD"
        Me.lbFD.Size = New System.Drawing.Size(78, 19)
        Me.lbFD.TabIndex = 5
        Me.lbFD.Text = "Finish Date"
        '
        'bedtpSD
        '
        Me.bedtpSD.Dock = System.Windows.Forms.DockStyle.Top
        Me.bedtpSD.EditValue = Nothing
        Me.bedtpSD.Location = New System.Drawing.Point(2, 21)
        Me.bedtpSD.Name = "bedtpSD"
        Me.bedtpSD.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.bedtpSD.Properties.Appearance.Options.UseFont = True
        Me.bedtpSD.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.bedtpSD.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.bedtpSD.Size = New System.Drawing.Size(609, 30)
        Me.bedtpSD.TabIndex = 6
        '
        'lbSD
        '
        Me.lbSD.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbSD.Appearance.Options.UseFont = True
        Me.lbSD.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbSD.Location = New System.Drawing.Point(2, 2)
        Me.lbSD.Name = "lbSD"
        Me.lbSD.Size = New System.Drawing.Size(70, 19)
        Me.lbSD.TabIndex = 7
        Me.lbSD.Text = "Start Date"
        '
        'WizardPage3
        '
        Me.WizardPage3.Controls.Add(Me.pan3)
        Me.WizardPage3.Controls.Add(Me.pan2)
        Me.WizardPage3.Controls.Add(Me.pan1)
        Me.WizardPage3.Name = "WizardPage3"
        Me.WizardPage3.Padding = New System.Windows.Forms.Padding(4)
        Me.WizardPage3.Size = New System.Drawing.Size(621, 198)
        Me.WizardPage3.Text = "Select Options"
        '
        'pan3
        '
        Me.pan3.Controls.Add(Me.beTxtOpt)
        Me.pan3.Controls.Add(Me.lbTxt)
        Me.pan3.Dock = System.Windows.Forms.DockStyle.Top
        Me.pan3.Location = New System.Drawing.Point(4, 132)
        Me.pan3.Name = "pan3"
        Me.pan3.Padding = New System.Windows.Forms.Padding(2)
        Me.pan3.Size = New System.Drawing.Size(613, 60)
        Me.pan3.TabIndex = 10
        '
        'beTxtOpt
        '
        Me.beTxtOpt.Dock = System.Windows.Forms.DockStyle.Top
        Me.beTxtOpt.Location = New System.Drawing.Point(4, 23)
        Me.beTxtOpt.Name = "beTxtOpt"
        Me.beTxtOpt.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.beTxtOpt.Properties.Appearance.Options.UseFont = True
        Me.beTxtOpt.Size = New System.Drawing.Size(605, 30)
        Me.beTxtOpt.TabIndex = 7
        '
        'lbTxt
        '
        Me.lbTxt.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbTxt.Appearance.Options.UseFont = True
        Me.lbTxt.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbTxt.Location = New System.Drawing.Point(4, 4)
        Me.lbTxt.Name = "lbTxt"
        Me.lbTxt.Size = New System.Drawing.Size(84, 19)
        Me.lbTxt.TabIndex = 6
        Me.lbTxt.Text = "Text Option"
        '
        'pan2
        '
        Me.pan2.Controls.Add(Me.becboOpt2)
        Me.pan2.Controls.Add(Me.lbOpt2)
        Me.pan2.Dock = System.Windows.Forms.DockStyle.Top
        Me.pan2.Location = New System.Drawing.Point(4, 66)
        Me.pan2.Name = "pan2"
        Me.pan2.Size = New System.Drawing.Size(613, 66)
        Me.pan2.TabIndex = 9
        '
        'becboOpt2
        '
        Me.becboOpt2.Dock = System.Windows.Forms.DockStyle.Top
        Me.becboOpt2.Location = New System.Drawing.Point(2, 25)
        Me.becboOpt2.Name = "becboOpt2"
        Me.becboOpt2.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.becboOpt2.Properties.Appearance.Options.UseFont = True
        Me.becboOpt2.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.becboOpt2.Properties.AppearanceDropDown.Options.UseFont = True
        Me.becboOpt2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.becboOpt2.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.becboOpt2.Size = New System.Drawing.Size(609, 30)
        Me.becboOpt2.TabIndex = 5
        '
        'lbOpt2
        '
        Me.lbOpt2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbOpt2.Appearance.Options.UseFont = True
        Me.lbOpt2.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbOpt2.Location = New System.Drawing.Point(2, 2)
        Me.lbOpt2.Name = "lbOpt2"
        Me.lbOpt2.Padding = New System.Windows.Forms.Padding(2)
        Me.lbOpt2.Size = New System.Drawing.Size(61, 23)
        Me.lbOpt2.TabIndex = 4
        Me.lbOpt2.Text = "Option2"
        '
        'pan1
        '
        Me.pan1.Controls.Add(Me.becboOpt1)
        Me.pan1.Controls.Add(Me.lbOpt1)
        Me.pan1.Dock = System.Windows.Forms.DockStyle.Top
        Me.pan1.Location = New System.Drawing.Point(4, 4)
        Me.pan1.Name = "pan1"
        Me.pan1.Padding = New System.Windows.Forms.Padding(2)
        Me.pan1.Size = New System.Drawing.Size(613, 62)
        Me.pan1.TabIndex = 8
        '
        'becboOpt1
        '
        Me.becboOpt1.Dock = System.Windows.Forms.DockStyle.Top
        Me.becboOpt1.Location = New System.Drawing.Point(4, 23)
        Me.becboOpt1.Name = "becboOpt1"
        Me.becboOpt1.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.becboOpt1.Properties.Appearance.Options.UseFont = True
        Me.becboOpt1.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.becboOpt1.Properties.AppearanceDropDown.Options.UseFont = True
        Me.becboOpt1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.becboOpt1.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.becboOpt1.Size = New System.Drawing.Size(605, 30)
        Me.becboOpt1.TabIndex = 3
        '
        'lbOpt1
        '
        Me.lbOpt1.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.lbOpt1.Appearance.Options.UseFont = True
        Me.lbOpt1.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbOpt1.Location = New System.Drawing.Point(4, 4)
        Me.lbOpt1.Name = "lbOpt1"
        Me.lbOpt1.Size = New System.Drawing.Size(57, 19)
        Me.lbOpt1.TabIndex = 2
        Me.lbOpt1.Text = "Option1"
        '
        'frmWizCriteria
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 365)
        Me.Controls.Add(Me.WizardControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Icon = CType(resources.GetObject("frmWizCriteria.IconOptions.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWizCriteria"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ctXtra Reports"
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardControl1.ResumeLayout(False)
        Me.WelcomeWizardPage1.ResumeLayout(False)
        CType(Me.cboReports.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CompletionWizardPage1.ResumeLayout(False)
        Me.CompletionWizardPage1.PerformLayout()
        Me.WizardPage2.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.bedtpFD.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bedtpFD.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bedtpSD.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bedtpSD.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardPage3.ResumeLayout(False)
        CType(Me.pan3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pan3.ResumeLayout(False)
        Me.pan3.PerformLayout()
        CType(Me.beTxtOpt.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pan2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pan2.ResumeLayout(False)
        Me.pan2.PerformLayout()
        CType(Me.becboOpt2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pan1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pan1.ResumeLayout(False)
        Me.pan1.PerformLayout()
        CType(Me.becboOpt1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl1 As DevExpress.XtraWizard.WizardControl
    Friend WithEvents WelcomeWizardPage1 As DevExpress.XtraWizard.WelcomeWizardPage
    Friend WithEvents CompletionWizardPage1 As DevExpress.XtraWizard.CompletionWizardPage
    Friend WithEvents cboReports As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WizardPage2 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents WizardPage3 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents lbFin As DevExpress.XtraEditors.LabelControl
    Friend WithEvents becboOpt1 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lbOpt1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents becboOpt2 As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lbOpt2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lbTxt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents beTxtOpt As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents bedtpFD As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lbFD As DevExpress.XtraEditors.LabelControl
    Friend WithEvents bedtpSD As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lbSD As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pan3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pan2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pan1 As DevExpress.XtraEditors.PanelControl
End Class
