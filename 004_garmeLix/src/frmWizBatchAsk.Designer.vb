<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizBatchAsk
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
        WizardControl1 = New DevExpress.XtraWizard.WizardControl()
        WelcomeWizardPage1 = New DevExpress.XtraWizard.WelcomeWizardPage()
        RadioGroup1 = New DevExpress.XtraEditors.RadioGroup()
        WizardPage1 = New DevExpress.XtraWizard.WizardPage()
        CompletionWizardPage1 = New DevExpress.XtraWizard.CompletionWizardPage()
        cboBtches = New DevExpress.XtraEditors.CheckedListBoxControl()
        lbConfirm = New DevExpress.XtraEditors.LabelControl()
        CType(WizardControl1, ComponentModel.ISupportInitialize).BeginInit()
        WizardControl1.SuspendLayout()
        WelcomeWizardPage1.SuspendLayout()
        CType(RadioGroup1.Properties, ComponentModel.ISupportInitialize).BeginInit()
        WizardPage1.SuspendLayout()
        CompletionWizardPage1.SuspendLayout()
        CType(cboBtches, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' WizardControl1
        ' 
        WizardControl1.Controls.Add(WelcomeWizardPage1)
        WizardControl1.Controls.Add(WizardPage1)
        WizardControl1.Controls.Add(CompletionWizardPage1)
        WizardControl1.Dock = DockStyle.Fill
        WizardControl1.Location = New Point(0, 0)
        WizardControl1.Name = "WizardControl1"
        WizardControl1.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {WelcomeWizardPage1, WizardPage1, CompletionWizardPage1})
        WizardControl1.Size = New Size(735, 307)
        WizardControl1.Text = "Confirm Invoice Generation"
        WizardControl1.WizardStyle = DevExpress.XtraWizard.WizardStyle.WizardAero
        ' 
        ' WelcomeWizardPage1
        ' 
        WelcomeWizardPage1.Controls.Add(RadioGroup1)
        WelcomeWizardPage1.Name = "WelcomeWizardPage1"
        WelcomeWizardPage1.Size = New Size(675, 140)
        WelcomeWizardPage1.Text = "Are you sure you wish to generate these invoices ? This cannot be undone"
        ' 
        ' RadioGroup1
        ' 
        RadioGroup1.Dock = DockStyle.Fill
        RadioGroup1.EditValue = -1L
        RadioGroup1.Location = New Point(0, 0)
        RadioGroup1.Name = "RadioGroup1"
        RadioGroup1.Properties.Appearance.Font = New Font("Tahoma", 12F)
        RadioGroup1.Properties.Appearance.Options.UseFont = True
        RadioGroup1.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(-1L, "Create New Batch"), New DevExpress.XtraEditors.Controls.RadioGroupItem(0L, "Add to Existing Batch")})
        RadioGroup1.Size = New Size(675, 140)
        RadioGroup1.TabIndex = 0
        ' 
        ' WizardPage1
        ' 
        WizardPage1.Controls.Add(cboBtches)
        WizardPage1.Name = "WizardPage1"
        WizardPage1.Size = New Size(675, 140)
        WizardPage1.Text = "Select the batch you wish to add these invoices to"
        ' 
        ' CompletionWizardPage1
        ' 
        CompletionWizardPage1.Controls.Add(lbConfirm)
        CompletionWizardPage1.Name = "CompletionWizardPage1"
        CompletionWizardPage1.Size = New Size(675, 140)
        CompletionWizardPage1.Text = "Confirm Invoice Batch"
        ' 
        ' cboBtches
        ' 
        cboBtches.Appearance.Font = New Font("Tahoma", 12F)
        cboBtches.Appearance.Options.UseFont = True
        cboBtches.CheckMode = DevExpress.XtraEditors.CheckMode.[Single]
        cboBtches.CheckOnClick = True
        cboBtches.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.UseImageOptions
        cboBtches.Dock = DockStyle.Fill
        cboBtches.Location = New Point(0, 0)
        cboBtches.Name = "cboBtches"
        cboBtches.Size = New Size(675, 140)
        cboBtches.TabIndex = 0
        ' 
        ' lbConfirm
        ' 
        lbConfirm.Appearance.Font = New Font("Tahoma", 12F)
        lbConfirm.Appearance.Options.UseFont = True
        lbConfirm.Dock = DockStyle.Fill
        lbConfirm.Location = New Point(0, 0)
        lbConfirm.Name = "lbConfirm"
        lbConfirm.Size = New Size(338, 19)
        lbConfirm.TabIndex = 0
        lbConfirm.Text = "Your invoices will now be added to a new batch"
        ' 
        ' frmWizBatchAsk
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(735, 307)
        Controls.Add(WizardControl1)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmWizBatchAsk"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Confirm Batch"
        CType(WizardControl1, ComponentModel.ISupportInitialize).EndInit()
        WizardControl1.ResumeLayout(False)
        WelcomeWizardPage1.ResumeLayout(False)
        CType(RadioGroup1.Properties, ComponentModel.ISupportInitialize).EndInit()
        WizardPage1.ResumeLayout(False)
        CompletionWizardPage1.ResumeLayout(False)
        CompletionWizardPage1.PerformLayout()
        CType(cboBtches, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents WizardControl1 As DevExpress.XtraWizard.WizardControl
    Friend WithEvents WelcomeWizardPage1 As DevExpress.XtraWizard.WelcomeWizardPage
    Friend WithEvents WizardPage1 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents CompletionWizardPage1 As DevExpress.XtraWizard.CompletionWizardPage
    Friend WithEvents RadioGroup1 As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents cboBtches As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents lbConfirm As DevExpress.XtraEditors.LabelControl
End Class
