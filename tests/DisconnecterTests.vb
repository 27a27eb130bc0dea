Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

Public Class DisconnecterTests
    ''' <summary>
    ''' A connection from a client on 127.0.0.3 to a listener on 127.0.0.2, both on this machine.
    ''' </summary>
    Private Class TestConnection
        Implements IDisposable
        ''' <summary>
        ''' Port 0 lets the system pick a free port, read back once the listener has started.
        ''' </summary>
        Public ReadOnly Listener As New TcpListener(IPAddress.Parse("127.0.0.2"), 0)
        Public ReadOnly Client As New TcpClient(New IPEndPoint(IPAddress.Parse("127.0.0.3"), 0))
        Public ReadOnly Peer As TcpClient
        Public ReadOnly ListenerPort As Integer
        Public ReadOnly Name As String

        Sub New()
            Listener.Start()
            ListenerPort = CType(Listener.LocalEndpoint, IPEndPoint).Port
            Client.Connect(IPAddress.Parse("127.0.0.2"), ListenerPort)
            ' Connect has already finished, so the pending connection is accepted at once.
            Peer = Listener.AcceptTcpClient()
            ' The name is the local end, then the remote end, then the state's name and number;
            ' these tests expect 5 for Established and 2 for Listen.
            Name = "127.0.0.3:" & CType(Client.Client.LocalEndPoint, IPEndPoint).Port & "-127.0.0.2:" & ListenerPort & "-Established-5"
        End Sub

        ''' <summary>
        ''' Nothing is ever sent, so a peer that turns readable has seen the connection end.
        ''' </summary>
        Function PeerSeesClose() As Boolean
            ' Poll waits up to 2,000,000 microseconds, two seconds, and returns False when the
            ' peer has nothing to read by then.
            If Not Peer.Client.Poll(2000000, SelectMode.SelectRead) Then Return False
            Try
                ' A zero-byte receive means the other side closed in order; a SocketException,
                ' such as a reset, also counts as closed.
                Return Peer.Client.Receive(New Byte(0) {}) = 0
            Catch ex As SocketException
                Return True
            End Try
        End Function

        Sub Dispose() Implements IDisposable.Dispose
            Client.Close()
            Peer.Close()
            Listener.Stop()
        End Sub
    End Class

    <Fact>
    Public Sub ConnectionsListsTheConnectionAndFiltersByState()
        Using connection As New TestConnection()
            Assert.Contains(connection.Name, Disconnecter.Connections())
            Dim listening As String() = Disconnecter.Connections(Disconnecter.State.Listen)
            Assert.Contains("127.0.0.2:" & connection.ListenerPort & "-0.0.0.0:0-Listen-2", listening)
            Assert.DoesNotContain(connection.Name, listening)
        End Using
    End Sub

    <Fact>
    Public Sub CloseConnectionClosesItAndRejectsBadOrUnknownConnections()
        Using connection As New TestConnection()
            Disconnecter.CloseConnection(connection.Name)
            ' Once closed, the same name is no longer in a closable state, and a string without
            ' the state fields is rejected as invalid.
            Assert.True(connection.PeerSeesClose())

            Dim unknown As Exception = Assert.Throws(Of Exception)(Sub() Disconnecter.CloseConnection(connection.Name))
            Assert.Contains("not in state to be closed down", unknown.Message)
            Dim invalid As Exception = Assert.Throws(Of Exception)(Sub() Disconnecter.CloseConnection("127.0.0.3:1-127.0.0.2:2"))
            Assert.Contains("Invalid connectionstring", invalid.Message)
        End Using
    End Sub

    <Fact>
    Public Sub BlacklistsAndPortOrAddressCloseTheMatchingConnection()
        Using connection As New TestConnection()
            ' Addresses from 192.0.2.x match nothing, so an empty string comes back and the peer
            ' still sees no close after two seconds.
            Assert.Equal("", Disconnecter.CheckAndClose(New ArrayList From {"192.0.2.1"}, New ArrayList From {New Disconnecter.IPrange With {.startRange = "192.0.2.10", .endRange = "192.0.2.20"}}))
            Assert.False(connection.PeerSeesClose())
            Assert.Equal("127.0.0.2", Disconnecter.CheckAndClose(New ArrayList From {"127.0.0.2"}, New ArrayList()))
            Assert.True(connection.PeerSeesClose())
        End Using
        Using connection As New TestConnection()
            ' A range whose start and end are the same address covers only that address.
            Dim range As New Disconnecter.IPrange With {.startRange = "127.0.0.2", .endRange = "127.0.0.2"}
            Assert.Equal("127.0.0.2", Disconnecter.CheckAndClose(New ArrayList(), New ArrayList From {range}))
            Assert.True(connection.PeerSeesClose())
        End Using
        Using connection As New TestConnection()
            ' The listener's port is the remote port from the client's end.
            Disconnecter.CloseRemotePort(connection.ListenerPort)
            Assert.True(connection.PeerSeesClose())
        End Using
        Using connection As New TestConnection()
            Disconnecter.CloseLocalIP("127.0.0.3")
            Assert.True(connection.PeerSeesClose())
        End Using
    End Sub

    <Fact>
    Public Sub AddressHelpers()
        Assert.True(Disconnecter.IsInRange("10.0.0.1", "10.0.0.9", "10.0.0.1"))
        Assert.True(Disconnecter.IsInRange("10.0.0.1", "10.0.0.9", "10.0.0.9"))
        Assert.False(Disconnecter.IsInRange("10.0.0.1", "10.0.0.9", "10.0.1.0"))
        Assert.Equal(New Object() {"10.0.0.1", "10.0.0.2", "10.0.0.3"}, Disconnecter.LoopAddressRange("10.0.0.1", "10.0.0.3").ToArray())
        Assert.Equal(New Object() {"10.0.0.254", "10.0.0.255", "10.0.1.0", "10.0.1.1"}, Disconnecter.LoopAddressRange("10.0.0.254", "10.0.1.1").ToArray())

        ' The expected name is the second field of the first hosts-file line that starts with
        ' 127.0.0.1.
        Dim hostsLine As String = File.ReadAllLines("/etc/hosts").First(Function(l) l.StartsWith("127.0.0.1"))
        Dim expected As String = hostsLine.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)(1)
        Assert.Equal(expected, Disconnecter.GetHostNameFromIP("127.0.0.1"))
    End Sub
End Class
