''' <summary>The splash, the connection form, the restore options and the admin login.</summary>
<Collection("app")>
Public Class ConnectionTests

    <Fact>
    Public Sub Splash_WithoutServerIni_OpensConnectionForm()
        RunOnUi(Sub()
                    ' Removing the settings file first leaves the splash with nothing to connect
                    ' with, so it has to hand over to frmDSN rather than to the restore options.
                    File.Delete(IniPath)
                    Dim splash As New frmSplash
                    splash.Show()
                    Assert.True(splash.ProgressBar1.Visible)
                    ' The splash moves on by itself, while its progress bar shows, so the test
                    ' waits for frmDSN to appear instead of expecting it at once.
                    WaitFor(Of frmDSN)()
                    Assert.False(IsOpen(Of frmRestoreDBOption)())
                End Sub)
    End Sub

    <Fact>
    Public Sub ConnectionForm_EmptyBox_AsksForItAndWritesNothing()
        RunOnUi(Sub()
                    ' The file is deleted first so that the check at the end proves this click
                    ' wrote nothing, rather than finding a file left behind by an earlier test.
                    File.Delete(IniPath)
                    Dim dsn As New frmDSN
                    dsn.Show()
                    dsn.txtServerName.Text = StandIn.Server
                    dsn.txtUserName.Text = "sa"
                    dsn.txtPassword.Text = StandIn.Password
                    ' The database box is the only field left empty, so this case checks that an
                    ' empty database name alone is refused with a prompt.
                    dsn.cmdConnect.PerformClick()
                    Assert.Equal({"PLEASE ENTER DATABASE NAME."}, Said)
                    Assert.False(File.Exists(IniPath))
                End Sub)
    End Sub

    <Fact>
    Public Sub ConnectionForm_NoServer_WritesServerIniAndStays()
        RunOnUi(Sub()
                    Dim dsn As New frmDSN
                    dsn.Show()
                    ' The part after the comma gives the port, so the server name points at port
                    ' 1, where the test expects nothing to answer.
                    dsn.txtServerName.Text = "127.0.0.1,1"
                    dsn.txtDatabaseName.Text = "Shop"
                    dsn.txtUserName.Text = "sa"
                    dsn.txtPassword.Text = "secret"
                    dsn.cmdConnect.PerformClick()
                    ' The four boxes are saved one per line, in the order server, database, user,
                    ' password, before the connection is tried, so a failed connection still
                    ' leaves them stored.
                    Assert.Equal({"127.0.0.1,1", "Shop", "sa", "secret"}, File.ReadAllLines(IniPath))
                    Assert.Equal({"CONNECTION FAILED. PLEASE CHECK THE SETTINGS."}, Said)
                    Assert.True(dsn.Visible And Not dsn.IsDisposed)
                End Sub)
    End Sub

    <Fact>
    Public Sub ConnectionForm_ConnectsToMasterForNewDatabase_OpensRestoreOptions()
        RunOnUi(Sub()
                    Dim dsn As New frmDSN
                    dsn.Show()
                    dsn.txtServerName.Text = StandIn.Server
                    ' The database does not exist yet, so the form can only succeed by connecting
                    ' to master, as the test name says.
                    dsn.txtDatabaseName.Text = "NotYetThere"
                    dsn.txtUserName.Text = "sa"
                    ' A wrong password first shows that a failed attempt leaves the form usable
                    ' for a second try with the same boxes.
                    dsn.txtPassword.Text = "wrong"
                    dsn.cmdConnect.PerformClick()
                    Assert.Equal({"CONNECTION FAILED. PLEASE CHECK THE SETTINGS."}, Said)
                    dsn.txtPassword.Text = StandIn.Password
                    dsn.cmdConnect.PerformClick()
                    WaitFor(Of frmRestoreDBOption)()
                    ' The single message is the one from the first, failed attempt, so the
                    ' successful connection adds no message of its own.
                    Assert.Equal(1, Said.Count)
                End Sub)
    End Sub

    <Fact>
    Public Sub Splash_ConnectsToDatabase_OpensRestoreOptions()
        RunOnUi(Sub()
                    CreateDatabaseWithUsers("SplashShop")
                    WriteServerIni("SplashShop")
                    Dim splash As New frmSplash
                    splash.Show()
                    WaitFor(Of frmRestoreDBOption)()
                    Assert.False(IsOpen(Of frmDSN)())
                End Sub)
    End Sub

    <Fact>
    Public Sub SplashClick_ConnectsToDatabase_OpensLogin()
        RunOnUi(Sub()
                    CreateDatabaseWithUsers("ClickShop")
                    WriteServerIni("ClickShop")
                    Dim splash As New frmSplash
                    splash.Show()
                    ' A form has no PerformClick, and Control.OnClick is protected, so reflection
                    ' raises the click on the splash; this click makes it open the login instead
                    ' of the restore options.
                    GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(splash, {EventArgs.Empty})
                    WaitFor(Of LoginForm)()
                    Assert.False(IsOpen(Of frmRestoreDBOption)())
                End Sub)
    End Sub

    <Fact>
    Public Sub RestoreBlank_CreatesDatabaseAndArchive_OnlyWhenNew()
        RunOnUi(Sub()
                    WriteServerIni("BlankShop")
                    ' The tests pass 0 while the named database does not exist yet, and 1 once it
                    ' does.
                    Assert.True(ConnectDatabase(0))
                    Dim options As New frmRestoreDBOption
                    options.Show()
                    options.btnRestoreBlankDatabase.PerformClick()
                    Dim restore As frmRestoreDatabase = WaitFor(Of frmRestoreDatabase)()
                    ' "BDB" is the blank-restore mode; in it the main-database choice is hidden
                    ' because both databases are restored together.
                    Assert.Equal("BDB", restore.lblRestoreType.Text)
                    Assert.False(restore.rdMainDatabase.Visible)
                    ' Clicking the button already creates the database and its "_Archive" partner,
                    ' before any backup has been chosen.
                    Assert.True(DatabaseExists("BlankShop") And DatabaseExists("BlankShop_Archive"))

                    Dim again As New frmRestoreDBOption
                    again.Show()
                    ' A fresh options form on the same settings now finds the database, so it
                    ' refuses with a message and does not create it again.
                    again.btnRestoreBlankDatabase.PerformClick()
                    Assert.Equal({"DATABASE ALREADY EXISTS."}, Said)
                End Sub)
    End Sub

    <Fact>
    Public Sub RestoreExisting_OpensLogin_OnlyWhenDatabaseExists()
        RunOnUi(Sub()
                    WriteServerIni("ExistingShop")
                    Assert.True(ConnectDatabase(0))
                    Dim options As New frmRestoreDBOption
                    options.Show()
                    options.btnRestoreExistingDatabase.PerformClick()
                    ' The database does not exist yet, so the click only shows a message and no
                    ' login opens.
                    Assert.Equal({"DATABASE DOESNOT EXISTS."}, Said)
                    Assert.False(IsOpen(Of LoginForm)())

                    CreateDatabaseWithUsers("ExistingShop")
                    ' The same options form is clicked again once the database exists, which shows
                    ' it checks the server on every click rather than once.
                    options.btnRestoreExistingDatabase.PerformClick()
                    WaitFor(Of LoginForm)()
                End Sub)
    End Sub

    <Fact>
    Public Sub Login_MissingDatabase_OpensRestore()
        RunOnUi(Sub()
                    WriteServerIni("GoneShop")
                    Assert.True(ConnectDatabase(0))
                    Dim login As New LoginForm
                    login.Show()
                    ' When the configured database is missing, the login form sends the user
                    ' straight to the restore form.
                    WaitFor(Of frmRestoreDatabase)()
                End Sub)
    End Sub

    <Fact>
    Public Sub Login_ServerRefusesMasterConnection_SaysWhyAndStays()
        RunOnUi(Sub()
                    WriteServerIni("RefusedShop", "wrong")
                    ' A wrong password stored in the settings makes even the master connection
                    ' fail.
                    Assert.False(ConnectDatabase(0))
                    Dim login As New LoginForm
                    login.Show()
                    ' The server's own error text reaches the message, which is why only "Login
                    ' failed" is matched and not the whole wording.
                    Assert.Contains("Login failed", Said.Single())
                    Assert.True(login.Visible And Not login.IsDisposed)
                End Sub)
    End Sub

    <Fact>
    Public Sub Ciphers_KeySpansItsRange_LongTextRoundTrips_BadTextDecryptsToNothing()
        ' The key must hold more than one distinct character, and each character must lie between
        ' "#" and "`".
        Assert.True(strEnCryptionKey.Distinct().Count() > 1 And strEnCryptionKey.All(Function(c) c >= "#"c And c <= "`"c))
        Dim text As String = "a text longer than the twenty-five character key"
        ' Applying DeCryption twice gives the text back, so the one function both encodes and
        ' decodes, and a long text covers positions well into the string.
        Assert.Equal(text, CStr(DeCryption(DeCryption(text))))
        ' Input that is not valid base64 decrypts to Nothing instead of throwing.
        Assert.Null(Decrypt("not base64!"))
        Assert.Equal("b0ss", Decrypt(Encrypt("b0ss")))
    End Sub

    <Fact>
    Public Sub Login_Admin_OpensRestoreInEDBMode()
        RunOnUi(Sub()
                    ' The arguments after the name create a user, its password and the number
                    ' 1001.
                    CreateDatabaseWithUsers("AdminShop", "boss", "b0ss", 1001)
                    WriteServerIni("AdminShop")
                    Assert.True(ConnectDatabase(1))
                    Dim login As New LoginForm
                    login.Show()
                    login.UsernameTextBox.Text = "boss"
                    login.PasswordTextBox.Text = "b0ss"
                    login.cmdLogin.PerformClick()
                    Dim restore As frmRestoreDatabase = WaitFor(Of frmRestoreDatabase)()
                    Assert.Equal("EDB", restore.lblRestoreType.Text)
                    ' In "EDB" mode all three restore choices are offered: the main database, the
                    ' archive and validation.
                    Assert.True(restore.rdMainDatabase.Visible And restore.rdArchiveDatabase.Visible And restore.rdValidation.Visible)
                    ' A successful admin login shows no message at all.
                    Assert.Empty(Said)
                End Sub)
    End Sub

    <Fact>
    Public Sub Login_RefusesEmptyBoxesWrongPasswordAndNonAdmin()
        RunOnUi(Sub()
                    ' "boss" is created with 1001 and "clerk" with 5; only the first is let
                    ' through further down.
                    CreateDatabaseWithUsers("ClerkShop", "boss", "b0ss", 1001, "clerk", "c1erk", 5)
                    WriteServerIni("ClerkShop")
                    Assert.True(ConnectDatabase(1))
                    Dim login As New LoginForm
                    login.Show()
                    ' Each click fills one more condition, so the four messages trace the checks
                    ' in order: empty name, then empty password, then "boss" with clerk's
                    ' password, then clerk's correct login refused as not an admin.
                    login.cmdLogin.PerformClick()
                    login.UsernameTextBox.Text = "boss"
                    login.cmdLogin.PerformClick()
                    login.PasswordTextBox.Text = "c1erk"
                    login.cmdLogin.PerformClick()
                    login.UsernameTextBox.Text = "clerk"
                    login.cmdLogin.PerformClick()
                    Assert.Equal({"PLEASE ENTER USER NAME.", "PLEASE ENTER USER PASSWORD.", "INVALID USER NAME OR PASSWORD.", "ONLY ADMIN USER CAN LOGIN."}, Said)
                    Assert.False(IsOpen(Of frmRestoreDatabase)())
                End Sub)
    End Sub
End Class
