' Stand-in for Microsoft SQL Server, for running DBRestore on machines that have none.
' Usage: SqlServer <port> <data folder> <sa password>; it listens on 127.0.0.1 at that port.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Sub Main(ByVal args As String())
        Dim engine As New Engine(args(1), args(2))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & args(0))
        Do
            Dim session As Session = engine.Join(listener.AcceptTcpClient())
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module
