' Reads the local host name and its IPv4 addresses once, at construction, by resolving that name
' through Dns.
Imports System.Net
Imports System.Net.Sockets
Imports System.Math


Friend Class class_Network
    Public host_name As String = ""
    Public ip_count As Integer = 0
    Public ip_list As String()

    Public Sub New()
        Dim host As System.Net.IPHostEntry
        Dim n As Integer = 0

        host_name = Dns.GetHostName()
        host = Dns.GetHostEntry(host_name)

        n = host.AddressList.Length
        If n > 0 Then
            ' ip_list gets one slot per resolved address, but only IPv4 ones fill it. With three
            ' addresses and one IPv4, ip_count is 1 and two slots stay Nothing.
            ReDim Me.ip_list(n - 1)
            Dim i As Integer
            For i = 0 To n - 1
                Dim ip_addr As IPAddress = host.AddressList(i)
                If ip_addr.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    Me.ip_list(ip_count) = host.AddressList(i).ToString
                    ip_count += 1
                End If
            Next
        End If
    End Sub

End Class
