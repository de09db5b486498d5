''' <summary>
''' Shared settings: server, database and credential defaults that ConnectDatabase overwrites from
''' Server.ini, plus the user group CheckLogin records.
''' </summary>
Module modDeclaration
    '//Project level declaration
    Public strServerName As String = "SERVER"
    Public strDatabaseName As String = "norvovo_3_0"
    Public strDatabaseUserName As String = ""
    Public strDatabasePassword As String = ""


    Public Const strApplicationName As String = "norvovo3.0_RESTORE"
    Public strUserGroup As String = "0"


End Module
