' A stand-in for SQL Server, for this project's tests and tries.
' Listens for TDS clients (System.Data.SqlClient) on this machine and serves databases that are
' SQLite files in a data folder.
'   mono SqlServer.exe [--port 1433] [--data DIR]
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        Dim port = 1433
        Dim dataDir = "data"
        Dim i = 0
        While i < args.Length
            Select Case args(i)
                Case "--port"
                    i += 1 : port = Integer.Parse(args(i))
                Case "--data"
                    i += 1 : dataDir = args(i)
                Case Else
                    Console.Error.WriteLine("usage: SqlServer.exe [--port N] [--data DIR]")
                    Return 2
            End Select
            i += 1
        End While

        SqliteFunctions.Register()
        Dim catalog As New Catalog(dataDir)

        ' Every name of this machine (localhost, its host name) resolves to a loopback address here.
        Dim addresses As New List(Of IPAddress) From {IPAddress.Loopback}
        Try
            For Each a In Dns.GetHostAddresses(Environment.MachineName)
                If a.AddressFamily = AddressFamily.InterNetwork AndAlso Not addresses.Contains(a) AndAlso Not IPAddress.IsLoopback(a) Then addresses.Add(a)
            Next
        Catch
        End Try
        Dim listeners As New List(Of TcpListener)
        For Each a In addresses
            Dim l As New TcpListener(a, port)
            l.Start()
            listeners.Add(l)
        Next
        Console.WriteLine("listening on " & port)
        Console.Out.Flush()

        Dim spid = 50
        Dim gate As New Object()
        Dim threads As New List(Of Thread)
        For Each l In listeners
            Dim listener = l
            Dim t As New Thread(
                Sub()
                    Do
                        Dim client = listener.AcceptTcpClient()
                        client.NoDelay = True
                        Dim id As Integer
                        SyncLock gate
                            spid += 1
                            id = spid
                        End SyncLock
                        Dim worker As New Thread(Sub() Call New Connection(client, catalog, id).Run())
                        worker.IsBackground = True
                        worker.Start()
                    Loop
                End Sub)
            t.Start()
            threads.Add(t)
        Next
        For Each t In threads
            t.Join()
        Next
        Return 0
    End Function
End Module
