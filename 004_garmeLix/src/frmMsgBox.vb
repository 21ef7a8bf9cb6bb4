''' <summary>
''' The program's own message dialog behind ctMsgBox and ctErrorBox. The first button closes with
''' OK and the second with Cancel, so the callers read Yes or OK from DialogResult.OK.
''' </summary>
Public Class frmMsgBox
    Inherits Form

    Private ReadOnly lbMessage As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12), .AutoSize = False}
    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Width = 90}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Width = 90}

    Public Sub New()
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 40}
        pnl.Controls.Add(btnCancel)
        pnl.Controls.Add(btnOK)
        Controls.Add(lbMessage)
        Controls.Add(pnl)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(420, 170)
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    ''' <summary>
    ''' Shows msgText modally under title. The buttons follow the style's button bits: YesNo and
    ''' YesNoCancel give Yes and No, OkCancel and RetryCancel give OK (or Retry) and Cancel, any
    ''' other style OK alone.
    ''' </summary>
    Public Sub ShowMessageBox(msgText As String, tp As MsgBoxStyle, title As String)
        Text = title
        lbMessage.Text = msgText
        Select Case tp And 7
            Case MsgBoxStyle.YesNo, MsgBoxStyle.YesNoCancel
                btnOK.Text = "Yes"
                btnCancel.Text = "No"
            Case MsgBoxStyle.OkCancel
            Case MsgBoxStyle.RetryCancel
                btnOK.Text = "Retry"
            Case Else
                btnCancel.Visible = False
                CancelButton = btnOK
        End Select
        ShowDialog()
    End Sub

End Class
