Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

''' <summary>Starts the SQL Server stand-in (stubs/SqlServer) before the tests and stops it after them.</summary>
Public Class StandIn
    Implements IDisposable

    Public Const Password As String = "Test#Pass1"
    Public Shared Server As String
    Public Shared DataFolder As String
    Private ReadOnly Process As Process

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        DataFolder = Path.Combine(Path.GetTempPath(), "dbrestore-tests-" & port)
        Server = "127.0.0.1," & port
        Dim dll As String = Path.Combine(root, "stubs", "SqlServer", "bin", "Release", "net10.0", "SqlServer.dll")
        Process = Process.Start(New ProcessStartInfo("dotnet", """" & dll & """ " & port & " """ & DataFolder & """ " & Password) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Process.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Kill()
        Directory.Delete(DataFolder, True)
    End Sub
End Class

''' <summary>
''' xUnit creates one StandIn for all test classes in the collection named app and disposes it after
''' the last of them.
''' </summary>
<CollectionDefinition("app")>
Public Class AppCollection
    Implements ICollectionFixture(Of StandIn)
End Class

''' <summary>Drives the program's forms on one thread of their own, as the program does.</summary>
Public Module AppDriver
    Public ReadOnly IniPath As String = Application.StartupPath & "\Server.ini"
    ''' <summary>The texts of the message boxes shown, each closed when it was read.</summary>
    Public Said As New List(Of String)
    ''' <summary>
    ''' The text field is read by reflection from MessageBox's non-public form type, so that
    ''' CloseMessageBoxes can both recognise such a form and read what it says.
    ''' </summary>
    Private ReadOnly TextField As FieldInfo = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic).GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>
    ''' Timer ticks run only while the UI thread pumps messages, as inside a MsgBox or in WaitUntil.
    ''' A failure on that thread is rethrown on the caller, and every form left open is disposed, so
    ''' each run starts with none.
    ''' </summary>
    Public Sub RunOnUi(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Dim closer As New Windows.Forms.Timer With {.Interval = 20, .Enabled = True}
                                 AddHandler closer.Tick, AddressOf CloseMessageBoxes
                                 Try
                                     body()
                                 Catch ex As Exception
                                     failure = ex
                                 Finally
                                     closer.Dispose()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                         f.Dispose()
                                     Next
                                 End Try
                             End Sub)
        Said.Clear()
        SqlConnection.ClearAllPools()
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TextField.DeclaringType.IsInstanceOfType(f) AndAlso f.Visible Then
                Said.Add(CStr(TextField.GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' DoEvents keeps the UI thread pumping, so the closer timer and form events run while this
    ''' waits; a timeout lists every message box text seen so far.
    ''' </summary>
    Public Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("the program did not get there in " & seconds & " s; messages: " & String.Join(" | ", Said))
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>The shown, undisposed form of that type, once there is one.</summary>
    Public Function WaitFor(Of T As Form)() As T
        Dim found As T = Nothing
        WaitUntil(Function()
                      found = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible AndAlso Not f.IsDisposed)
                      Return found IsNot Nothing
                  End Function)
        Return found
    End Function

    Public Function IsOpen(Of T As Form)() As Boolean
        Return Application.OpenForms.OfType(Of T).Any(Function(f) f.Visible AndAlso Not f.IsDisposed)
    End Function

    ''' <summary>
    ''' The lines go in the order frmDSN writes them: server, database, user, password.
    ''' </summary>
    Public Sub WriteServerIni(ByVal database As String, Optional ByVal password As String = StandIn.Password)
        File.WriteAllLines(IniPath, {StandIn.Server, database, "sa", password})
    End Sub

    ''' <summary>Runs one statement on the stand-in, in the given database, with @p0, @p1, ... as parameters.</summary>
    Public Function Sql(ByVal database As String, ByVal text As String, ByVal ParamArray values As Object()) As DataTable
        ' With pooling off, each call's session ends when the connection is disposed, so it does
        ' not hold the database afterwards.
        Using cn As New SqlConnection("Data Source=" & StandIn.Server & ";Initial Catalog=" & database & ";User ID=sa;password=" & StandIn.Password & ";Pooling=False")
            Dim adapter As New SqlDataAdapter(text, cn)
            For i As Integer = 0 To values.Length - 1
                adapter.SelectCommand.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    Public Function DatabaseExists(ByVal database As String) As Boolean
        Return Sql("master", "SELECT name FROM sys.databases WHERE name = @p0", database).Rows.Count > 0
    End Function

    ''' <summary>Creates the database with a UserMaster table of one user a (login, password, group) triple.</summary>
    Public Sub CreateDatabaseWithUsers(ByVal database As String, ByVal ParamArray users As Object())
        Sql("master", "CREATE DATABASE [" & database & "]")
        Sql(database, "CREATE TABLE UserMaster (UserId INTEGER, UserName TEXT, LoginName TEXT, UserPassword TEXT, UserGroupId INTEGER)")
        ' Users come in triples, and UserId is the triple's starting index: ("admin", "pw", 1) at
        ' index 0 gives the row (0, "admin", Encrypt("admin"), Encrypt("pw"), 1). An incomplete
        ' last triple throws IndexOutOfRangeException.
        For i As Integer = 0 To users.Length - 1 Step 3
            Sql(database, "INSERT INTO UserMaster VALUES (@p0, @p1, @p2, @p3, @p4)", i, users(i), modMain.Encrypt(users(i)), modMain.Encrypt(users(i + 1)), users(i + 2))
        Next
    End Sub

    ''' <summary>A backup of the database in the stand-in's format: a zip of its files named by logical name.</summary>
    Public Function MakeBackup(ByVal database As String, ByVal logicalName As String) As String
        ' The GUID keeps repeated backups from colliding, and the data folder is removed by
        ' StandIn.Dispose.
        Dim backup As String = Path.Combine(StandIn.DataFolder, logicalName & "-" & Guid.NewGuid().ToString("N") & ".bak")
        Using zip As ZipArchive = ZipFile.Open(backup, ZipArchiveMode.Create)
            ' The entry names give the restored files their logical names, so MakeBackup("Shop",
            ' "Old") yields Old and Old_log.
            zip.CreateEntryFromFile(Path.Combine(StandIn.DataFolder, database & ".mdf"), logicalName & ".mdf")
            zip.CreateEntryFromFile(Path.Combine(StandIn.DataFolder, database & "_log.ldf"), logicalName & "_log.ldf")
        End Using
        Return backup
    End Function
End Module
