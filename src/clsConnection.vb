' Checks that the database can be reached by opening and then closing an ODBC connection built
' from strMasterConnectionString, returning False on any error.
Option Strict Off
Option Explicit On
Imports System.Data.Odbc

Public Class clsConnection

    Public Function OpenDBConnection() As Boolean
        On Error GoTo ErrLine

        Dim cn As OdbcConnection
        cn = New OdbcConnection(strMasterConnectionString)
        cn.Open()
        cn.Close()

        OpenDBConnection = True

        Exit Function

ErrLine:
        OpenDBConnection = False
    End Function
End Class
