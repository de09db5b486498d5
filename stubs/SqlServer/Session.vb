' Stand-in for Microsoft SQL Server, for running DBRestore on machines that have none.
' One Session is one client connection: it speaks the TDS messages that SqlClient sends
' (PRELOGIN, LOGIN7, SQL batches, RPC calls of sp_executesql) and answers with TDS tokens.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Run reads one whole message at a time and sends exactly one reply for each, until the client
''' disconnects, a login fails or reading fails; after that the session leaves the engine. SQL
''' batches and sp_executesql calls both go through Answer to Engine.Execute, and a ServerError that
''' Execute throws comes back as an ERROR token, not as a dropped connection.
''' </summary>
Public Class Session
    Public ReadOnly Spid As Integer
    Public Database As String = "master"
    Private ReadOnly Engine As Engine
    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As NetworkStream

    Public Sub New(ByVal engine As Engine, ByVal client As TcpClient, ByVal spid As Integer)
        Me.Engine = engine
        Me.Client = client
        Me.Spid = spid
        Stream = client.GetStream()
    End Sub

    Public Sub Close()
        Client.Close()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim payload As Byte() = ReadMessage(type)
                If payload Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Send(PreLoginReply())
                    Case &H10 : If Not Login(payload) Then Exit Do
                    Case &H1 : Answer(Encoding.Unicode.GetString(payload, AllHeaders(payload), payload.Length - AllHeaders(payload)), New Dictionary(Of String, Object), False)
                    Case &H3 : Rpc(payload)
                    ' Any other message type, a transaction manager request among them, gets a
                    ' bare DONE and nothing else happens, whereas SQL Server acts on such a
                    ' request.
                    Case Else : Dim w As New TokenWriter : w.Done(&H0, 0, 0) : Send(w)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            Engine.Leave(Me)
            Client.Close()
        End Try
    End Sub

    ' A message is one or more packets; the last has bit 0 of its status set.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(header) Then Return Nothing
            type = header(0)
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not ReadFull(body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFull(ByVal buffer As Byte()) As Boolean
        Dim got As Integer = 0
        While got < buffer.Length
            Dim n As Integer = Stream.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    Private Sub Send(ByVal w As TokenWriter, Optional ByVal type As Byte = &H4)
        Dim data As Byte() = w.ToArray()
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size >= data.Length
            Dim packet(size + 7) As Byte
            packet(0) = type
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(5) = CByte(Spid And &HFF)
            Array.Copy(data, offset, packet, 8, size)
            Stream.Write(packet, 0, packet.Length)
            offset += size
        Loop Until offset >= data.Length
    End Sub

    ' VERSION, ENCRYPTION (2 = not supported, so no TLS), INSTOPT, THREADID, MARS.
    Private Function PreLoginReply() As TokenWriter
        Dim w As New TokenWriter
        Dim options As Byte()() = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            w.Bytes(New Byte() {CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length)})
            offset += options(i).Length
        Next
        w.Byte(&HFF)
        For Each o As Byte() In options
            w.Bytes(o)
        Next
        Return w
    End Function

    Private Function Login(ByVal p As Byte()) As Boolean
        Dim user As String = LoginString(p, 40, False)
        Dim password As String = LoginString(p, 44, True)
        Dim database As String = LoginString(p, 68, False)
        If database = "" Then database = "master"
        Dim w As New TokenWriter
        If Not Engine.CheckLogin(user, password) Then
            w.ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
        ElseIf Not Engine.Exists(database) Then
            w.ErrorToken(4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
        Else
            Me.Database = Engine.CanonicalName(database)
            w.EnvChange(1, Me.Database, "master")
            w.Byte(&HE3) : w.Word(8) : w.Byte(7) : w.Byte(5) : w.Bytes(TokenWriter.Collation) : w.Byte(0)
            Dim prog As String = "Microsoft SQL Server"
            w.Byte(&HAD) : w.Word(10 + prog.Length * 2) : w.Byte(1) : w.Bytes(New Byte() {&H74, 0, 0, 4})
            w.BVarChar(prog) : w.Bytes(New Byte() {11, 0, 0, 0})
            ' The packet size is always reported as 4096, whatever the client asked for, where SQL
            ' Server can agree to a size the client requests.
            w.EnvChange(4, "4096", "4096")
            w.Done(&H0, 0, 0)
            Send(w)
            Return True
        End If
        w.Done(&H2, 0, 0)
        Send(w)
        Return False
    End Function

    ' The password's bytes are sent with their nibbles swapped and then XOR A5.
    Private Shared Function LoginString(ByVal p As Byte(), ByVal at As Integer, ByVal password As Boolean) As String
        Dim offset As Integer = BitConverter.ToUInt16(p, at)
        Dim chars As Integer = BitConverter.ToUInt16(p, at + 2)
        Dim bytes(chars * 2 - 1) As Byte
        Array.Copy(p, offset, bytes, 0, bytes.Length)
        If password Then
            For i As Integer = 0 To bytes.Length - 1
                Dim b As Integer = bytes(i) Xor &HA5
                bytes(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
            Next
        End If
        Return Encoding.Unicode.GetString(bytes)
    End Function

    Private Shared Function AllHeaders(ByVal p As Byte()) As Integer
        Return CInt(BitConverter.ToUInt32(p, 0))
    End Function

    ' RPC: only sp_executesql (procedure id 10): @stmt, @params, then the statement's parameters.
    Private Sub Rpc(ByVal p As Byte())
        Dim pos As Integer = AllHeaders(p)
        Dim nameLength As Integer = BitConverter.ToUInt16(p, pos)
        pos += 2
        Dim procName As String = "sp_executesql"
        If nameLength = &HFFFF Then
            If BitConverter.ToUInt16(p, pos) <> 10 Then procName = "#" & BitConverter.ToUInt16(p, pos)
            pos += 2
        Else
            procName = Encoding.Unicode.GetString(p, pos, nameLength * 2)
            pos += nameLength * 2
        End If
        pos += 2
        Dim values As New List(Of Object)
        Dim parameters As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        While pos < p.Length
            Dim name As String = Encoding.Unicode.GetString(p, pos + 1, p(pos) * 2)
            pos += 1 + p(pos) * 2 + 1
            Dim value As Object = ReadValue(p, pos)
            values.Add(value)
            If values.Count > 2 Then parameters(name) = value
        End While
        If String.Compare(procName, "sp_executesql", True) <> 0 Then
            Dim w As New TokenWriter
            w.ErrorToken(2812, 16, "Could not find stored procedure '" & procName & "'.")
            w.Done(&H2, &HE0, 0, &HFE)
            Send(w)
        Else
            Answer(CStr(values(0)), parameters, True)
        End If
    End Sub

    ' The parameter types that SqlClient sends for the values used here: INTN and NVARCHAR.
    Private Shared Function ReadValue(ByVal p As Byte(), ByRef pos As Integer) As Object
        Dim type As Byte = p(pos)
        Select Case type
            Case &H26
                Dim length As Integer = p(pos + 2)
                pos += 3 + length
                Select Case length
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CInt(p(pos - 1))
                    Case 2 : Return CInt(BitConverter.ToInt16(p, pos - 2))
                    Case 4 : Return BitConverter.ToInt32(p, pos - 4)
                    Case Else : Return BitConverter.ToInt64(p, pos - 8)
                End Select
            Case &HE7, &HEF
                Dim length As Integer = BitConverter.ToUInt16(p, pos + 8)
                pos += 10
                If length = &HFFFF Then Return DBNull.Value
                pos += length
                Return Encoding.Unicode.GetString(p, pos - length, length)
            Case Else
                ' Any other parameter type ends the session, because Run treats an IOException as
                ' a lost connection; SQL Server accepts every parameter type.
                Throw New IOException("parameter type " & type & " is not supported")
        End Select
    End Function

    Private Sub Answer(ByVal sql As String, ByVal parameters As Dictionary(Of String, Object), ByVal rpc As Boolean)
        Dim w As New TokenWriter
        Dim status As UShort = &H10
        Try
            Dim result As Engine.Result = Engine.Execute(Me, sql.Trim(), parameters)
            If result.Columns IsNot Nothing Then w.Table(result.Columns, result.Rows)
            w.Done(If(result.Count < 0, &H0US, &H10US), If(result.Columns Is Nothing, &HC3US, &HC1US), Math.Max(result.Count, 0), If(rpc, &HFF, &HFD))
            status = 0
        Catch ex As Engine.ServerError
            w.ErrorToken(ex.Number, ex.Severity, ex.Message)
            status = 2
            If Not rpc Then w.Done(&H2, &HC1, 0)
        End Try
        If rpc Then
            w.Byte(&H79) : w.UInt(0)
            w.Done(status, &HE0, 0, &HFE)
        End If
        Send(w)
    End Sub
End Class

''' <summary>Writes TDS tokens in the little-endian layout of TDS 7.4.</summary>
Public Class TokenWriter
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly Buffer As New MemoryStream

    Public Function ToArray() As Byte()
        Return Buffer.ToArray()
    End Function

    Public Sub [Byte](ByVal b As Byte)
        Buffer.WriteByte(b)
    End Sub

    Public Sub Bytes(ByVal b As Byte())
        Buffer.Write(b, 0, b.Length)
    End Sub

    Public Sub Word(ByVal v As Integer)
        Bytes(BitConverter.GetBytes(CUShort(v)))
    End Sub

    Public Sub UInt(ByVal v As UInteger)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub BVarChar(ByVal s As String)
        [Byte](CByte(s.Length))
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        [Byte](&HE3)
        Word(3 + (newValue.Length + oldValue.Length) * 2)
        [Byte](type)
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    Public Sub Done(ByVal status As UShort, ByVal command As UShort, ByVal count As Long, Optional ByVal token As Byte = &HFD)
        [Byte](token)
        Word(status)
        Word(command)
        Bytes(BitConverter.GetBytes(count))
    End Sub

    Public Sub ErrorToken(ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
        Dim server As String = "SqlServer"
        [Byte](&HAA)
        Word(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4)
        Bytes(BitConverter.GetBytes(number))
        [Byte](1)
        [Byte](severity)
        Word(message.Length)
        Bytes(Encoding.Unicode.GetBytes(message))
        BVarChar(server)
        BVarChar("")
        UInt(1)
    End Sub

    ' Columns are typed from their values: bigint (INTN 8), int (INTN 4), float (FLTN 8),
    ' varbinary (BIGVARBINARY) or nvarchar (NVARCHAR 4000).
    Public Sub Table(ByVal columns As String(), ByVal rows As List(Of Object()))
        Dim types(columns.Length - 1) As Type
        For c As Integer = 0 To columns.Length - 1
            types(c) = GetType(String)
            For Each row As Object() In rows
                ' A column takes the type of its first non-null value, and a column that is null
                ' in every row goes out as nvarchar; SQL Server sends the declared column type.
                If Not IsDBNull(row(c)) AndAlso row(c) IsNot Nothing Then types(c) = row(c).GetType() : Exit For
            Next
        Next
        [Byte](&H81)
        Word(columns.Length)
        For c As Integer = 0 To columns.Length - 1
            UInt(0)
            Word(1)
            If types(c) Is GetType(Long) Then
                Bytes(New Byte() {&H26, 8})
            ElseIf types(c) Is GetType(Integer) Then
                Bytes(New Byte() {&H26, 4})
            ElseIf types(c) Is GetType(Double) Then
                Bytes(New Byte() {&H6D, 8})
            ElseIf types(c) Is GetType(Byte()) Then
                [Byte](&HA5) : Word(8000)
            Else
                [Byte](&HE7) : Word(8000) : Bytes(Collation)
            End If
            BVarChar(columns(c))
        Next
        For Each row As Object() In rows
            [Byte](&HD1)
            For c As Integer = 0 To columns.Length - 1
                Dim v As Object = row(c)
                Dim isNull As Boolean = v Is Nothing OrElse IsDBNull(v)
                If types(c) Is GetType(Long) Or types(c) Is GetType(Integer) Or types(c) Is GetType(Double) Then
                    If isNull Then
                        [Byte](0)
                    ElseIf types(c) Is GetType(Long) Then
                        [Byte](8) : Bytes(BitConverter.GetBytes(Convert.ToInt64(v)))
                    ElseIf types(c) Is GetType(Integer) Then
                        [Byte](4) : Bytes(BitConverter.GetBytes(Convert.ToInt32(v)))
                    Else
                        [Byte](8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
                    End If
                ElseIf isNull Then
                    Word(&HFFFF)
                Else
                    Dim data As Byte() = If(types(c) Is GetType(Byte()), CType(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v)))
                    Word(data.Length)
                    Bytes(data)
                End If
            Next
        Next
    End Sub
End Class
