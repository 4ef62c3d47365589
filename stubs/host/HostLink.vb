' Stand-in for the factory host's HSMS side: connects to the equipment (HSMS active), selects,
' sends primaries, answers the equipment's primaries with their usual secondary, and keeps every
' message it receives so that a script or a test can wait for one.
Imports System.Net.Sockets
Imports System.Threading
Imports DshEngClass

Public Class HostMsg
    Public s, f As Integer
    Public wbit As Boolean
    Public sys As UInteger
    Public body As SecsItem

    Public Function ToSml() As String
        Return "S" & s & "F" & f & If(wbit, " W", "") & If(body Is Nothing, "", vbLf & body.ToSml()) & vbLf & "."
    End Function
End Class

Public Class HostLink
    Implements IDisposable
    Private client As TcpClient
    Private ns As NetworkStream
    Private ReadOnly send_lock As New Object
    Private next_sys As UInteger = 0
    Private ReadOnly replies As New Dictionary(Of UInteger, HostMsg)
    ''' <summary>Every data message received, in order.</summary>
    Public ReadOnly received As New List(Of HostMsg)
    Public log As Action(Of String) = Sub(s) Console.WriteLine(s)
    Public selected As Boolean
    ''' <summary>The COMMACK that S1F14 carries (0 accepts communication).</summary>
    Public commack As Integer = 0
    ''' <summary>How long the host waits before it answers an equipment primary.</summary>
    Public reply_delay_ms As Integer = 0

    ''' <summary>Connects (retrying until timeout_ms) and selects.</summary>
    Public Function connect(ByVal ip As String, ByVal port As Integer, Optional ByVal timeout_ms As Integer = 20000) As Boolean
        Dim sw = Diagnostics.Stopwatch.StartNew()
        While client Is Nothing
            Try
                client = New TcpClient(ip, port)
            Catch ex As SocketException
                If sw.ElapsedMilliseconds > timeout_ms Then Return False
                Thread.Sleep(200)
            End Try
        End While
        ns = client.GetStream()
        Dim th As New Thread(AddressOf receive_loop)
        th.IsBackground = True
        th.Start()
        Dim sys = new_sys()
        frame(&HFFFF, 0, 0, 1, sys, Nothing)
        Return wait_until(Function() selected, timeout_ms)
    End Function

    Private Function new_sys() As UInteger
        SyncLock replies
            next_sys += 1UI
            Return next_sys
        End SyncLock
    End Function

    Public Function wait_until(ByVal cond As Func(Of Boolean), ByVal timeout_ms As Integer) As Boolean
        Dim sw = Diagnostics.Stopwatch.StartNew()
        While Not cond()
            If sw.ElapsedMilliseconds > timeout_ms Then Return False
            Thread.Sleep(20)
        End While
        Return True
    End Function

    Private Sub frame(ByVal session As Integer, ByVal b2 As Integer, ByVal b3 As Integer, ByVal stype As Integer, ByVal sys As UInteger, ByVal body As Byte())
        Dim bl As Integer = If(body Is Nothing, 0, body.Length)
        Dim n As Integer = 10 + bl
        Dim f(13 + bl) As Byte
        f(0) = CByte((n >> 24) And 255) : f(1) = CByte((n >> 16) And 255) : f(2) = CByte((n >> 8) And 255) : f(3) = CByte(n And 255)
        f(4) = CByte((session >> 8) And 255) : f(5) = CByte(session And 255) : f(6) = CByte(b2) : f(7) = CByte(b3) : f(9) = CByte(stype)
        f(10) = CByte((sys >> 24) And 255) : f(11) = CByte((sys >> 16) And 255) : f(12) = CByte((sys >> 8) And 255) : f(13) = CByte(sys And 255)
        If bl > 0 Then Array.Copy(body, 0, f, 14, bl)
        SyncLock send_lock
            ns.Write(f, 0, f.Length)
        End SyncLock
    End Sub

    Private Sub send_data(ByVal m As HostMsg)
        log("--> " & m.ToSml())
        frame(0, m.s Or If(m.wbit, &H80, 0), m.f, 0, m.sys, If(m.body Is Nothing, Nothing, m.body.Encode()))
    End Sub

    ''' <summary>Sends a primary; with wbit, waits for the reply and returns it (Nothing on timeout).</summary>
    Public Function send(ByVal s As Integer, ByVal f As Integer, ByVal body As SecsItem, Optional ByVal wbit As Boolean = True, Optional ByVal timeout_ms As Integer = 45000) As HostMsg
        Dim m As New HostMsg With {.s = s, .f = f, .wbit = wbit, .body = body, .sys = new_sys()}
        send_data(m)
        If Not wbit Then Return Nothing
        Return wait_reply(m.sys, timeout_ms)
    End Function

    ''' <summary>Sends a raw body (for malformed messages).</summary>
    Public Function send_raw(ByVal s As Integer, ByVal f As Integer, ByVal body As Byte(), Optional ByVal timeout_ms As Integer = 45000) As HostMsg
        Dim sys = new_sys()
        log("--> S" & s & "F" & f & " W <raw " & BitConverter.ToString(body) & ">" & vbLf & ".")
        frame(0, s Or &H80, f, 0, sys, body)
        Return wait_reply(sys, timeout_ms)
    End Function

    ''' <summary>The reply with system bytes sys, waiting up to timeout_ms; Nothing on timeout.</summary>
    Private Function wait_reply(ByVal sys As UInteger, ByVal timeout_ms As Integer) As HostMsg
        Dim r As HostMsg = Nothing
        wait_until(Function()
                       SyncLock replies
                           Return replies.TryGetValue(sys, r)
                       End SyncLock
                   End Function, timeout_ms)
        Return r
    End Function

    ''' <summary>Waits for a message received after index 'after' that matches; Nothing on timeout.</summary>
    Public Function wait_for(ByVal match As Func(Of HostMsg, Boolean), ByVal timeout_ms As Integer, Optional ByVal after As Integer = 0) As HostMsg
        Dim found As HostMsg = Nothing
        wait_until(Function()
                       SyncLock received
                           found = received.Skip(after).FirstOrDefault(match)
                       End SyncLock
                       Return found IsNot Nothing
                   End Function, timeout_ms)
        Return found
    End Function

    ''' <summary>The usual secondary of an equipment primary, or Nothing.</summary>
    Public Function answer(ByVal m As HostMsg) As SecsItem
        Select Case m.s * 256 + m.f
            Case &H10D : Return SecsItem.L(SecsItem.Bin(commack), SecsItem.L())     ' S1F13 -> S1F14
            Case &H101 : Return SecsItem.L()                                        ' S1F1 -> S1F2
            Case &H501, &H601, &H60B, &HA01 : Return SecsItem.Bin(0)        ' S5F2, S6F2, S6F12, S10F2
        End Select
        Return Nothing
    End Function

    Private Sub receive_loop()
        Try
            While True
                Dim lb = read_full(4)
                Dim n As Integer = (CInt(lb(0)) << 24) Or (CInt(lb(1)) << 16) Or (CInt(lb(2)) << 8) Or lb(3)
                Dim fr = read_full(n)
                Dim sys As UInteger = (CUInt(fr(6)) << 24) Or (CUInt(fr(7)) << 16) Or (CUInt(fr(8)) << 8) Or fr(9)
                ' Only Select.rsp, Linktest.req and data messages are handled, and a Separate.req
                ' from the equipment is dropped. So selected stays true here until the socket
                ' closes, whereas under HSMS a Separate.req ends the selected state at once.
                Select Case fr(5)
                    ' Any Select.rsp sets selected here, whatever its status byte. Under HSMS, a
                    ' Select.rsp whose select status is not 0 means the equipment refused the
                    ' select.
                    Case 2 : selected = True
                    Case 5 : frame(&HFFFF, 0, 0, 6, sys, Nothing)
                    Case 0
                        Dim m As New HostMsg With {.s = fr(2) And &H7F, .f = fr(3), .wbit = (fr(2) And &H80) <> 0, .sys = sys}
                        If n > 10 Then
                            Dim body(n - 11) As Byte
                            Array.Copy(fr, 10, body, 0, n - 10)
                            Dim pos As Integer = 0
                            Try
                                m.body = SecsItem.Decode(body, pos)
                            Catch ex As FormatException
                            End Try
                        End If
                        log("<-- " & m.ToSml())
                        SyncLock received
                            received.Add(m)
                        End SyncLock
                        If m.f Mod 2 = 0 Then
                            SyncLock replies
                                replies(m.sys) = m
                            End SyncLock
                        ElseIf m.wbit Then
                            Dim a As SecsItem
                            If m.s = 2 AndAlso m.f = 17 Then
                                a = SecsItem.A(DateTime.Now.ToString("yyyyMMddHHmmss") & "00")
                            Else
                                a = answer(m)
                            End If
                            Thread.Sleep(reply_delay_ms)
                            send_data(New HostMsg With {.s = m.s, .f = m.f + 1, .sys = m.sys, .body = a})
                        End If
                End Select
            End While
        Catch ex As Exception
            selected = False
        End Try
    End Sub

    Private Function read_full(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got As Integer = 0
        While got < n
            Dim k = ns.Read(b, got, n - got)
            If k <= 0 Then Throw New IO.IOException("closed")
            got += k
        End While
        Return b
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If ns IsNot Nothing Then frame(&HFFFF, 0, 0, 9, new_sys(), Nothing)
            client.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
