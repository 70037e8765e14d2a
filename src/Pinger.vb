' Reports whether a host name resolves and a UDP socket connects to it on port 8: 1 on success, -1
' if either step throws.
Option Strict On
Imports System.Net.Sockets
Class Pinger
    Public Function Ping(ByVal addr As String) As Integer
        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        Try
            Dim ServerIP As New System.Net.IPEndPoint(System.Net.Dns.Resolve(addr).AddressList(0), 8)
            s.Connect(ServerIP)
        Catch e As Exception
            Return -1
        Finally
            s.Close()
        End Try
        Return 1
    End Function
End Class
