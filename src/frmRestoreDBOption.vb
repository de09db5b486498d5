Imports System.Data.SqlClient

Public Class frmRestoreDBOption

    Private Sub btnRestoreBlankDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreBlankDatabase.Click

        Dim cnn As New SqlConnection(strMasterConnectionString)
        Dim sql_str As String
        Dim dat As SqlDataAdapter
        Dim t As DataTable
        Dim count As Integer
        Dim ds As DataSet

        sql_str = "SELECT name FROM sys.databases WHERE name = @name"

        dat = New SqlDataAdapter(sql_str, cnn)
        dat.SelectCommand.CommandType = CommandType.Text
        ' A Nothing database name is sent as an empty string, which matches no row and so counts
        ' as a missing database.
        dat.SelectCommand.Parameters.Add("@name", SqlDbType.NVarChar, 128).Value = If(strDatabaseName, "")
        ds = New DataSet
        ' Fill opens the closed connection itself and closes it again, so cnn is never opened
        ' here.
        dat.Fill(ds)
        t = ds.Tables(0)
        count = t.Rows.Count
        If count > 0 Then
            MsgBox("DATABASE ALREADY EXISTS.", MsgBoxStyle.Information)

        Else
            Me.Dispose(False)

            frmRestoreDatabase.createdb(strDatabaseName)
            frmRestoreDatabase.createdb(strDatabaseName & "_Archive")

            frmRestoreDatabase.lblRestoreType.Text = "BDB"

            frmRestoreDatabase.Show()
        End If

    End Sub

    Private Sub btnRestoreExistingDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreExistingDatabase.Click
        Dim cnn As New SqlConnection(strMasterConnectionString)
        Dim sql_str As String
        Dim dat As SqlDataAdapter
        Dim t As DataTable
        Dim count As Integer
        Dim ds As DataSet

        sql_str = "SELECT name FROM sys.databases WHERE name = @name"

        dat = New SqlDataAdapter(sql_str, cnn)
        dat.SelectCommand.CommandType = CommandType.Text
        dat.SelectCommand.Parameters.Add("@name", SqlDbType.NVarChar, 128).Value = If(strDatabaseName, "")
        ds = New DataSet
        dat.Fill(ds)
        t = ds.Tables(0)
        count = t.Rows.Count
        If count <= 0 Then
            MsgBox("DATABASE DOESNOT EXISTS.", MsgBoxStyle.Information)

        Else
            Me.Dispose(False)

            LoginForm.Show()

        End If
    End Sub

End Class
