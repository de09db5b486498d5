Imports System.Data.SqlClient
Public Class LoginForm

    Private Sub LoginForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '//Load a form
        Try
            Me.BackgroundImage = Image.FromFile(Application.StartupPath & "\Images\LoginScreen.jpg") 'set background image
        Catch ex As Exception
            'error occured
        End Try
        Dim cnMasterDatabase As SqlConnection
        cnMasterDatabase = New SqlConnection(strMasterConnectionString)
        Dim strSQLQuery As String = "SELECT name FROM sys.databases WHERE name = @DatabaseName"
        Dim adapter As New SqlDataAdapter(strSQLQuery, cnMasterDatabase)
        adapter.SelectCommand.CommandType = CommandType.Text
        adapter.SelectCommand.Parameters.AddWithValue("@DatabaseName", strDatabaseName)
        Dim ds As New DataSet
        Try
            adapter.Fill(ds)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "LOGIN FAILED")
            Exit Sub
        End Try
        Dim dt As DataTable = ds.Tables(0)
        Dim iRowCount As Integer = dt.Rows.Count
        If iRowCount <= 0 Then
            Me.Dispose()
            frmRestoreDatabase.Show()
        End If
    End Sub

    Public Function CheckLogin() As Boolean
        '//This function will check user is register or not in system
        On Error GoTo Err_Handler
        Dim cnReccontSetupDatabase As SqlConnection
        Dim strSQLQuery As String = ""
        Dim iRowCount As Integer
        Dim adapter As SqlDataAdapter
        Dim ds As DataSet
        Dim dt As DataTable
        If ValidateMe() = False Then
            Exit Function
        End If

        cnReccontSetupDatabase = New SqlConnection(strDBConnectionString)
        strSQLQuery = "SELECT UserId,UserName,LoginName,UserPassword,UserGroupId" & _
            " FROM UserMaster WHERE LoginName=@LoginName AND UserPassword=@UserPassword" 'check user is present or not
        adapter = New SqlDataAdapter(strSQLQuery, cnReccontSetupDatabase)
        adapter.SelectCommand.CommandType = CommandType.Text
        adapter.SelectCommand.Parameters.AddWithValue("@LoginName", Encrypt(ReplaceStr1(UsernameTextBox.Text)))
        adapter.SelectCommand.Parameters.AddWithValue("@UserPassword", Encrypt(ReplaceStr1(PasswordTextBox.Text)))
        ds = New DataSet
        adapter.Fill(ds)

        dt = ds.Tables(0)
        iRowCount = dt.Rows.Count
        If iRowCount > 0 Then
            'if user exists then store the user group in module modDeclaration
            modDeclaration.strUserGroup = ds.Tables(0).Rows(0).Item("UserGroupId").ToString
            CheckLogin = True
        Else
            CheckLogin = False
        End If
        'Dispose variables
        ds.Dispose()
        dt.Dispose()
        Exit Function
Err_Handler:
        MsgBox(Err.Number & " " & Err.Description, MsgBoxStyle.Critical, "LOGIN FAILED")
        Return False
    End Function

    Public Function ValidateMe() As Boolean
        '//This function will check validation of all fileds
        If Trim(UsernameTextBox.Text) = "" Then 'check empty value
            MsgBox("PLEASE ENTER USER NAME.", MsgBoxStyle.Information) 'if yes then take input from user
            UsernameTextBox.Focus() 'put focus on control
            Return False
        ElseIf Trim(PasswordTextBox.Text) = "" Then 'check empty value
            MsgBox("PLEASE ENTER USER PASSWORD.", MsgBoxStyle.Information) 'if yes then take input from user
            PasswordTextBox.Focus() 'put focus on control
            Return False
        End If
        Return True
    End Function

    Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click
        '//Check User is exist or not ,then open the restore form
        Dim IsUserExist As Boolean = CheckLogin()
        If IsUserExist = True Then
            If modDeclaration.strUserGroup = "1001" Then
                Me.Dispose(False)
                frmRestoreDatabase.lblRestoreType.Text = "EDB"
                frmRestoreDatabase.Show()
            Else
                MsgBox("ONLY ADMIN USER CAN LOGIN.", MsgBoxStyle.Information, strApplicationName)
                UsernameTextBox.Focus()
            End If
        Else
            If Not UsernameTextBox.Text = "" And Not PasswordTextBox.Text = "" Then
                MsgBox("INVALID USER NAME OR PASSWORD.", MsgBoxStyle.Information, strApplicationName)
            End If
            UsernameTextBox.Focus()
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        '//This function will close the form and application
        Me.Close() 'close form
        Application.Exit() 'exit application
    End Sub

    Private Sub lblReestablishConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '//This function will close current form and again open the DSN form for reestablish connection with another databse
        Me.Dispose(False)
        frmDSN.Show()
    End Sub

    'Following code will apply for enter key press event for login, move cursor from username to password and login

    Private Sub UsernameTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UsernameTextBox.KeyPress
        If Asc(e.KeyChar) = Keys.Enter Then 'check enter key press
            PasswordTextBox.Focus() 'set focus on password field
        End If
    End Sub
    Private Sub PasswordTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PasswordTextBox.KeyPress
        If Asc(e.KeyChar) = Keys.Enter Then 'check enter key press
            cmdLogin.Focus() 'set focus on login controls
        End If
    End Sub

    Private Sub PasswordTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasswordTextBox.TextChanged

    End Sub

    Private Sub UsernameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsernameTextBox.TextChanged

    End Sub

    Private Sub PasswordLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasswordLabel.Click

    End Sub

    Private Sub UsernameLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsernameLabel.Click

    End Sub
End Class
