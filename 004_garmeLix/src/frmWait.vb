''' <summary>
''' Shown, without blocking, while the e-mails are sent in the background; the sender closes it.
''' </summary>
Public Class frmWait
    Inherits Form

    Public Sub New()
        Controls.Add(New Label With {.Text = "Please wait - sending your emails...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        Controls.Add(New ProgressBar With {.Dock = DockStyle.Bottom, .Style = ProgressBarStyle.Marquee})
        Text = "valroLia"
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterParent
        ControlBox = False
        ShowInTaskbar = False
        ClientSize = New Size(300, 90)
    End Sub

End Class
