Imports System.Data.SqlClient

''' <summary>
''' Checks a user against CodeUsers on the open SqlConn. A right pair sets lUsername, marks the
''' user logged in and closes with OK; a wrong one is refused and the form stays open.
''' </summary>
Public Class frmLogin

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Usernames are kept in lower case; the password is compared in encrypted form.
        Dim user As String = txtUser.Text.Trim.ToLower

        SqlComm = New SqlCommand("SELECT [Username] FROM [CodeUsers] WHERE [Username] = @Username AND [Password] = @Password", SqlConn)
        SqlComm.Parameters.AddWithValue("@Username", user)
        SqlComm.Parameters.AddWithValue("@Password", ExecEncrypt(txtPassword.Text.Trim, GLBunion))
        Dim found As Boolean = Not SqlComm.ExecuteScalar Is Nothing
        SqlComm.Dispose()

        If Not found Then
            MessageBox.Show(Me, "Login failed: wrong user name or password.", "Login", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        lUsername = user
        SqlComm = New SqlCommand("UPDATE [CodeUsers] SET [Logged] = 1 WHERE [Username] = @Username", SqlConn)
        SqlComm.Parameters.AddWithValue("@Username", user)
        SqlComm.ExecuteNonQuery()
        SqlComm.Dispose()

        Me.DialogResult = DialogResult.OK
    End Sub

End Class
