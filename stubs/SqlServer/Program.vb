' Stand-in for Microsoft SQL Server, used only by this program's tests and local runs (not a real server).
' Start: dotnet run --project stubs/SqlServer -- --scripts DIR --data DIR --user NAME --password TEXT [--port 1433]

Public Module Program
    Public User As String
    Public Password As String

    Public Sub Main(args As String())
        Dim opts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"port", "1433"}, {"scripts", "."}, {"data", "."}}
        For i = 0 To args.Length - 2 Step 2
            opts(args(i).TrimStart("-"c)) = args(i + 1)
        Next
        ScriptsDir = Path.GetFullPath(opts("scripts"))
        DataDir = Path.GetFullPath(opts("data"))
        Directory.CreateDirectory(DataDir)
        User = If(opts.ContainsKey("user"), opts("user"), "sa")
        Password = If(opts.ContainsKey("password"), opts("password"), "")
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(opts("port")))
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        StartBrowser(port)
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Do
            Dim conn As New TdsConnection(listener.AcceptTcpClient())
            Dim t As New Thread(AddressOf conn.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ' SQL Browser on UDP 127.0.0.1:1434: tells clients of instance SQLEXPRESS which TCP port to use.
    Private Sub StartBrowser(port As Integer)
        Dim udp As UdpClient
        Try
            udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Catch ex As SocketException
            Console.Error.WriteLine("warning: UDP 127.0.0.1:1434 is not available (" & ex.Message & "); .\SQLEXPRESS lookups will not be answered")
            Return
        End Try
        Dim answer = Encoding.ASCII.GetBytes($"ServerName;{Dns.GetHostName()};InstanceName;SQLEXPRESS;IsClustered;No;Version;15.0.2000.5;tcp;{port};;")
        Dim reply(answer.Length + 2) As Byte
        reply(0) = 5 : reply(1) = CByte(answer.Length And &HFF) : reply(2) = CByte(answer.Length >> 8)
        answer.CopyTo(reply, 3)
        Dim t As New Thread(Sub() Browse(udp, reply)) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Browse(udp As UdpClient, reply As Byte())
        Do
            Try
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim q = udp.Receive(from)
                ' Only requests of type 4 that name SQLEXPRESS get an answer here; the real SQL
                ' Server Browser also answers the enumeration requests of types 2 and 3, which
                ' this stub ignores.
                If q(0) = 4 AndAlso Encoding.ASCII.GetString(q).Substring(1).TrimEnd(ChrW(0)).Equals("SQLEXPRESS", StringComparison.OrdinalIgnoreCase) Then
                    udp.Send(reply, reply.Length, from)
                End If
            Catch ex As SocketException
            End Try
        Loop
    End Sub
End Module
