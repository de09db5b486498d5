' A Windows form that restores SQL Server databases from a .bak file through connections opened
' with strMasterConnectionString. The user picks the file into txtPath, then cmdBackupDB_Click
' locks the buttons and starts one of two timers according to lblRestoreType. After 100 ticks the
' timer stops and runs BlankdbRestore, which restores both strDatabaseName and
' strDatabaseName_Archive for "BDB". For any other type it runs dbRestore once, for the target
' picked by the radio buttons. Each restore path first kills the sessions on its target, reads the
' target's current file path and builds MOVE clauses from the backup's file list. txtPath and
' MyProgress are the state the handlers share.
Imports System.Data.SqlClient
Imports System.ServiceProcess
Public Class frmRestoreDatabase
    ''' <summary>
    ''' Tick counter for the fake progress bar; reset to 0 by cmdBackupDB_Click and counted up to
    ''' 100 by whichever timer is running.
    ''' </summary>
    Dim MyProgress As Integer
    ''' <summary>
    ''' Reused by StartStop, which just sets its ServiceName before each use.
    ''' </summary>
    Dim service As New ServiceController()

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Application.Exit ends the whole program, not just this form.
        Me.Close()
        Application.Exit()
    End Sub

    Private Sub frmRestoreDatabase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtPath.Text = ""
        SetMouseIcon(Me)
        ProgressBar1.Visible = True

        ' The three target radio buttons appear only for "EDB". tmrEDB_Tick reads them, and
        ' cmdBackupDB_Click sends every type other than "BDB" to that handler.
        If lblRestoreType.Text = "EDB" Then
            rdMainDatabase.Visible = True
            rdArchiveDatabase.Visible = True
            rdValidation.Visible = True
        Else
            rdMainDatabase.Visible = False
            rdArchiveDatabase.Visible = False
            rdValidation.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles the named Windows service. A running or start-pending service is stopped, and any
    ''' other state leads to a start; both branches block until the target status is reached. The On
    ''' Error jump to L0 makes any failure, such as an unknown service name, end the call silently.
    ''' </summary>
    Private Sub StartStop(ByVal strServiceName As String)
        On Error GoTo L0
        service.ServiceName = strServiceName
        If service.Status.Equals(ServiceProcess.ServiceControllerStatus.Running) Or service.Status.Equals(ServiceProcess.ServiceControllerStatus.StartPending) Then
            service.Stop()
            service.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped)
        Else
            service.Start()
            service.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running)
        End If
L0:
    End Sub

    Private Sub cmdSelectPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectPath.Click
        Dim openDlg As New OpenFileDialog
        With openDlg
            .CheckFileExists = True
            .CheckPathExists = True
            .Title = "Select Database File"
            .Filter = "Database Files (*.bak) | *.bak"
            .AddExtension = True
            .Multiselect = False
            .RestoreDirectory = True
            .InitialDirectory = Application.StartupPath
            ' The dialog result is not checked. If the user cancels a fresh dialog, FileName is
            ' empty, txtPath becomes empty and cmdBackupDB_Click then refuses to start.
            .ShowDialog()
            txtPath.Text = .FileName
        End With
    End Sub

    Private Sub cmdBackupDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBackupDB.Click
        If txtPath.Text = "" Then
            MsgBox("PLEASE SELECT BACKUP PATH.", MsgBoxStyle.Information)
            cmdSelectPath.Focus()
            Exit Sub
        End If
        ' The buttons stay disabled until the tick handler that finishes the restore turns them
        ' back on.
        cmdSelectPath.Enabled = False
        cmdClose.Enabled = False
        cmdBackupDB.Enabled = False
        MyProgress = 0
        ProgressBar1.Visible = True

        If lblRestoreType.Text = "BDB" Then
            tmrBDB.Enabled = True
        Else
            tmrEDB.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Creates a database, quoting the name as a bracketed identifier by doubling any ']' (for
    ''' example a]b becomes [a]]b]). Any error is swallowed after the connection is closed.
    ''' </summary>
    Public Sub createdb(ByVal strDBName As String)
        Dim connC As New SqlConnection(strMasterConnectionString)
        Try
            connC.Open()
            Dim strSQL As String = "CREATE DATABASE [" & Replace(strDBName, "]", "]]") & "]"
            Dim comm As SqlCommand = New SqlCommand(strSQL, connC)
            Dim reader As SqlDataReader
            reader = comm.ExecuteReader()
            reader.Close()
            connC.Close()
        Catch ex As Exception
            connC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Drops a database with the same bracket quoting as createdb. Errors, such as a missing
    ''' database or open sessions, are swallowed.
    ''' </summary>
    Public Sub deletedb(ByVal strDBName As String)
        Dim connC As New SqlConnection(strMasterConnectionString)
        Try
            connC.Open()
            Dim strSQL As String = "DROP DATABASE [" & Replace(strDBName, "]", "]]") & "]"
            Dim comm As SqlCommand = New SqlCommand(strSQL, connC)
            Dim reader As SqlDataReader
            reader = comm.ExecuteReader()
            reader.Close()
            connC.Close()
        Catch ex As Exception
            connC.Close()
        End Try
    End Sub

    Private Sub tmrBDB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrBDB.Tick
        ' The bar is set before the increment, so the first tick shows 0 and the hundredth shows
        ' 99. On that hundredth tick MyProgress reaches 100 and the restore starts. The bar is
        ' paced by the timer, not by restore work.
        ProgressBar1.Value = MyProgress

        If MyProgress < 100 Then
            MyProgress += 1
        End If
        If MyProgress = 100 Then
            ' The timer is disabled before the long restore call, which runs synchronously on the
            ' UI thread, so no further tick re-enters it.
            tmrBDB.Enabled = False

            BlankdbRestore(strDatabaseName)

            cmdSelectPath.Enabled = True
            cmdClose.Enabled = True
            cmdBackupDB.Enabled = True
            ProgressBar1.Visible = False
            Exit Sub
        End If
    End Sub

    Private Sub tmrEDB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrEDB.Tick
        ProgressBar1.Value = MyProgress

        If MyProgress < 100 Then
            MyProgress += 1
        End If
        If MyProgress = 100 Then
            tmrEDB.Enabled = False

            ' Both the archive and the validation choices restore into strDatabaseName_Archive.
            ' dbRestore tells them apart by reading rdValidation itself. If no radio button is
            ' checked, nothing is restored and the buttons are simply re-enabled.
            If rdMainDatabase.Checked = True Then
                dbRestore(strDatabaseName)
            ElseIf rdArchiveDatabase.Checked = True Then
                dbRestore(strDatabaseName & "_Archive")
            ElseIf rdValidation.Checked = True Then
                dbRestore(strDatabaseName & "_Archive")
            End If
            cmdSelectPath.Enabled = True
            cmdClose.Enabled = True
            cmdBackupDB.Enabled = True
            ProgressBar1.Visible = False
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Setup restore: ends sessions on strDBName, restores the backup as strDBName, then restores
    ''' it again as strDBName_Archive next to the first copy's files, and finally renames the
    ''' archive's logical files. On most errors the outer Catch shows the error and closes the
    ''' connection.
    ''' </summary>
    Private Sub BlankdbRestore(ByVal strDBName As String)
        ' Every statement below runs on this one master connection, in order: kill sessions, read
        ' the file path, list the backup files, restore twice.
        Dim connC As SqlConnection
        Dim intRow As Integer
        Dim lngTotalRows As Integer
        Dim dtWho As DataTable
        Dim dtvaluetable As DataTable
        Dim ctrmdelete As SqlCommand
        Dim dtafileRows As Integer
        Dim strsql As String
        Dim reader As SqlDataReader
        Dim strRestoreActive As String = ""
        Dim strRestoreArchive As String = ""
        connC = New SqlConnection(strMasterConnectionString)

        Try
            connC.Open()
            strsql = "Exec sp_who "
            Dim objDA As New SqlDataAdapter(strsql, connC)
            objDA.SelectCommand.CommandType = CommandType.Text
            Dim ds As New DataSet
            objDA.Fill(ds)
            dtWho = ds.Tables(0)
            lngTotalRows = dtWho.Rows.Count
            If lngTotalRows > 0 Then
                For intRow = 0 To dtWho.Rows.Count - 1
                    ' sp_who returns one row per session. The dbname match is an exact,
                    ' case-sensitive .NET comparison, and each match is killed by its spid so
                    ' RESTORE can take the database.
                    If dtWho.Rows(intRow)("dbname").ToString = strDBName Then
                        strsql = "Exec('Kill " & dtWho.Rows(intRow)("spid").ToString & "')"
                        ctrmdelete = New SqlCommand(strsql, connC)
                        reader = ctrmdelete.ExecuteReader
                        reader.Close()
                    End If
                Next
                ds.Dispose()
                dtWho.Dispose()
            End If

            Dim strfile As String
            ' Reads the registered path of the target's primary data file. If no such database
            ' exists, Read finds no row and reading "filename" throws into the outer Catch, so
            ' nothing is restored.
            strfile = "select filename from master..sysdatabases where [name]='" & Replace(strDBName, "'", "''") & "'"
            Dim ctrmFile As New SqlCommand(strfile, connC)
            Dim readerfile As SqlDataReader
            readerfile = ctrmFile.ExecuteReader
            readerfile.Read()

            Dim stractiveDB As String
            ' Quotes are doubled here, before the path is embedded in the MOVE clauses below.
            stractiveDB = readerfile("filename").ToString.Replace("'", "''")
            readerfile.Close()

            strsql = "RESTORE FILELISTONLY FROM DISK = '" & txtPath.Text.Replace("'", "''") & "'"
            Dim objDAvalue As New SqlDataAdapter(strsql, connC)
            objDAvalue.SelectCommand.CommandType = CommandType.Text
            Dim dsvalue As New DataSet
            Try
                objDAvalue.Fill(dsvalue)
            Catch ex As Exception
                MsgBox(Err.Number & " " & ex.Message & " DATABASE RESTORE FAILED. PLEASE TRY AGAIN", MsgBoxStyle.Information)
                ' When the backup file cannot be listed, both the main and archive databases are
                ' dropped before returning.
                deletedb(strDBName)
                deletedb(strDBName & "_Archive")
                cmdSelectPath.Enabled = True
                cmdClose.Enabled = True
                cmdBackupDB.Enabled = True
                connC.Close()
                Exit Sub
            End Try
            dtvaluetable = dsvalue.Tables(0)
            dtafileRows = dtvaluetable.Rows.Count
            If dtafileRows > 0 Then
                ' Only the first file row's LogicalName is checked, as a case-sensitive substring
                ' test. A backup whose first logical name is Sales passes for strDBName Sales.
                If dtvaluetable.Rows(0)("LogicalName").ToString.Contains(strDBName) Then
                    For intRow = 0 To dtvaluetable.Rows.Count - 1
                        ' Type "D" rows (data) add a MOVE with no leading comma; every other type
                        ' is treated as log and prefixed with ", ". The clause list is valid only
                        ' when the data row comes first. Example with stractiveDB
                        ' C:\Data\Sales.mdf: active gets " MOVE 'Sales' TO 'C:\Data\Sales.mdf',
                        ' MOVE 'Sales_log' TO 'C:\Data\Sales.ldf'". Archive gets the same MOVEs
                        ' pointing at Sales_Archive.mdf and Sales_Archive.ldf.
                        If UCase(dtvaluetable.Rows(intRow)("Type").ToString) = "D" Then
                            strRestoreActive = strRestoreActive & " MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB & "'"
                            ' Substring drops the last four characters (the ".mdf" extension) so
                            ' the new suffix and extension can be appended beside the active file.
                            strRestoreArchive = strRestoreArchive & " MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB.Substring(0, stractiveDB.Length - 4) & "_Archive.mdf'"
                        Else
                            strRestoreActive = strRestoreActive & ", MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB.Substring(0, stractiveDB.Length - 4) & ".ldf'"
                            strRestoreArchive = strRestoreArchive & ", MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB.Substring(0, stractiveDB.Length - 4) & "_Archive.ldf'"
                        End If
                    Next
                Else
                    MsgBox("DATABASE FILE NOT PROPER, DATABASE RESTORE FAILED", MsgBoxStyle.Information)
                    ' The drop happens when lblRestoreType is "BDB", the same value that starts
                    ' tmrBDB, the caller of this method.
                    If lblRestoreType.Text = "BDB" Then
                        deletedb(strDBName)
                        deletedb(strDBName & "_Archive")
                    End If
                    ProgressBar1.Visible = False
                    cmdSelectPath.Enabled = True
                    cmdClose.Enabled = True
                    cmdBackupDB.Enabled = True
                    connC.Close()
                    Exit Sub
                End If
                ds.Dispose()
                dtWho.Dispose()
            End If

            ' REPLACE lets the restore overwrite an existing database of that name. Both
            ' statements read the same .bak file, and the archive copy takes the physical paths
            ' built in strRestoreArchive.
            Dim strRestoreActiveFinal As String = "RESTORE DATABASE [" & Replace(strDBName, "]", "]]") & "] FROM DISK = '" & txtPath.Text.Replace("'", "''") & "' WITH " & strRestoreActive & " ,REPLACE"
            Dim strRestoreArchiveFinal As String = "RESTORE DATABASE [" & Replace(strDBName & "_Archive", "]", "]]") & "] FROM DISK = '" & txtPath.Text.Replace("'", "''") & "' WITH " & strRestoreArchive & " ,REPLACE"
            Dim cmdR As SqlCommand = New SqlCommand(strRestoreActiveFinal, connC)
            ' A timeout of 0 means no client-side timeout, so a large restore is not cut off.
            cmdR.CommandTimeout = 0
            Dim readerR As SqlDataReader
            readerR = cmdR.ExecuteReader()
            readerR.Close()

            Dim cmdARch As SqlCommand = New SqlCommand(strRestoreArchiveFinal, connC)
            cmdARch.CommandTimeout = 0
            Dim readerARch As SqlDataReader
            readerARch = cmdARch.ExecuteReader()
            readerARch.Close()

            ' Closed before the renames because ChangeLogicalFileName opens its own connection.
            connC.Close()

            ' The archive copy keeps the backup's logical names, so these two calls rename
            ' Sales/Sales_log to Sales_Archive/Sales_Archive_log. If the backup used other logical
            ' names, the rename fails silently inside ChangeLogicalFileName.
            Call ChangeLogicalFileName(strDBName & "_Archive", strDBName, strDBName & "_Archive")
            Call ChangeLogicalFileName(strDBName & "_Archive", strDBName & "_log", strDBName & "_Archive_log")
            MsgBox("DATABASE HAS BEEN SUCCESSFULLY RESTORED.")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            connC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Renames one logical file of a database with ALTER DATABASE MODIFY FILE. The database name is
    ''' bracket-quoted, and both file names are quoted N'' literals with doubled apostrophes. Errors
    ''' are swallowed.
    ''' </summary>
    Public Sub ChangeLogicalFileName(ByVal strDBName As String, ByVal strOldName As String, ByVal strNewName As String)
        Dim connC As New SqlConnection(strMasterConnectionString)
        Try
            connC.Open()
            Dim strsql As String = "ALTER DATABASE " & "[" & Replace(strDBName, "]", "]]") & "]" & " MODIFY FILE (NAME=N'" & Replace(strOldName, "'", "''") & "', NEWNAME=N'" & Replace(strNewName, "'", "''") & "')"
            Dim Ctrm As SqlCommand = New SqlCommand(strsql, connC)
            Dim drRs As SqlDataReader
            drRs = Ctrm.ExecuteReader()
            drRs.Close()
            connC.Close()
        Catch ex As Exception
            connC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Single-target restore used by tmrEDB_Tick. Session killing, path lookup and file listing
    ''' follow the same steps as BlankdbRestore, but a failed listing does not drop any database.
    ''' </summary>
    Private Sub dbRestore(ByVal strDBName As String)
        Dim connC As SqlConnection

        Dim intRow As Integer
        Dim lngTotalRows As Integer
        Dim dtWho As DataTable

        Dim dtvaluetable As DataTable
        Dim dtafileRows As Integer

        Dim strsql As String
        Dim ctrmdelete As SqlCommand
        Dim reader As SqlDataReader
        Dim strRestore As String = ""

        connC = New SqlConnection(strMasterConnectionString)

        Try


            connC.Open()
            strsql = "Exec sp_who "
            Dim objDA As New SqlDataAdapter(strsql, connC)
            objDA.SelectCommand.CommandType = CommandType.Text
            Dim ds As New DataSet
            objDA.Fill(ds)
            dtWho = ds.Tables(0)
            lngTotalRows = dtWho.Rows.Count
            If lngTotalRows > 0 Then
                For intRow = 0 To dtWho.Rows.Count - 1
                    ' Only sessions using exactly this target name are killed. For an archive
                    ' restore that is Sales_Archive, so sessions on Sales stay open.
                    If dtWho.Rows(intRow)("dbname").ToString = strDBName Then
                        strsql = "Exec('Kill " & dtWho.Rows(intRow)("spid").ToString & "')"
                        ctrmdelete = New SqlCommand(strsql, connC)
                        reader = ctrmdelete.ExecuteReader
                        reader.Close()
                    End If
                Next
                ds.Dispose()
                dtWho.Dispose()
            End If

            Dim strfile As String
            strfile = "select filename from master..sysdatabases where [name]='" & Replace(strDBName, "'", "''") & "'"
            Dim ctrmFile As New SqlCommand(strfile, connC)
            Dim readerfile As SqlDataReader
            readerfile = ctrmFile.ExecuteReader
            readerfile.Read()
            Dim stractiveDB As String
            stractiveDB = readerfile("filename").ToString.Replace("'", "''")
            readerfile.Close()

            strsql = "RESTORE FILELISTONLY FROM DISK = '" & txtPath.Text.Replace("'", "''") & "'"
            Dim objDAvalue As New SqlDataAdapter(strsql, connC)
            objDAvalue.SelectCommand.CommandType = CommandType.Text
            Dim dsvalue As New DataSet
            Try
                objDAvalue.Fill(dsvalue)
            Catch ex As Exception
                MsgBox(Err.Number & " " & ex.Message & " DATABASE RESTORE FAILED. PLEASE TRY AGAIN", MsgBoxStyle.Information)
                cmdSelectPath.Enabled = True
                cmdClose.Enabled = True
                cmdBackupDB.Enabled = True
                connC.Close()
                Exit Sub
            End Try
            dtvaluetable = dsvalue.Tables(0)
            dtafileRows = dtvaluetable.Rows.Count
            If dtafileRows > 0 Then
                ' The validation option inverts the name check. With strDBName Sales_Archive, a
                ' backup whose first logical name is Sales is accepted. A backup whose first
                ' logical name contains Sales_Archive is rejected.
                If rdValidation.Checked = True Then
                    If dtvaluetable.Rows(0)("LogicalName").ToString.Contains(strDBName) = False Then
                        For intRow = 0 To dtvaluetable.Rows.Count - 1
                            If UCase(dtvaluetable.Rows(intRow)("Type").ToString) = "D" Then
                                strRestore = strRestore & " MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB & "'"
                            Else
                                ' The log file is placed next to the target's current data file
                                ' with a .ldf extension. For example, C:\Data\Sales_Archive.mdf
                                ' gives C:\Data\Sales_Archive.ldf.
                                strRestore = strRestore & ", MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB.Substring(0, stractiveDB.Length - 4) & ".ldf'"
                            End If
                        Next
                    Else
                        MsgBox("DATABASE FILE NOT PROPER, DATABASE RESTORE FAILED", MsgBoxStyle.Information)
                        ProgressBar1.Visible = False
                        cmdSelectPath.Enabled = True
                        cmdClose.Enabled = True
                        cmdBackupDB.Enabled = True
                        connC.Close()
                        Exit Sub
                    End If
                Else
                    ' For the main and archive choices, the first logical name must contain
                    ' strDBName. For the archive target this means it must contain Sales_Archive,
                    ' so a plain Sales backup is refused here.
                    If dtvaluetable.Rows(0)("LogicalName").ToString.Contains(strDBName) Then
                        For intRow = 0 To dtvaluetable.Rows.Count - 1
                            If UCase(dtvaluetable.Rows(intRow)("Type").ToString) = "D" Then
                                strRestore = strRestore & " MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB & "'"
                            Else
                                strRestore = strRestore & ", MOVE '" & dtvaluetable.Rows(intRow)("LogicalName").ToString.Replace("'", "''") & "' TO '" & stractiveDB.Substring(0, stractiveDB.Length - 4) & ".ldf'"
                            End If
                        Next
                    Else
                        MsgBox("DATABASE FILE NOT PROPER, DATABASE RESTORE FAILED", MsgBoxStyle.Information)
                        ProgressBar1.Visible = False
                        cmdSelectPath.Enabled = True
                        cmdClose.Enabled = True
                        cmdBackupDB.Enabled = True
                        connC.Close()
                        Exit Sub
                    End If
                End If
                ds.Dispose()
                dtWho.Dispose()
            End If

            ' Overwrites the target in place at its current physical paths. The WITH list ends in
            ' ",REPLACE" after the MOVE clauses built above.
            Dim strRestoreFinal As String = "RESTORE DATABASE [" & Replace(strDBName, "]", "]]") & "] FROM DISK = '" & txtPath.Text.Replace("'", "''") & "' WITH " & strRestore & " ,REPLACE"
            Dim cmdR As SqlCommand = New SqlCommand(strRestoreFinal, connC)
            cmdR.CommandTimeout = 0
            Dim readerR As SqlDataReader
            readerR = cmdR.ExecuteReader()
            readerR.Close()

            connC.Close()

            MsgBox("DATABASE HAS BEEN SUCCESSFULLY RESTORED.")


        Catch ex As Exception
            ' Any failure from session killing through the restore ends here with only the server
            ' message. The calling tick handler then re-enables the buttons and hides the bar.
            MsgBox(ex.Message, MsgBoxStyle.Information)
            connC.Close()
        End Try
    End Sub

End Class
