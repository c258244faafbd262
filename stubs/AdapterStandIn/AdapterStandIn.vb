' Stand-in for the Ethernet-CAN adapters, which are a device and can't be had here. It simulates
' one adapter on each loopback address named on its command line (127.0.0.2 127.0.0.3 ...), each
' with its own settings, taken from its place on the command line. Every adapter answers a scan
' that reaches 127.255.255.255:30689, from its own address and port 30689, and answers the setting
' commands sent to its address with the key plus one, keeping the new value for the next scan.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module AdapterStandIn

    Private Const Port As Integer = 30689

    ' The bit rates that the adapter reports, and the codes that set them, in the same order.
    Private ReadOnly BitRates() As Integer = {125000, 250000, 500000, 800000, 1000000}
    Private ReadOnly RateCodes() As Integer = {&H2580, &H4B00, &H9600, &HE100, &H1C200}

    Private Class Adapter
        Public Socket As Socket
        Public Ip, Mask As IPAddress
        Public Axis, Dhcp As Byte
        Public BitRate As Integer
        Public Mac() As Byte
        Public Firmware As String
    End Class

    Private Function Bind(ByVal ip As IPAddress) As Socket
        Dim socket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        socket.Bind(New IPEndPoint(ip, Port))
        Return socket
    End Function

    ' The 42-byte answer to a scan, laid out as main's OnReceive reads it.
    Private Function Answer(ByVal adapter As Adapter) As Byte()
        Dim bytes(41) As Byte
        bytes(17) = adapter.Axis
        BitConverter.GetBytes(IPAddress.HostToNetworkOrder(adapter.BitRate)).CopyTo(bytes, 19)
        adapter.Ip.GetAddressBytes().CopyTo(bytes, 23)
        adapter.Mask.GetAddressBytes().CopyTo(bytes, 27)
        adapter.Mac.CopyTo(bytes, 31)
        bytes(37) = adapter.Dhcp
        Encoding.ASCII.GetBytes(adapter.Firmware).CopyTo(bytes, 38)
        Return bytes
    End Function

    ' Keeps what a setting command carries and acknowledges it; an unknown command is not answered.
    Private Sub Command(ByVal adapter As Adapter, ByVal data() As Byte, ByVal sender As EndPoint)
        Dim address(3) As Byte
        Array.Copy(data, 1, address, 0, 4)
        Select Case data(0)
            Case &H1, &H5
            Case &HB
                adapter.Ip = New IPAddress(address)
            Case &HD
                adapter.Mask = New IPAddress(address)
            Case &H9
                adapter.Axis = data(1)
            Case &HF
                adapter.Dhcp = data(1)
            Case &H3
                Dim rate As Integer = Array.IndexOf(RateCodes, BitConverter.ToInt32(data, 1))
                If rate < 0 Then Return
                adapter.BitRate = BitRates(rate)
            Case Else
                Return
        End Select
        adapter.Socket.SendTo(New Byte() {data(0) + 1}, sender)
        Console.WriteLine("{0}: command {1:X2} acknowledged", adapter.Ip, data(0))

        ' After a new IP the adapter answers at that address.
        If Not adapter.Ip.Equals(CType(adapter.Socket.LocalEndPoint, IPEndPoint).Address) Then
            Try
                Dim moved As Socket = Bind(adapter.Ip)
                adapter.Socket.Close()
                adapter.Socket = moved
            Catch ex As SocketException
                Console.WriteLine("{0} can't be taken here, the adapter stays where it was: {1}", adapter.Ip, ex.Message)
            End Try
        End If
    End Sub

    Sub Main(ByVal args() As String)
        Dim adapters As New List(Of Adapter)
        For n As Integer = 0 To args.Length - 1
            Dim adapter As New Adapter With {.Ip = IPAddress.Parse(args(n)), .Mask = IPAddress.Parse("255.0.0.0"),
                .Axis = n + 1, .Dhcp = n Mod 2, .BitRate = BitRates((n + 2) Mod BitRates.Length),
                .Mac = New Byte() {2, 0, 0, 0, 0, n + 1}, .Firmware = (101 + n).ToString("0000")}
            adapter.Socket = Bind(adapter.Ip)
            adapters.Add(adapter)
        Next
        Dim scan As Socket = Bind(IPAddress.Parse("127.255.255.255"))
        Console.WriteLine("{0} adapter(s) listening on port {1}", adapters.Count, Port)

        Dim data(100) As Byte
        Do
            Dim ready As New List(Of Socket) From {scan}
            ready.AddRange(adapters.Select(Function(a) a.Socket))
            Socket.Select(ready, Nothing, Nothing, -1)
            For Each socket As Socket In ready
                Dim sender As EndPoint = New IPEndPoint(IPAddress.Any, 0)
                socket.ReceiveFrom(data, sender)
                If socket Is scan Then
                    For Each adapter As Adapter In adapters
                        adapter.Socket.SendTo(Answer(adapter), sender)
                    Next
                Else
                    Command(adapters.First(Function(a) a.Socket Is socket), data, sender)
                End If
            Next
        Loop
    End Sub

End Module
