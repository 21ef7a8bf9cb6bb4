<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizQBConfig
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizQBConfig))
        Me.WizardControl1 = New DevExpress.XtraWizard.WizardControl()
        Me.WelcomeWizardPage1 = New DevExpress.XtraWizard.WelcomeWizardPage()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.WizardPage1 = New DevExpress.XtraWizard.WizardPage()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.btnQBConnect = New DevExpress.XtraEditors.SimpleButton()
        Me.CompletionWizardPage1 = New DevExpress.XtraWizard.CompletionWizardPage()
        Me.lbSuccess = New DevExpress.XtraEditors.LabelControl()
        Me.prog = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WizardControl1.SuspendLayout()
        Me.WelcomeWizardPage1.SuspendLayout()
        Me.WizardPage1.SuspendLayout()
        Me.CompletionWizardPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.Controls.Add(Me.WelcomeWizardPage1)
        Me.WizardControl1.Controls.Add(Me.WizardPage1)
        Me.WizardControl1.Controls.Add(Me.CompletionWizardPage1)
        Me.WizardControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.Pages.AddRange(New DevExpress.XtraWizard.BaseWizardPage() {Me.WelcomeWizardPage1, Me.WizardPage1, Me.CompletionWizardPage1})
        Me.WizardControl1.Size = New System.Drawing.Size(624, 286)
        Me.WizardControl1.Text = "Configure QuickBooks Online"
        Me.WizardControl1.WizardStyle = DevExpress.XtraWizard.WizardStyle.WizardAero
        '
        'WelcomeWizardPage1
        '
        Me.WelcomeWizardPage1.Controls.Add(Me.LabelControl1)
        Me.WelcomeWizardPage1.Name = "WelcomeWizardPage1"
        Me.WelcomeWizardPage1.Size = New System.Drawing.Size(564, 119)
        Me.WelcomeWizardPage1.Text = "Configure QuickBooks Online"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl1.Location = New System.Drawing.Point(0, 0)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(564, 38)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "You will need your QuickBooks Online UserName and Password to configure the conn" &
    "ection. "
        '
        'WizardPage1
        '
        Me.WizardPage1.Controls.Add(Me.LabelControl2)
        Me.WizardPage1.Controls.Add(Me.btnQBConnect)
        Me.WizardPage1.Name = "WizardPage1"
        Me.WizardPage1.Size = New System.Drawing.Size(564, 119)
        Me.WizardPage1.Text = "Create the Connection"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelControl2.Location = New System.Drawing.Point(0, 62)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(564, 57)
        Me.LabelControl2.TabIndex = 5
        Me.LabelControl2.Text = "Clicking the button above will open your Web Browser where you will need to sign " &
    "into QuickBooks and Confirm the connection, when you have done this click Next"
        '
        'btnQBConnect
        '
        Me.btnQBConnect.Appearance.Font = New System.Drawing.Font("Tahoma", 14.0!)
        Me.btnQBConnect.Appearance.Options.UseFont = True
        Me.btnQBConnect.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        Me.btnQBConnect.ImageOptions.SvgImage = CType(resources.GetObject("btnQBConnect.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnQBConnect.Location = New System.Drawing.Point(3, 3)
        Me.btnQBConnect.Name = "btnQBConnect"
        Me.btnQBConnect.Size = New System.Drawing.Size(229, 37)
        Me.btnQBConnect.TabIndex = 4
        Me.btnQBConnect.ToolTip = "Updates CTX to support the latest version of Invoicing"
        '
        'CompletionWizardPage1
        '
        Me.CompletionWizardPage1.Controls.Add(Me.lbSuccess)
        Me.CompletionWizardPage1.Controls.Add(Me.prog)
        Me.CompletionWizardPage1.Name = "CompletionWizardPage1"
        Me.CompletionWizardPage1.Size = New System.Drawing.Size(564, 119)
        Me.CompletionWizardPage1.Text = "Click Finish to connect valroLia to your QuickBooks Online"
        '
        'lbSuccess
        '
        Me.lbSuccess.Appearance.Font = New System.Drawing.Font("Tahoma", 16.0!)
        Me.lbSuccess.Appearance.Options.UseFont = True
        Me.lbSuccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbSuccess.Location = New System.Drawing.Point(0, 0)
        Me.lbSuccess.Name = "lbSuccess"
        Me.lbSuccess.Size = New System.Drawing.Size(256, 50)
        Me.lbSuccess.TabIndex = 6
        Me.lbSuccess.Text = "Quite a long error message" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "from Velberex"
        Me.lbSuccess.Visible = False
        '
        'prog
        '
        Me.prog.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.prog.Appearance.Options.UseBackColor = True
        Me.prog.Caption = "Please Wait.."
        Me.prog.Description = "Connecting"
        Me.prog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.prog.Location = New System.Drawing.Point(0, 0)
        Me.prog.Name = "prog"
        Me.prog.Size = New System.Drawing.Size(564, 119)
        Me.prog.TabIndex = 1
        Me.prog.Text = "Connecting..."
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'frmWizQBConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 286)
        Me.Controls.Add(Me.WizardControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWizQBConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configure QuickBooks"
        CType(Me.WizardControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WizardControl1.ResumeLayout(False)
        Me.WelcomeWizardPage1.ResumeLayout(False)
        Me.WizardPage1.ResumeLayout(False)
        Me.CompletionWizardPage1.ResumeLayout(False)
        Me.CompletionWizardPage1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl1 As DevExpress.XtraWizard.WizardControl
    Friend WithEvents WelcomeWizardPage1 As DevExpress.XtraWizard.WelcomeWizardPage
    Friend WithEvents WizardPage1 As DevExpress.XtraWizard.WizardPage
    Friend WithEvents CompletionWizardPage1 As DevExpress.XtraWizard.CompletionWizardPage
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnQBConnect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lbSuccess As DevExpress.XtraEditors.LabelControl
    Friend WithEvents prog As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
