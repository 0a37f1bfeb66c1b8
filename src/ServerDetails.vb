Imports System.IO

''' <summary>
''' Asks for the database server, the user type (the partner list, or UPDSCM) and the sync
''' interval, and keeps them in ServerDetail.txt beside the program.
''' </summary>
Public Class ServerDetails
    Dim mSaved As Boolean = False

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If txtServer.Text.Trim = "" Or txtDatabase.Text.Trim = "" Or txtUserType.Text.Trim = "" Then
            MessageBox.Show("Server, Database and User Type can't be blank.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            File.WriteAllLines(Application.StartupPath & "\ServerDetail.txt", New String() {"Server=" & txtServer.Text.Trim, "Database=" & txtDatabase.Text.Trim,
                "User=" & txtUser.Text.Trim, "Password=" & txtPassword.Text, "UserType=" & txtUserType.Text.Trim.ToUpper.Replace(" ", ""), "Interval=" & txtInterval.Value})
            mSaved = True
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The program cannot run without server details, so closing the dialog unsaved ends it.
    ''' </summary>
    Private Sub ServerDetails_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not mSaved Then End
    End Sub
End Class
