''' <summary>frmRestoreDatabase: choosing a backup and restoring it in its "BDB" and "EDB" modes.</summary>
<Collection("app")>
Public Class RestoreTests

    ''' <summary>"Restore Blank Database" for a new database, as the program reaches it from frmDSN.</summary>
    Private Shared Function OpenBlankRestore(ByVal database As String) As frmRestoreDatabase
        ' The settings name a database that does not exist yet, so connecting with 0 and clicking
        ' "Restore Blank Database" also creates it and its "_Archive" partner.
        WriteServerIni(database)
        Assert.True(ConnectDatabase(0))
        Dim options As New frmRestoreDBOption
        options.Show()
        options.btnRestoreBlankDatabase.PerformClick()
        Return WaitFor(Of frmRestoreDatabase)()
    End Function

    ''' <summary>The restore form in "EDB" mode, as LoginForm opens it for an admin of that database.</summary>
    Private Shared Function OpenAdminRestore(ByVal database As String) As frmRestoreDatabase
        WriteServerIni(database)
        ' The database already exists here, so the connection uses 1, as the admin login tests do.
        Assert.True(ConnectDatabase(1))
        Dim restore As New frmRestoreDatabase
        ' The mode is set before Show, the same "EDB" mode the login form gives an admin.
        restore.lblRestoreType.Text = "EDB"
        restore.Show()
        Return restore
    End Function

    ''' <summary>Restores the backup with the form's buttons and returns the message it ends with.</summary>
    Private Shared Function RestoreFrom(ByVal restore As frmRestoreDatabase, ByVal backup As String) As String
        ' Clearing the messages first lets the final Single call see only the message this restore
        ' produced.
        Said.Clear()
        restore.txtPath.Text = backup
        restore.cmdBackupDB.PerformClick()
        ' Right after the click, all three buttons are disabled, so the restore runs while the
        ' form keeps handling events, and nothing can be clicked again meanwhile.
        Assert.False(restore.cmdBackupDB.Enabled Or restore.cmdSelectPath.Enabled Or restore.cmdClose.Enabled)
        ' The restore is taken to be finished once the restore button is enabled again.
        WaitUntil(Function() restore.cmdBackupDB.Enabled)
        ' The other two buttons come back together with it, so the form is never left half locked.
        Assert.True(restore.cmdSelectPath.Enabled And restore.cmdClose.Enabled)
        Return Said.Single()
    End Function

    Private Shared Function LogicalNames(ByVal database As String) As String()
        ' Each catalog line holds a database name, a tab and a logical file name. The trailing tab
        ' in the match keeps "BdbShop" from also matching "BdbShop_Archive" lines; for example,
        ' "BdbShop<tab>BdbShop_log" gives "BdbShop_log".
        Return File.ReadAllLines(Path.Combine(StandIn.DataFolder, "catalog.txt")).Where(Function(l) l.StartsWith(database & vbTab)).Select(Function(l) l.Split(CChar(vbTab))(1)).ToArray()
    End Function

    <Fact>
    Public Sub SelectPath_PutsChosenBackupInPathBox_AndRestoreAsksForOne()
        RunOnUi(Sub()
                    Dim backup As String = Path.Combine(StandIn.DataFolder, "chosen.bak")
                    File.WriteAllText(backup, "")
                    Dim restore As frmRestoreDatabase = OpenAdminRestore("master")
                    ' With the path box still empty, the restore only asks for a path.
                    restore.cmdBackupDB.PerformClick()
                    Assert.Equal({"PLEASE SELECT BACKUP PATH."}, Said)

                    ' The file dialog blocks the click below until it closes, but this timer still
                    ' ticks inside its message loop, so it checks every 50 ms for the dialog and
                    ' fills it in.
                    Dim picker As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                    AddHandler picker.Tick, Sub()
                                                Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Select Database File")
                                                If dialog Is Nothing Then Return
                                                ' The timer is disposed as soon as the dialog is
                                                ' found, so it cannot fill in or click a second
                                                ' time.
                                                picker.Dispose()
                                                ' The editable combo box is the dialog's file-name
                                                ' box; typing the path there and pressing Open
                                                ' chooses the file without any user input.
                                                dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = backup
                                                dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                            End Sub
                    restore.cmdSelectPath.PerformClick()
                    ' The chosen file ends up in the path box, ready for a restore.
                    Assert.Equal(backup, restore.txtPath.Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub BlankRestore_RestoresDatabaseAndArchive_ThenItsAdminCanLogIn()
        RunOnUi(Sub()
                    CreateDatabaseWithUsers("BdbSource", "boss", "b0ss", 1001)
                    ' The second argument is the name the backup is made under; the restore only
                    ' accepts a backup whose name matches its target.
                    Dim backup As String = MakeBackup("BdbSource", "BdbShop")
                    Dim restore As frmRestoreDatabase = OpenBlankRestore("BdbShop")
                    Assert.Equal("DATABASE HAS BEEN SUCCESSFULLY RESTORED.", RestoreFrom(restore, backup))
                    ' After a blank restore, the logical files of each database carry that
                    ' database's own name, not the source's.
                    Assert.Equal({"BdbShop", "BdbShop_log"}, LogicalNames("BdbShop"))
                    Assert.Equal({"BdbShop_Archive", "BdbShop_Archive_log"}, LogicalNames("BdbShop_Archive"))
                    ' The archive holds the backup's data too: one user, from the source database.
                    Assert.Equal(1, Sql("BdbShop_Archive", "SELECT * FROM UserMaster").Rows.Count)

                    Assert.True(ConnectDatabase(1))
                    Dim login As New LoginForm
                    login.Show()
                    login.UsernameTextBox.Text = "boss"
                    login.PasswordTextBox.Text = "b0ss"
                    ' The admin stored in the backup can log in to the restored database.
                    Assert.True(login.CheckLogin())
                End Sub)
    End Sub

    <Fact>
    Public Sub BlankRestore_BackupOfAnotherDatabase_DropsBoth()
        RunOnUi(Sub()
                    CreateDatabaseWithUsers("OtherSource")
                    Dim restore As frmRestoreDatabase = OpenBlankRestore("WrongShop")
                    ' A backup made under another name is refused, and both databases created by
                    ' the button are dropped again.
                    Assert.Equal("DATABASE FILE NOT PROPER, DATABASE RESTORE FAILED", RestoreFrom(restore, MakeBackup("OtherSource", "OtherShop")))
                    Assert.False(DatabaseExists("WrongShop") Or DatabaseExists("WrongShop_Archive"))
                End Sub)
    End Sub

    <Fact>
    Public Sub BlankRestore_ArchiveInUse_SaysWhy()
        RunOnUi(Sub()
                    CreateDatabaseWithUsers("BusySource")
                    Dim backup As String = MakeBackup("BusySource", "BusyShop")
                    Dim restore As frmRestoreDatabase = OpenBlankRestore("BusyShop")
                    ' Pooling is off, so closing this connection at End Using really ends it and
                    ' leaves no busy session to disturb later tests.
                    Using other As New Data.SqlClient.SqlConnection("Data Source=" & StandIn.Server & ";Initial Catalog=BusyShop_Archive;User ID=sa;password=" & StandIn.Password & ";Pooling=False")
                        other.Open()
                        ' While this connection holds the archive open, the restore fails with the
                        ' server's "in use" text.
                        Assert.Contains("in use", RestoreFrom(restore, backup))
                    End Using
                End Sub)
    End Sub

    <Fact>
    Public Sub BlankRestore_FileThatIsNoBackup_DropsBoth()
        RunOnUi(Sub()
                    Dim notBackup As String = Path.Combine(StandIn.DataFolder, "notes.bak")
                    ' A text file with a .bak ending is not a backup, so the server rejects it
                    ' during the restore.
                    File.WriteAllText(notBackup, "not a backup")
                    Dim restore As frmRestoreDatabase = OpenBlankRestore("BadFileShop")
                    ' The server's error text comes first, so only the fixed ending of the message
                    ' is matched.
                    Assert.EndsWith(" DATABASE RESTORE FAILED. PLEASE TRY AGAIN", RestoreFrom(restore, notBackup))
                    Assert.False(DatabaseExists("BadFileShop") Or DatabaseExists("BadFileShop_Archive"))
                End Sub)
    End Sub

    <Fact>
    Public Sub AdminRestore_MainDatabase_ReplacesItsData_OnlyFromItsOwnBackup()
        RunOnUi(Sub()
                    CreateDatabaseWithUsers("EdbShop", "boss", "b0ss", 1001)
                    CreateDatabaseWithUsers("EdbSource", "boss", "b0ss", 1001, "new", "n3w", 1001)
                    Dim restore As frmRestoreDatabase = OpenAdminRestore("EdbShop")
                    ' A backup made under another name is refused before any data is replaced.
                    Assert.Equal("DATABASE FILE NOT PROPER, DATABASE RESTORE FAILED", RestoreFrom(restore, MakeBackup("EdbSource", "OtherShop")))
                    Assert.Equal("DATABASE HAS BEEN SUCCESSFULLY RESTORED.", RestoreFrom(restore, MakeBackup("EdbSource", "EdbShop")))
                    ' Two users means the data now comes from EdbSource, which replaced EdbShop's
                    ' single user.
                    Assert.Equal(2, Sql("EdbShop", "SELECT * FROM UserMaster").Rows.Count)
                End Sub)
    End Sub

    <Fact>
    Public Sub AdminRestore_ArchiveAndValidation_RestoreTheArchiveWithOppositeNameChecks()
        RunOnUi(Sub()
                    CreateDatabaseWithUsers("ValShop")
                    CreateDatabaseWithUsers("ValShop_Archive")
                    CreateDatabaseWithUsers("ValSource", "boss", "b0ss", 1001)
                    Dim archiveBackup As String = MakeBackup("ValSource", "ValShop_Archive")
                    Dim restore As frmRestoreDatabase = OpenAdminRestore("ValShop")
                    ' Choosing the archive restores into "ValShop_Archive", which accepts a backup
                    ' made under that name.
                    restore.rdArchiveDatabase.Checked = True
                    Assert.Equal("DATABASE HAS BEEN SUCCESSFULLY RESTORED.", RestoreFrom(restore, archiveBackup))
                    Assert.Equal(1, Sql("ValShop_Archive", "SELECT * FROM UserMaster").Rows.Count)

                    restore.rdValidation.Checked = True
                    ' In validation mode, the very same archive backup is refused, because this
                    ' mode checks the backup against the main name instead.
                    Assert.Equal("DATABASE FILE NOT PROPER, DATABASE RESTORE FAILED", RestoreFrom(restore, archiveBackup))
                    Assert.Equal("DATABASE HAS BEEN SUCCESSFULLY RESTORED.", RestoreFrom(restore, MakeBackup("ValSource", "ValShop")))
                    ' In validation mode, the backup made under "ValShop" goes into the archive
                    ' and keeps its logical names "ValShop" and "ValShop_log".
                    Assert.Equal({"ValShop", "ValShop_log"}, LogicalNames("ValShop_Archive"))
                    ' The main database still has no users, so validation left it untouched.
                    Assert.Equal(0, Sql("ValShop", "SELECT * FROM UserMaster").Rows.Count)
                End Sub)
    End Sub
End Class
