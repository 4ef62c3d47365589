' Stand-in for the factory host's console: runs a script of SML-like messages against the equipment.
' Usage: host.exe [script-file] (standard input when none); HOST_IP / HOST_PORT (127.0.0.1 / 5000).
'   S2F41 W / <L [2] <A "START"> <L [0]>> / .   a message ending with a line "."
'   wait S6F11 ceid=3001 | wait S5F1   sleep 500   raw S2F41 01 02 0A   quit   # comment
Imports System.IO
Imports System.Text.RegularExpressions
Imports DshEngClass

Module Program
    Private link As New HostLink
    Private mark As Integer = 0  ' received messages before this index were taken by a wait

    Function Main(ByVal args As String()) As Integer
        Dim ip As String = If(Environment.GetEnvironmentVariable("HOST_IP"), "127.0.0.1")
        Dim port As Integer = CInt(If(Environment.GetEnvironmentVariable("HOST_PORT"), "5000"))
        Console.WriteLine("# connecting to " & ip & ":" & port)
        If Not link.connect(ip, port, 60000) Then
            Console.WriteLine("# not selected")
            Return 1
        End If
        Console.WriteLine("# selected")
        Dim rd As TextReader = If(args.Length > 0, New StreamReader(args(0)), Console.In)
        Dim line As String = rd.ReadLine()
        While line IsNot Nothing
            line = line.Trim()
            If line = "quit" Then Exit While
            Dim msg As String = line
            If Regex.IsMatch(line, "^S\d+F\d+(\s+W)?$", RegexOptions.IgnoreCase) Then
                line = rd.ReadLine()
                While line IsNot Nothing AndAlso line.Trim() <> "."
                    msg &= vbLf & line
                    line = rd.ReadLine()
                End While
            End If
            Try
                run(msg)
            Catch ex As FormatException
                Console.WriteLine("# " & ex.Message)
            End Try
            line = rd.ReadLine()
        End While
        ' スクリプトファイルで quit が無ければ、切断されるまで受信を表示し続ける
        If line Is Nothing AndAlso args.Length > 0 Then link.wait_until(Function() Not link.selected, Integer.MaxValue)
        link.Dispose()
        Return 0
    End Function

    Private Sub run(ByVal cmd As String)
        Dim w = cmd.Split(New Char() {" "c, vbLf(0)}, StringSplitOptions.RemoveEmptyEntries)
        If w.Length = 0 OrElse w(0).StartsWith("#") Then Return
        Select Case w(0).ToLower()
            Case "sleep"
                Threading.Thread.Sleep(CInt(w(1)))
            Case "wait"
                Dim sf = sf_of(w(1))
                Dim ceid As String = If(w.Length > 2, w(2).Substring(w(2).IndexOf("="c) + 1), Nothing)
                Dim found As HostMsg = Nothing
                link.wait_until(Function()
                                    found = link.wait_for(Function(m) m.s = sf(0) AndAlso m.f = sf(1) AndAlso
                                        (ceid Is Nothing OrElse (m.body IsNot Nothing AndAlso m.body.Count > 1 AndAlso m.body(1).ToString() = ceid)), 0, mark)
                                    Return found IsNot Nothing OrElse Not link.selected
                                End Function, Integer.MaxValue)
                If found Is Nothing Then Throw New FormatException("link closed while waiting for " & w(1))
                SyncLock link.received
                    mark = link.received.IndexOf(found) + 1
                End SyncLock
            Case "raw"
                Dim sf = sf_of(w(1))
                Dim b = w.Skip(2).Select(Function(x) Convert.ToByte(x, 16)).ToArray()
                If link.send_raw(sf(0), sf(1), b) Is Nothing Then Console.WriteLine("# no reply")
            Case Else
                Dim sf = sf_of(w(0))
                Dim wbit As Boolean = w.Length > 1 AndAlso w(1).ToUpper() = "W"
                Dim nl = cmd.IndexOf(vbLf)
                Dim body As SecsItem = Nothing
                If nl > 0 AndAlso cmd.Substring(nl).Trim() <> "" Then
                    Dim pos As Integer = nl
                    body = SecsItem.ParseSml(cmd, pos)
                End If
                If link.send(sf(0), sf(1), body, wbit) Is Nothing AndAlso wbit Then Console.WriteLine("# no reply")
        End Select
    End Sub

    Private Function sf_of(ByVal t As String) As Integer()
        Dim m = Regex.Match(t, "^S(\d+)F(\d+)$", RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New FormatException("SxFy expected: " & t)
        Return New Integer() {CInt(m.Groups(1).Value), CInt(m.Groups(2).Value)}
    End Function
End Module
