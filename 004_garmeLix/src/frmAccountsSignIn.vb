''' <summary>
''' Asks for the accounts package user name and password before the Sage sign-in.
''' </summary>
Public Class frmAccountsSignIn
    Inherits Form

    ''' <summary>
    ''' Both text boxes are fields so that UserName and UserPassword can return what was typed after
    ''' ShowDialog returns, while the form object is still alive.
    ''' </summary>
    Private ReadOnly txtUser As New TextBox With {.Left = 110, .Top = 15, .Width = 200}
    Private ReadOnly txtPassword As New TextBox With {.Left = 110, .Top = 45, .Width = 200, .UseSystemPasswordChar = True}

    Public ReadOnly Property UserName As String
        Get
            Return txtUser.Text
        End Get
    End Property

    Public ReadOnly Property UserPassword As String
        Get
            Return txtPassword.Text
        End Get
    End Property

    Public Sub New()
        ' Each button's DialogResult closes the dialog with that result when clicked, so no click
        ' handlers are needed and the caller reads OK or Cancel from ShowDialog.
        Dim btnOK As New Button With {.Text = "Sign In", .DialogResult = DialogResult.OK, .Left = 130, .Top = 80}
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Left = 225, .Top = 80}
        Controls.AddRange(New Control() {New Label With {.Text = "User Name", .Left = 10, .Top = 18}, txtUser,
                          New Label With {.Text = "Password", .Left = 10, .Top = 48}, txtPassword, btnOK, btnCancel})
        Text = "Accounts Sign In"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(330, 120)
        ' Enter acts as Sign In and Esc as Cancel.
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

End Class
