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

    ''' <summary>
    ''' Mono takes no Close (WM_CLOSE) of a form while another, modal form such as the letters
    ''' window is the active one, so the wait window is disposed, which closes it.
    ''' </summary>
    Public Shadows Sub Close()
        Dispose()
    End Sub

End Class
