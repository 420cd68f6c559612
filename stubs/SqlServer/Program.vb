' Stand-in for SQL Server and its Browser service, which this machine can't have: a small TDS server
' on this machine. Usage: mono SqlServerStandIn.exe <instance file> [database file]. Each instance of the
' file listens on its TCP port; the Browser stand-in on UDP 1434 tells a named instance's port. Databases,
' procedures and preferences are kept in the database file (Store.vb), or in memory only without one.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program

    Sub Main(args As String())
        Dim instances = SqlInstanceInfo.Load(args(0))
        Dim servers = instances.ConvertAll(Function(info) New ServerState(info))
        If args.Length > 1 Then Store.Load(args(1), servers)
        ' Loopback, and the addresses that this machine's name resolves to (under Mono its own
        ' interfaces), so that "MACHINE\NAME" reaches the stand-in as well as ".\NAME".
        Dim addresses = {IPAddress.Loopback, IPAddress.IPv6Loopback}.Union(Dns.GetHostAddresses(Environment.MachineName)).ToList()
        For Each server In servers
            For Each address In addresses
                Listen(address, server.Info.Port, server)
            Next
        Next
        For Each address In addresses
            Dim udp As UdpClient = Nothing
            Try
                udp = New UdpClient(New IPEndPoint(address, 1434))
            Catch ex As SocketException
                If address.Equals(IPAddress.Loopback) Then Throw
                Continue For
            End Try
            Dim t As New Thread(Sub() Browse(udp, instances)) With {.IsBackground = True}
            t.Start()
        Next
        Console.WriteLine("SQL Server stand-in ready")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Private Sub Listen(address As IPAddress, port As Integer, server As ServerState)
        Dim listener As New TcpListener(address, port)
        Try
            listener.Start()
        Catch ex As SocketException
            ' Only 127.0.0.1 must be served; an address that can't be bound (no IPv6, say) is left out.
            If address.Equals(IPAddress.Loopback) Then Throw
            Return
        End Try
        Dim t As New Thread(
            Sub()
                Do
                    Dim client = listener.AcceptTcpClient()
                    Dim session As New Thread(Sub() Call New Session(server, client.GetStream()).Run()) With {.IsBackground = True}
                    session.Start()
                Loop
            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>SQL Browser: answers CLNT_UCAST_INST (04 + instance name) with SVR_RESP (05, length, text).</summary>
    Private Sub Browse(udp As UdpClient, instances As List(Of SqlInstanceInfo))
        Do
            Dim sender As New IPEndPoint(IPAddress.Any, 0)
            Dim request = udp.Receive(sender)
            If request.Length < 2 OrElse request(0) <> 4 Then Continue Do
            Dim name = Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0))
            Dim info = instances.Find(Function(i) i.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
            If info Is Nothing Then Continue Do
            Dim text = String.Format("ServerName;{0};InstanceName;{1};IsClustered;No;Version;{2};tcp;{3};;",
                                     Environment.MachineName.ToUpperInvariant(), info.Name, info.Version, info.Port)
            Dim body = Encoding.ASCII.GetBytes(text)
            Dim reply(body.Length + 2) As Byte
            reply(0) = 5
            BitConverter.GetBytes(CUShort(body.Length)).CopyTo(reply, 1)
            body.CopyTo(reply, 3)
            udp.Send(reply, reply.Length, sender)
        Loop
    End Sub

End Module

''' <summary>What one instance holds.</summary>
Friend Class ServerState
    Public ReadOnly Info As SqlInstanceInfo
    Public ReadOnly Databases As New Dictionary(Of String, DatabaseState)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(info As SqlInstanceInfo)
        Me.Info = info
        Databases("master") = New DatabaseState()
    End Sub
End Class

Friend Class DatabaseState
    Public ReadOnly Procedures As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Rows of OM.SystemPreferences; Nothing until the table is created.</summary>
    Public Preferences As Dictionary(Of String, String)
End Class
