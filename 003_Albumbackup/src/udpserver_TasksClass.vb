Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Public Class udpserver_TasksClass
    Public message As String = ""
    Public userwym As String = ""
    Public Sub gb()
        ' Obtain the local IP address
        Dim hostName As String = Dns.GetHostName()
        Dim hostEntry As IPHostEntry = Dns.GetHostEntry(hostName)
        Dim address As IPAddress
        ' Every IPv4 address of this host is handled, so a machine with several private IPv4
        ' addresses sends one packet per address.
        For Each address In hostEntry.AddressList
            If address.AddressFamily = AddressFamily.InterNetwork Then
                ' Broadcast the local IP address
                If address.AddressFamily = AddressFamily.InterNetwork Then
                    Dim localAddressBytes As Byte() = address.GetAddressBytes()

                    ' Replace the last octet with 255 to target all IP addresses in the subnet
                    localAddressBytes(localAddressBytes.Length - 1) = 255

                    Dim broadcastAddress As New IPAddress(localAddressBytes)
                    If IsPrivateIPAddress(address) Then
                        clsDb.log_sc("发送广播 This is a private IP address." & broadcastAddress.ToString)
                        GlobalHy.setip(address.ToString)
                        fs(broadcastAddress, address.ToString)
                    Else
                        clsDb.log_sc("This is a public IP address.")
                    End If
                Else
                    clsDb.log_sc("Not a valid IPv4 address.")
                End If
            End If
        Next

        Console.ReadLine()
    End Sub
    Public Function IsPrivateIPAddress(ipAddress As IPAddress) As Boolean
        ' Check if the IP address is within the private IP address ranges
        Dim byteArray() As Byte = ipAddress.GetAddressBytes()

        ' Class A private network
        If byteArray(0) = 10 Then
            Return True
        End If

        ' Class B private network
        If byteArray(0) = 172 AndAlso byteArray(1) >= 16 AndAlso byteArray(1) <= 31 Then
            Return True
        End If

        ' Class C private network
        If byteArray(0) = 192 AndAlso byteArray(1) = 168 Then
            Return True
        End If

        Return False
    End Function
    Private Sub fs(broadcastAddress As IPAddress, ip As String)
        Dim deviceName As String = Environment.MachineName
        ' message keeps the password, so each packet hashes it with its own address.
        Dim packet As String = hf_class.sjjc_md5(message & ip)
        packet = packet & "," & deviceName & ",0," & userwym
        Dim client As New UdpClient()
        Dim serverPort As Integer = 7072
        ' Sending to a broadcast address fails with a SocketException unless this option is set
        ' first.
        Try
            client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, 1)
            client.Connect(broadcastAddress, serverPort)
            Dim data As Byte() = Encoding.UTF8.GetBytes(packet)
            client.Send(data, data.Length)
        Finally
            client.Close()
        End Try
    End Sub

End Class
