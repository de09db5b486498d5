' Stand-in for Microsoft SQL Server, for running DBRestore on machines that have none.
' The engine keeps the catalog of databases and their files (catalog.txt in the data folder),
' answers the catalog, backup and session statements that DBRestore sends, and runs any other
' statement on the SQLite file that is the primary data file of the session's database.
' A backup is a zip archive whose entries are the backed-up files in order, each named after its
' logical name, with .mdf for the data file (type D) and .ldf for the log (type L).
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' Every Execute call holds one lock for its whole run, so statements from different sessions run
''' one at a time. A recognised statement must match its pattern over the whole text, in any letter
''' case, and names are accepted only in brackets and strings only in single quotes.
''' </summary>
Public Class Engine
    Public Class DbFile
        Public LogicalName As String
        Public Type As String
        Public PhysicalName As String
    End Class

    Public Class Result
        Public Columns As String()
        Public Rows As New List(Of Object())
        Public Count As Integer = -1
    End Class

    Public Class ServerError
        Inherits Exception
        Public ReadOnly Number As Integer
        Public ReadOnly Severity As Byte

        Public Sub New(ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
            MyBase.New(message)
            Me.Number = number
            Me.Severity = severity
        End Sub
    End Class

    Private Const Name As String = "\[((?:[^\]]|\]\])+)\]"
    Private Const Str As String = "'((?:[^']|'')*)'"
    Private ReadOnly DataFolder As String
    Private ReadOnly SaPassword As String
    Private ReadOnly Databases As New Dictionary(Of String, List(Of DbFile))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Sessions As New List(Of Session)
    Private ReadOnly Gate As New Object
    Private NextSpid As Integer = 51

    Public Sub New(ByVal dataFolder As String, ByVal saPassword As String)
        Me.DataFolder = Path.GetFullPath(dataFolder)
        Me.SaPassword = saPassword
        Directory.CreateDirectory(Me.DataFolder)
        Dim catalog As String = Path.Combine(Me.DataFolder, "catalog.txt")
        If File.Exists(catalog) Then
            For Each line As String In File.ReadAllLines(catalog)
                Dim f As String() = line.Split(ControlChars.Tab)
                If Not Databases.ContainsKey(f(0)) Then Databases(f(0)) = New List(Of DbFile)
                Databases(f(0)).Add(New DbFile With {.LogicalName = f(1), .Type = f(2), .PhysicalName = f(3)})
            Next
        End If
        If Not Databases.ContainsKey("master") Then CreateDatabase("master")
    End Sub

    Public Function Join(ByVal client As Net.Sockets.TcpClient) As Session
        SyncLock Gate
            Dim s As New Session(Me, client, NextSpid)
            NextSpid += 1
            Sessions.Add(s)
            Return s
        End SyncLock
    End Function

    Public Sub Leave(ByVal s As Session)
        SyncLock Gate
            Sessions.Remove(s)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only the login sa is accepted, with the one password given at start-up, whereas SQL Server
    ''' checks any login it holds.
    ''' </summary>
    Public Function CheckLogin(ByVal user As String, ByVal password As String) As Boolean
        Return String.Compare(user, "sa", True) = 0 AndAlso password = SaPassword
    End Function

    Public Function Exists(ByVal database As String) As Boolean
        SyncLock Gate
            Return Databases.ContainsKey(database)
        End SyncLock
    End Function

    Public Function CanonicalName(ByVal database As String) As String
        SyncLock Gate
            Return Databases.Keys.First(Function(k) String.Compare(k, database, True) = 0)
        End SyncLock
    End Function

    Public Function Execute(ByVal s As Session, ByVal sql As String, ByVal parameters As Dictionary(Of String, Object)) As Result
        SyncLock Gate
            Dim m As Match
            Dim r As New Result
            If Matches(sql, "SELECT\s+name\s+FROM\s+sys\.databases\s+WHERE\s+name\s*=\s*(@\w+)", m) Then
                r.Columns = {"name"}
                Dim wanted As String = Convert.ToString(If(parameters.ContainsKey(m.Groups(1).Value), parameters(m.Groups(1).Value), ""))
                For Each db As String In Databases.Keys
                    If String.Compare(db, wanted, True) = 0 Then r.Rows.Add({db})
                Next
            ElseIf Matches(sql, "CREATE\s+DATABASE\s+" & Name, m) Then
                Dim db As String = Unquote(m.Groups(1).Value, "]")
                If Databases.ContainsKey(db) Then Throw New ServerError(1801, 16, "Database '" & db & "' already exists. Choose a different database name.")
                CreateDatabase(db)
            ElseIf Matches(sql, "DROP\s+DATABASE\s+" & Name, m) Then
                Dim db As String = Unquote(m.Groups(1).Value, "]")
                If Not Databases.ContainsKey(db) Then Throw New ServerError(3701, 11, "Cannot drop the database '" & db & "', because it does not exist or you do not have permission.")
                ' The caller's own session is left out of the in-use check, so a session may drop
                ' the database it is in, where SQL Server refuses with error 3702.
                If InUse(db, s) Then Throw New ServerError(3702, 16, "Cannot drop database """ & db & """ because it is currently in use.")
                For Each f As DbFile In Databases(db)
                    File.Delete(f.PhysicalName)
                Next
                Databases.Remove(db)
                SaveCatalog()
            ElseIf Matches(sql, "EXEC\s+sp_who", m) Then
                ' sp_who gives just spid and dbname here, one row per session, where SQL Server
                ' returns more columns.
                r.Columns = {"spid", "dbname"}
                For Each other As Session In Sessions
                    r.Rows.Add({other.Spid, other.Database})
                Next
            ElseIf Matches(sql, "EXEC\s*\(\s*'KILL\s+(\d+)'\s*\)", m) Then
                Dim victim As Session = Sessions.FirstOrDefault(Function(x) x.Spid = CInt(m.Groups(1).Value))
                If victim Is Nothing Then Throw New ServerError(6106, 16, "Process ID " & m.Groups(1).Value & " is not an active process ID.")
                Sessions.Remove(victim)
                victim.Close()
            ElseIf Matches(sql, "SELECT\s+filename\s+FROM\s+master\.\.sysdatabases\s+WHERE\s+\[name\]\s*=\s*" & Str, m) Then
                r.Columns = {"filename"}
                Dim db As String = Unquote(m.Groups(1).Value, "'")
                If Databases.ContainsKey(db) Then r.Rows.Add({Databases(db).First(Function(f) f.Type = "D").PhysicalName})
            ElseIf Matches(sql, "RESTORE\s+FILELISTONLY\s+FROM\s+DISK\s*=\s*" & Str, m) Then
                ' FILELISTONLY returns only LogicalName and Type for each file, where SQL Server
                ' returns many more columns.
                r.Columns = {"LogicalName", "Type"}
                For Each f As DbFile In ReadBackup(Unquote(m.Groups(1).Value, "'"), Nothing)
                    r.Rows.Add({f.LogicalName, f.Type})
                Next
            ElseIf Matches(sql, "RESTORE\s+DATABASE\s+" & Name & "\s+FROM\s+DISK\s*=\s*" & Str & "\s+WITH\s+(.*?)\s*,\s*REPLACE", m) Then
                Restore(s, Unquote(m.Groups(1).Value, "]"), Unquote(m.Groups(2).Value, "'"), m.Groups(3).Value)
            ElseIf Matches(sql, "ALTER\s+DATABASE\s+" & Name & "\s+MODIFY\s+FILE\s*\(\s*NAME\s*=\s*N" & Str & "\s*,\s*NEWNAME\s*=\s*N" & Str & "\s*\)", m) Then
                Dim db As String = Unquote(m.Groups(1).Value, "]")
                If Not Databases.ContainsKey(db) Then Throw New ServerError(911, 16, "Database '" & db & "' does not exist. Make sure that the name is entered correctly.")
                Dim oldName As String = Unquote(m.Groups(2).Value, "'")
                Dim target As DbFile = Databases(db).FirstOrDefault(Function(f) String.Compare(f.LogicalName, oldName, True) = 0)
                If target Is Nothing Then Throw New ServerError(5041, 16, "MODIFY FILE failed. File '" & oldName & "' does not exist.")
                target.LogicalName = Unquote(m.Groups(3).Value, "'")
                SaveCatalog()
            Else
                Return RunOnDataFile(s, sql, parameters)
            End If
            Return r
        End SyncLock
    End Function

    Private Shared Function Matches(ByVal sql As String, ByVal pattern As String, ByRef m As Match) As Boolean
        m = Regex.Match(sql, "^" & pattern & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return m.Success
    End Function

    Private Shared Function Unquote(ByVal s As String, ByVal quote As String) As String
        Return s.Replace(quote & quote, quote)
    End Function

    Private Function InUse(ByVal db As String, ByVal s As Session) As Boolean
        Return Sessions.Any(Function(x) x IsNot s AndAlso String.Compare(x.Database, db, True) = 0)
    End Function

    Private Sub CreateDatabase(ByVal db As String)
        Dim files As New List(Of DbFile) From {
            New DbFile With {.LogicalName = db, .Type = "D", .PhysicalName = Path.Combine(DataFolder, db & ".mdf")},
            New DbFile With {.LogicalName = db & "_log", .Type = "L", .PhysicalName = Path.Combine(DataFolder, db & "_log.ldf")}}
        For Each f As DbFile In files
            ' The new files are empty, and the data file becomes a SQLite database on first use
            ' rather than a SQL Server data file.
            File.WriteAllBytes(f.PhysicalName, New Byte() {})
        Next
        Databases(db) = files
        SaveCatalog()
    End Sub

    Private Sub SaveCatalog()
        Dim lines As New List(Of String)
        For Each db As KeyValuePair(Of String, List(Of DbFile)) In Databases
            For Each f As DbFile In db.Value
                lines.Add(String.Join(ControlChars.Tab, db.Key, f.LogicalName, f.Type, f.PhysicalName))
            Next
        Next
        File.WriteAllLines(Path.Combine(DataFolder, "catalog.txt"), lines)
    End Sub

    ' Lists the files of a backup; with a MOVE map, writes each file to its new path.
    Private Function ReadBackup(ByVal backup As String, ByVal moves As Dictionary(Of String, String)) As List(Of DbFile)
        Dim files As New List(Of DbFile)
        Try
            Using zip As ZipArchive = ZipFile.OpenRead(backup)
                For Each entry As ZipArchiveEntry In zip.Entries
                    Dim ext As String = Path.GetExtension(entry.Name).ToLowerInvariant()
                    If ext <> ".mdf" And ext <> ".ldf" Then Continue For
                    files.Add(New DbFile With {.LogicalName = Path.GetFileNameWithoutExtension(entry.Name), .Type = If(ext = ".mdf", "D", "L")})
                    If moves IsNot Nothing AndAlso moves.ContainsKey(files.Last.LogicalName) Then
                        files.Last.PhysicalName = Path.GetFullPath(moves(files.Last.LogicalName))
                        entry.ExtractToFile(files.Last.PhysicalName, True)
                    End If
                Next
            End Using
        Catch ex As Exception When TypeOf ex Is IOException Or TypeOf ex Is InvalidDataException Or TypeOf ex Is UnauthorizedAccessException
            Throw New ServerError(3201, 16, "Cannot open backup device '" & backup & "'. Operating system error: " & ex.Message)
        End Try
        If Not files.Any(Function(f) f.Type = "D") Then Throw New ServerError(3201, 16, "Cannot open backup device '" & backup & "'. It holds no database backup.")
        Return files
    End Function

    Private Sub Restore(ByVal s As Session, ByVal db As String, ByVal backup As String, ByVal withClause As String)
        If InUse(db, s) Then Throw New ServerError(3101, 16, "Exclusive access could not be obtained because the database is in use.")
        Dim moves As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each mv As Match In Regex.Matches(withClause, "MOVE\s+" & Str & "\s+TO\s+" & Str, RegexOptions.IgnoreCase)
            moves(Unquote(mv.Groups(1).Value, "'")) = Unquote(mv.Groups(2).Value, "'")
        Next
        Dim listed As List(Of DbFile) = ReadBackup(backup, Nothing)
        For Each logical As String In moves.Keys
            If Not listed.Any(Function(f) String.Compare(f.LogicalName, logical, True) = 0) Then
                Throw New ServerError(3234, 16, "Logical file '" & logical & "' is not part of database '" & db & "'. Use RESTORE FILELISTONLY to list the logical file names.")
            End If
        Next
        For Each f As DbFile In listed
            ' Every file in the backup needs a MOVE here, whereas SQL Server, without MOVE,
            ' restores a file to the path recorded in the backup.
            If Not moves.ContainsKey(f.LogicalName) Then Throw New ServerError(3156, 16, "File '" & f.LogicalName & "' cannot be restored. Use WITH MOVE to identify a valid location for the file.")
        Next
        If Databases.ContainsKey(db) Then
            For Each f As DbFile In Databases(db)
                File.Delete(f.PhysicalName)
            Next
        End If
        Databases(db) = ReadBackup(backup, moves)
        SaveCatalog()
    End Sub

    Private Function RunOnDataFile(ByVal s As Session, ByVal sql As String, ByVal parameters As Dictionary(Of String, Object)) As Result
        Dim r As New Result
        Dim dataFile As String = Databases(s.Database).First(Function(f) f.Type = "D").PhysicalName
        Try
            Using cn As New SqliteConnection("Data Source=" & dataFile & ";Pooling=False")
                cn.Open()
                Using cmd As SqliteCommand = cn.CreateCommand()
                    cmd.CommandText = sql
                    For Each p As KeyValuePair(Of String, Object) In parameters
                        cmd.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        If reader.FieldCount > 0 Then
                            r.Columns = Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetName(i)).ToArray()
                            While reader.Read()
                                Dim row(reader.FieldCount - 1) As Object
                                reader.GetValues(row)
                                r.Rows.Add(row)
                            End While
                        End If
                        r.Count = If(r.Columns Is Nothing, reader.RecordsAffected, r.Rows.Count)
                    End Using
                End Using
            End Using
        Catch ex As SqliteException
            ' Every SQLite error comes back as number 50000 with SQLite's text, not under SQL
            ' Server's own error numbers.
            Throw New ServerError(50000, 16, ex.Message)
        End Try
        Return r
    End Function
End Class
