Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Product log-on dialog. OK saves the user name and the password, encrypted for the current user,
''' into My.Settings for the licence login; a blank field asks again (Retry); Cancel returns Cancel.
''' </summary>
Public Class ProductLogin
    Inherits Form

    ''' <summary>
    ''' Starts empty, then LoadProductLogin fills it with the saved user name, so a returning user
    ''' only has to type the password.
    ''' </summary>
    Friend WithEvents txtUserName As New TextBox With {.Location = New Point(110, 20), .Width = 220}
    Friend WithEvents txtPassword As New TextBox With {.Location = New Point(110, 55), .Width = 220, .UseSystemPasswordChar = True}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(174, 95)}
    ''' <summary>
    ''' Its DialogResult makes a modal ShowDialog return Cancel with no handler; btnOK sets none, so
    ''' its result comes only from btnOK_Click.
    ''' </summary>
    Friend WithEvents btnCancel As New Button With {.Text = "Cancel", .Location = New Point(255, 95), .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' The controls are added here, not in a constructor, so this must run before the dialog is
    ''' shown. AcceptButton lets Enter run the same check as clicking OK.
    ''' </summary>
    Public Sub LoadProductLogin()
        Text = "Product Login"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(350, 135)
        Controls.Add(New Label With {.Text = "User Name", .Location = New Point(15, 23), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Password", .Location = New Point(15, 58), .AutoSize = True})
        Controls.AddRange({txtUserName, txtPassword, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
        txtUserName.Text = My.Settings.ACSIUserName
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' A user name of only spaces is rejected, but any password that is not empty is kept
        ' exactly as typed, spaces included.
        If String.IsNullOrWhiteSpace(txtUserName.Text) OrElse String.IsNullOrEmpty(txtPassword.Text) Then
            MessageBox.Show("User Name and Password are required.", "Product Login", MessageBoxButtons.OK)
            ' Setting DialogResult closes a modal dialog, so the caller gets Retry and has to show
            ' the dialog again to ask once more.
            DialogResult = DialogResult.Retry
            Return
        End If
        My.Settings.ACSIUserName = txtUserName.Text.Trim
        ' CurrentUser scope binds the ciphertext to this Windows account, so another account
        ' cannot decrypt it. Base64 turns the protected bytes into a string that a setting can
        ' hold.
        My.Settings.ACSIEncryptedPassword = Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(txtPassword.Text), Nothing, DataProtectionScope.CurrentUser))
        ' Without Save, both settings change only in memory and are lost when the program exits.
        My.Settings.Save()
        DialogResult = DialogResult.OK
    End Sub

End Class
