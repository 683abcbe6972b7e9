Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Sends data as a UDP broadcast (255.255.255.255) to a port.
''' </summary>
Public Class BroadCast

    Public Shared Sub BroadCastSend(ByVal Daten As Byte(), ByVal Port As Integer)
        Using Client As New UdpClient()
            Client.EnableBroadcast = True
            Client.Send(Daten, Daten.Length, New IPEndPoint(IPAddress.Broadcast, Port))
        End Using
    End Sub

End Class
