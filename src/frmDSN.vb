''' <summary>
''' Asks for the four connection values, writes them to Server.ini in the order ConnectDatabase
''' reads them, and tries the master connection.
''' </summary>
Public Class frmDSN

    Public Function ValidateMe() As Boolean
        '//This function will check validation of all fileds
        If Trim(txtServerName.Text) = "" Then 'check empty value
            MsgBox("PLEASE ENTER SERVER NAME.", MsgBoxStyle.Information)
            txtServerName.Focus() 'put focus on control
            Return False
        ElseIf Trim(txtDatabaseName.Text) = "" Then
            MsgBox("PLEASE ENTER DATABASE NAME.", MsgBoxStyle.Information)
            txtDatabaseName.Focus()
            Return False
        ElseIf Trim(txtUserName.Text) = "" Then
            MsgBox("PLEASE ENTER DATABASE USER NAME.", MsgBoxStyle.Information)
            txtUserName.Focus()
            Return False
        ElseIf Trim(txtPassword.Text) = "" Then
            MsgBox("PLEASE ENTER PASSWORD.", MsgBoxStyle.Information)
            txtPassword.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub cmdConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        '//Save the settings one to a line, then connect to master: the database may not exist yet
        If ValidateMe() = False Then
            Exit Sub
        End If
        Dim file As New System.IO.StreamWriter(Application.StartupPath & "\Server.ini")
        file.WriteLine(Trim(txtServerName.Text))
        file.WriteLine(Trim(txtDatabaseName.Text))
        file.WriteLine(Trim(txtUserName.Text))
        file.WriteLine(txtPassword.Text)
        file.Close()

        If ConnectDatabase(0) = True Then
            Me.Dispose(False)
            frmRestoreDBOption.Show()
        Else
            MsgBox("CONNECTION FAILED. PLEASE CHECK THE SETTINGS.", MsgBoxStyle.Information)
            txtServerName.Focus()
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        '//This function will close the form and application
        Me.Close() 'close form
        Application.Exit() 'exit application
    End Sub
End Class
