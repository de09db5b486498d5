Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Module modMain
    '//Veriables Decalaration
    Public strUserName As String
    Public lngUserId As Long
    Public lngUserGroup As Long
    Public lngCompanyId As Long
    Public lngBranchId As Long
    ''' <summary>
    ''' These arrays have no bounds here and are Nothing until assigned or ReDimmed.
    ''' </summary>
    Public blnUserAddRight() As Boolean
    Public blnUserEditRight() As Boolean
    Public blnUserDeleteRight() As Boolean
    Public strUserMenuName() As String
    Public strAL As String
    Public strAR As String
    Public strAC As String
    Public strFirst As String
    Public strPrev As String
    Public strNext As String
    Public strLast As String
    Public strFormName As String
    Public strValue As String
    Public strRptSiteCode As String
    Public strRptMaterialCategoryCode As String
    Public strRptMaterialCode As String
    Public strRptMonth As String
    Public strRptYear As String
    Public StrReportName As String
    Public intTotalParameter As Integer
    ''' <summary>
    ''' ConnectDatabase builds both strings from Server.ini; the master one serves the sys.databases
    ''' lookup, the other serves UserMaster queries.
    ''' </summary>
    Public strMasterConnectionString As String
    Public strDBConnectionString As String
    Public strCRReportParameter(50) As String
    ''' <summary>
    ''' Must stay above strEnCryptionKey: field initializers run in order, and GenKey(0) would
    ''' otherwise return Nothing as the key.
    ''' </summary>
    Public intEncryptLength As Integer = 25
    Public strEnCryptionKey As String = GenKey(intEncryptLength)


    ''' <summary>
    ''' Encrypt and Decrypt refill this on each call; DES needs an 8-byte key, and the 8-byte IV
    ''' matches its block size.
    ''' </summary>
    Private key As Byte() = {}
    Private IV As Byte() = {&H26, &H37, &HCE, &H30, &H1C, &H40, &H14, &H10}
    Private stringKey As String = "<ENCRYPTION_KEY>"

    ''' <summary>
    ''' Reads Server.ini, rebuilds both connection strings, then test-opens the master database when
    ''' intDBType is 0 or the application database otherwise; any error returns False.
    ''' </summary>
    Public Function ConnectDatabase(Optional ByVal intDBType As Integer = 1) As Boolean
        On Error GoTo Err_Handler
        Dim counter As Integer = 0
        ' Read the file line by line.
        Dim file As System.IO.StreamReader = System.IO.File.OpenText(Application.StartupPath & "\Server.ini")
        While file.Peek() <> -1
            ' Lines map by position: server, database, user, password; a shorter file leaves the
            ' rest at their modDeclaration defaults.
            If counter = 0 Then
                strServerName = (file.ReadLine)
            ElseIf counter = 1 Then
                strDatabaseName = (file.ReadLine)
            ElseIf counter = 2 Then
                strDatabaseUserName = (file.ReadLine)
            ElseIf counter = 3 Then
                strDatabasePassword = (file.ReadLine)
            End If
            counter = counter + 1
        End While
        file.Close()

        strMasterConnectionString = "Data Source=" & strServerName & ";Initial Catalog=master;Persist Security Info=True;User ID=" & strDatabaseUserName & ";password=" & strDatabasePassword & ";Connect Timeout=30;"
        strDBConnectionString = "Data Source=" & strServerName & ";Initial Catalog=" & strDatabaseName & ";Persist Security Info=True;User ID=" & strDatabaseUserName & ";password=" & strDatabasePassword & ";Connect Timeout=30;"

        Dim cnReccontSetupDatabase As SqlClient.SqlConnection
        If intDBType = 0 Then
            cnReccontSetupDatabase = New SqlConnection(strMasterConnectionString)
        Else
            cnReccontSetupDatabase = New SqlConnection(strDBConnectionString)
        End If


        cnReccontSetupDatabase.Open()
        If cnReccontSetupDatabase.State = ConnectionState.Open Then
            ConnectDatabase = True
        Else
            ConnectDatabase = False
        End If
        cnReccontSetupDatabase.Close()
        Exit Function
Err_Handler:
        Return False
    End Function

    'Use For Decryption
    Public Function DeCryption(ByVal strEncrypted) As Object

        Dim iLoopVar As Object
        Dim strDecrypted As Object = ""
        ' Each character is XORed with the key character at the same position, wrapping: with 25
        ' key chars, position 26 uses ((26-1) Mod 25)+1 = 1; XOR undoes itself, so this also
        ' encrypts.
        For iLoopVar = 1 To Len(strEncrypted)
            strDecrypted = strDecrypted & Chr(Asc(Mid$(strEnCryptionKey, ((iLoopVar - 1) Mod Len(strEnCryptionKey)) + 1, 1)) Xor Asc(Mid(strEncrypted, iLoopVar, 1)))
        Next
        Return strDecrypted

    End Function

    Public Function GenKey(ByVal iKeyLength)
        Dim iLoopVar
        Dim KeyLowerBound As Object = 35
        Dim GenKeyStr
        Dim KeyUpperBound As Object = 96

        For iLoopVar = 1 To iKeyLength
            ' Int(62 * Rnd() + 35) yields codes 35 to 96, since Rnd is below 1; Rnd = 0.5 gives
            ' Int(66) = 66. A length of 0 leaves GenKeyStr unset and returns Nothing.
            GenKeyStr = GenKeyStr & Chr(Int((((KeyUpperBound - KeyLowerBound) + 1) * Rnd()) + KeyLowerBound)) & ""
        Next

        Return GenKeyStr
    End Function

    ''' <summary>
    ''' Reverses Encrypt: Base64 text is decoded, DES-decrypted with the same key and IV, and read
    ''' as UTF-8; bad Base64 or padding returns Nothing.
    ''' </summary>
    Public Function Decrypt(ByVal stringToDecrypt As String) As String
        Dim inputByteArray As Byte()
        ReDim inputByteArray(stringToDecrypt.Length)
        Try
            key = System.Text.Encoding.UTF8.GetBytes(Left(stringKey, 8))
            Dim des As New DESCryptoServiceProvider()
            inputByteArray = Convert.FromBase64String(stringToDecrypt)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Return (encoding.GetString(ms.ToArray()))
        Catch e As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' With a fixed key and IV the output is the same for the same input, which lets CheckLogin
    ''' match stored LoginName and UserPassword values by equality; a 5-byte input pads to 8 bytes
    ''' and 12 Base64 chars.
    ''' </summary>
    Public Function Encrypt(ByVal stringToEncrypt As String) As String
        Try
            key = System.Text.Encoding.UTF8.GetBytes(Left(stringKey, 8))
            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte
            inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Without FlushFinalBlock the final padded block is never written to ms.
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray())
        Catch e As Exception
            Return e.Message
        End Try
    End Function

End Module
