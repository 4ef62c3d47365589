' Stand-in for the SECS/GEM engine library's DshEngine, DshCallback and eng_lib, written from the
' program's callers: HSMS passive over TCP, the configuration files, enable / disable, the stores
' that 情報復旧 saves, and message delivery to windows in managed code.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace DshEngClass

    Public Class DshCallback
        Public Delegate Function callback_enable(ByVal end_status As Integer, ByVal upara As UInteger) As Integer
        Public Delegate Function callback_disable(ByVal end_status As Integer, ByVal upara As UInteger) As Integer
        Public Delegate Sub DshMsgPollEventHandler(ByVal trid As UInteger, ByRef mmsg As DSHMSG)
    End Class

    ''' <summary>
    ''' What the engine holds, by table name (variables, carriers, jobs ...). stop saves every table,
    ''' start(1) brings them back, start(0) starts from equip.cnf. Values must be Serializable.
    ''' </summary>
    Public Class DshStore
        Public Shared ReadOnly sync As New Object
        Private Shared tables As New Dictionary(Of String, Dictionary(Of String, Object))

        Public Shared Function table(ByVal name As String) As Dictionary(Of String, Object)
            SyncLock sync
                If Not tables.ContainsKey(name) Then tables(name) = New Dictionary(Of String, Object)
                Return tables(name)
            End SyncLock
        End Function

        Friend Shared Sub clear()
            SyncLock sync
                tables = New Dictionary(Of String, Dictionary(Of String, Object))
            End SyncLock
        End Sub

        Friend Shared Sub save(ByVal path As String)
            SyncLock sync
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
                Using fs As New IO.FileStream(path, IO.FileMode.Create)
                    Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    bf.Serialize(fs, tables)
                End Using
            End SyncLock
        End Sub

        Friend Shared Function load(ByVal path As String) As Boolean
            If Not IO.File.Exists(path) Then Return False
            SyncLock sync
                Using fs As New IO.FileStream(path, IO.FileMode.Open)
                    Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    tables = CType(bf.Deserialize(fs), Dictionary(Of String, Dictionary(Of String, Object)))
                End Using
            End SyncLock
            Return True
        End Function
    End Class

    ''' <summary>A variable of equip.cnf: kind EC, SV or DV, its format and its value.</summary>
    <Serializable>
    Public Class DshVarDef
        Public id As UInteger
        Public name As String
        Public kind As String
        Public value As SecsItem
    End Class

    ''' <summary>A CE (links = report ids), a report (links = variable ids) or an alarm (links(0) = ALCD).</summary>
    <Serializable>
    Public Class DshIdDef
        Public id As UInteger
        Public name As String
        Public links As New List(Of UInteger)
    End Class

    Partial Public Class DshEngine
        Implements IDisposable

        ''' <summary>The running engine; Nothing while none runs.</summary>
        Public Shared cur As DshEngine
        Public Shared msg_free_mode As Boolean = False
        Private Shared sn_text As String = ""

        Private comm_path, equip_path As String
        Private conf As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private listener As TcpListener
        Private client As TcpClient
        Private stream_out As NetworkStream
        Private ReadOnly send_lock As New Object
        ''' <summary>The last DATAID an S6F11 of this engine carried.</summary>
        Friend last_dataid As Integer = 0
        Private selected As Boolean = False
        Private running As Boolean = False
        Private poll_handler As DshCallback.DshMsgPollEventHandler
        Private pri_msgs As New HashSet(Of Integer)
        Private next_trid As UInteger = 0
        Private next_sys As UInteger = 0
        Private ReadOnly open_trans As New Dictionary(Of UInteger, Byte())
        Private ReadOnly pending As New Dictionary(Of UInteger, PendingReply)
        ''' <summary>0 disabled, 1 enabling (waiting for S1F14), 2 communicating.</summary>
        Public comm_state As Integer = 0
        Private enable_gen As Integer = 0

        Private Class PendingReply
            Public done As New ManualResetEvent(False)
            Public reply As SecsItem
            Public got As Boolean
            Public callback As Action(Of Integer, SecsItem)
        End Class

        Public Sub New(ByVal comm_def As String, ByVal equip_cnf As String)
            comm_path = map_path(comm_def)
            equip_path = map_path(equip_cnf)
        End Sub

        ''' <summary>
        ''' A path of the engine (\dsheng4\cnf\comm.def) under the folder that stands for the drive
        ''' root: DSHENG_ROOT, or the program's folder when it is not set.
        ''' </summary>
        Public Shared Function map_path(ByVal p As String) As String
            Dim root = Environment.GetEnvironmentVariable("DSHENG_ROOT")
            If String.IsNullOrEmpty(root) Then root = AppDomain.CurrentDomain.BaseDirectory
            Return IO.Path.Combine(root, p.Replace("\"c, "/"c).TrimStart("/"c))
        End Function

        Public Shared ReadOnly Property SN As String
            Get
                Return sn_text
            End Get
        End Property

        Public ReadOnly Property HSMS_selection_state As Integer
            Get
                Return If(selected, 0, 1)
            End Get
        End Property

        Private ReadOnly Property backup_path As String
            Get
                Return IO.Path.Combine(IO.Path.GetDirectoryName(equip_path), "eng_backup.bin")
            End Get
        End Property

        Public Function conf_value(ByVal key As String, ByVal def As String) As String
            Return If(conf.ContainsKey(key), conf(key), def)
        End Function

        ''' <summary>0, or -1 when a configuration file is missing or wrong, -2 when the port can't be opened.</summary>
        Public Function start(ByVal backup As Integer) As Integer
            Try
                For Each ln In IO.File.ReadAllLines(comm_path)
                    Dim k = ln.IndexOf("="c)
                    If k > 0 AndAlso Not ln.TrimStart().StartsWith("#") Then conf(ln.Substring(0, k).Trim()) = ln.Substring(k + 1).Trim()
                Next
                sn_text = conf_value("SN", "")
                If backup = 0 OrElse Not DshStore.load(backup_path) Then
                    DshStore.clear()
                    load_equip()
                End If
            Catch ex As Exception
                Return -1
            End Try
            Try
                listener = New TcpListener(IPAddress.Parse(conf_value("IP", "127.0.0.1")), CInt(conf_value("PORT", "5000")))
                listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                listener.Start()
            Catch ex As Exception
                Return -2
            End Try
            running = True
            cur = Me
            Dim th As New Thread(AddressOf accept_loop)
            th.IsBackground = True
            th.Start()
            Return 0
        End Function

        Private Sub load_equip()
            For Each raw In IO.File.ReadAllLines(equip_path)
                Dim ln = raw.Trim()
                If ln = "" OrElse ln.StartsWith("#") Then Continue For
                Dim f = ln.Split(","c)
                For i As Integer = 0 To f.Length - 1
                    f(i) = f(i).Trim()
                Next
                Dim id As UInteger = CUInt(f(1))
                Select Case f(0)
                    Case "EC", "SV", "DV"
                        Dim v As New DshVarDef With {.id = id, .name = f(2), .kind = f(0)}
                        Dim fmt = SecsItem.fmt_code(f(3))
                        Dim pos As Integer = 0
                        If fmt = SecsItem.F_A Then
                            v.value = SecsItem.A(If(f.Length > 4, f(4), ""))
                        Else
                            v.value = SecsItem.ParseSml("<" & f(3) & " " & If(f.Length > 4, f(4), "") & ">", pos)
                        End If
                        DshStore.table("V")(id.ToString()) = v
                    Case "CE", "RP", "AL"
                        Dim d As New DshIdDef With {.id = id, .name = f(2)}
                        If f.Length > 3 Then
                            For Each x In f(3).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                d.links.Add(CUInt(x))
                            Next
                        End If
                        DshStore.table(f(0))(id.ToString()) = d
                End Select
            Next
        End Sub

        ''' <summary>Saves what the engine holds for the next start(1), and closes the connection.</summary>
        Public Function [stop]() As Integer
            If Not running Then Return -1
            running = False
            enable_gen += 1
            Try
                DshStore.save(backup_path)
            Catch ex As Exception
            End Try
            Try
                listener.Stop()
            Catch ex As Exception
            End Try
            close_client()
            comm_state = 0
            If cur Is Me Then cur = Nothing
            Return 0
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If running Then [stop]()
        End Sub

        ''' <summary>0 when equip.cnf defines id as a kind (CE, EC or SV), else -1.</summary>
        Private Function reserve(ByVal kind As String, ByVal tbl As String, ByVal id As UInteger) As Integer
            Dim t = DshStore.table(tbl)
            If Not t.ContainsKey(id.ToString()) Then Return -1
            If tbl = "V" AndAlso CType(t(id.ToString()), DshVarDef).kind <> kind Then Return -1
            Return 0
        End Function

        Public Function set_reserved_ceid(ByVal idx As Integer, ByVal ceid As UInteger) As Integer
            Return reserve("CE", "CE", ceid)
        End Function
        Public Function set_reserved_ecid(ByVal idx As Integer, ByVal ecid As UInteger) As Integer
            Return reserve("EC", "V", ecid)
        End Function
        Public Function set_reserved_svid(ByVal idx As Integer, ByVal svid As UInteger) As Integer
            Return reserve("SV", "V", svid)
        End Function

        ''' <summary>Registers a primary that the host may send: it reaches the poll handler.</summary>
        Public Function set_pri_msg(ByVal s As Integer, ByVal f As Integer) As Integer
            If s < 1 OrElse s > 127 OrElse f Mod 2 = 0 Then Return -1
            pri_msgs.Add(s * 256 + f)
            Return 0
        End Function

        Public Function start_poll(ByVal handler As DshCallback.DshMsgPollEventHandler) As Integer
            poll_handler = handler
            Return 0
        End Function

        ''' <summary>The equipment's S1F13: L,2 &lt;MDLN&gt; &lt;SOFTREV&gt; of comm.def.</summary>
        Public Function s1f13_body() As SecsItem
            Return SecsItem.L(SecsItem.A(conf_value("MDLN", "DSHEQ")), SecsItem.A(conf_value("SOFTREV", "1.0")))
        End Function

        ''' <summary>Sends S1F13 until the host answers S1F14 with COMMACK 0; then callback(0, upara).</summary>
        Public Function enable(ByVal callback As DshCallback.callback_enable, ByVal upara As UInteger) As Integer
            If comm_state <> 0 Then Return -1
            comm_state = 1
            enable_gen += 1
            Dim gen = enable_gen
            Dim th As New Thread(Sub()
                                     While running AndAlso gen = enable_gen
                                         If selected Then
                                             Dim rep As SecsItem = Nothing
                                             If send_msg(1, 13, s1f13_body(), True, True, rep, Nothing) = 0 AndAlso gen = enable_gen AndAlso
                                                 rep IsNot Nothing AndAlso rep.Count > 0 AndAlso CLng(rep(0).Value()) = 0 Then
                                                 comm_state = 2
                                                 callback(0, upara)
                                                 Return
                                             End If
                                         End If
                                         Thread.Sleep(1000)
                                     End While
                                 End Sub)
            th.IsBackground = True
            th.Start()
            Return 0
        End Function

        ''' <summary>Ends a pending enable: 0, or -1 when none is pending.</summary>
        Public Function cancel() As Integer
            If comm_state <> 1 Then Return -1
            enable_gen += 1
            comm_state = 0
            Return 0
        End Function

        Public Function disable(ByVal timeout As Integer, ByVal callback As DshCallback.callback_disable, ByVal upara As UInteger) As Integer
            If comm_state = 0 Then Return -1
            enable_gen += 1
            comm_state = 0
            ThreadPool.QueueUserWorkItem(Sub(o) callback(0, upara))
            Return 0
        End Function

#Region "HSMS"
        Private Sub accept_loop()
            While running
                Dim c As TcpClient
                Try
                    c = listener.AcceptTcpClient()
                Catch ex As Exception
                    Exit While
                End Try
                close_client()
                client = c
                stream_out = c.GetStream()
                Dim th As New Thread(Sub() receive_loop(c))
                th.IsBackground = True
                th.Start()
            End While
        End Sub

        Private Sub close_client()
            selected = False
            Try
                If client IsNot Nothing Then client.Close()
            Catch ex As Exception
            End Try
            client = Nothing
        End Sub

        Private Shared Function read_full(ByVal ns As NetworkStream, ByVal n As Integer) As Byte()
            Dim b(n - 1) As Byte
            Dim got As Integer = 0
            While got < n
                Dim k = ns.Read(b, got, n - got)
                If k <= 0 Then Return Nothing
                got += k
            End While
            Return b
        End Function

        Private Sub receive_loop(ByVal c As TcpClient)
            Dim ns = c.GetStream()
            Try
                While running
                    Dim lb = read_full(ns, 4)
                    If lb Is Nothing Then Exit While
                    Dim n As Integer = (CInt(lb(0)) << 24) Or (CInt(lb(1)) << 16) Or (CInt(lb(2)) << 8) Or lb(3)
                    Dim frame = read_full(ns, n)
                    If frame Is Nothing OrElse n < 10 Then Exit While
                    Dim stype As Integer = frame(5)
                    Dim sys(3) As Byte
                    Array.Copy(frame, 6, sys, 0, 4)
                    Select Case stype
                        Case 1  ' select.req
                            send_frame(frame(0), frame(1), 0, 0, 2, sys, Nothing)
                            selected = True
                        Case 5  ' linktest.req
                            send_frame(&HFF, &HFF, 0, 0, 6, sys, Nothing)
                        Case 9  ' separate.req
                            Exit While
                        Case 0
                            Dim body(n - 11) As Byte
                            Array.Copy(frame, 10, body, 0, n - 10)
                            on_data(frame(2) And &H7F, frame(3), (frame(2) And &H80) <> 0, sys, body)
                    End Select
                End While
            Catch ex As Exception
            End Try
            If client Is c Then close_client()
        End Sub

        Private Sub send_frame(ByVal b0 As Integer, ByVal b1 As Integer, ByVal b2 As Integer, ByVal b3 As Integer, ByVal stype As Integer, ByVal sys As Byte(), ByVal body As Byte())
            Dim bl As Integer = If(body Is Nothing, 0, body.Length)
            Dim n As Integer = 10 + bl
            Dim f(13 + bl) As Byte
            f(0) = CByte((n >> 24) And 255) : f(1) = CByte((n >> 16) And 255) : f(2) = CByte((n >> 8) And 255) : f(3) = CByte(n And 255)
            f(4) = CByte(b0 And 255) : f(5) = CByte(b1 And 255) : f(6) = CByte(b2 And 255) : f(7) = CByte(b3 And 255)
            f(9) = CByte(stype)
            Array.Copy(sys, 0, f, 10, 4)
            If bl > 0 Then Array.Copy(body, 0, f, 14, bl)
            SyncLock send_lock
                If stream_out Is Nothing Then Throw New IO.IOException("not connected")
                stream_out.Write(f, 0, f.Length)
            End SyncLock
        End Sub

        Private Sub send_data(ByVal s As Integer, ByVal f As Integer, ByVal wbit As Boolean, ByVal sys As Byte(), ByVal body As SecsItem)
            Dim dev = CInt(conf_value("DEVICE_ID", "0"))
            send_frame(dev >> 8, dev, s Or If(wbit, &H80, 0), f, 0, sys, If(body Is Nothing, Nothing, body.Encode()))
        End Sub

        Private Sub on_data(ByVal s As Integer, ByVal f As Integer, ByVal wbit As Boolean, ByVal sys As Byte(), ByVal body As Byte())
            If f Mod 2 = 0 Then
                Dim key = BitConverter.ToUInt32(sys, 0)
                Dim p As PendingReply = Nothing
                SyncLock pending
                    If pending.TryGetValue(key, p) Then pending.Remove(key)
                End SyncLock
                If p Is Nothing Then Exit Sub
                Try
                    Dim pos As Integer = 0
                    If body.Length > 0 Then p.reply = SecsItem.Decode(body, pos)
                Catch ex As FormatException
                End Try
                p.got = f <> 0
                p.done.Set()
                If p.callback IsNot Nothing Then p.callback(If(p.got, 0, -3), p.reply)
                Exit Sub
            End If
            If s = 1 AndAlso f = 13 Then
                ' The host asks for communication: the equipment accepts it unless disabled.
                send_data(1, 14, False, sys, SecsItem.L(SecsItem.Bin(If(comm_state = 0, 1, 0)), SecsItem.L()))
                Exit Sub
            End If
            If comm_state <> 2 OrElse Not pri_msgs.Contains(s * 256 + f) OrElse poll_handler Is Nothing Then
                If wbit Then send_data(s, 0, False, sys, Nothing)
                Exit Sub
            End If
            Dim trid As UInteger
            SyncLock open_trans
                next_trid += 1UI
                trid = next_trid
                open_trans(trid) = sys
            End SyncLock
            Dim m = SecsItem.ToMsg(s, f, wbit, body)
            poll_handler(trid, m)
            If msg_free_mode Then DshLib.DshFreeMessage(m)
        End Sub

        ''' <summary>Answers the primary that came with trid. 0, or -1 when trid is unknown.</summary>
        Public Function reply(ByVal trid As UInteger, ByVal s As Integer, ByVal f As Integer, ByVal body As SecsItem) As Integer
            Dim sys As Byte() = Nothing
            SyncLock open_trans
                If Not open_trans.TryGetValue(trid, sys) Then Return -1
                open_trans.Remove(trid)
            End SyncLock
            Try
                send_data(s, f, False, sys, body)
            Catch ex As Exception
                Return -2
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Sends a primary. With wbit and block, waits up to T3 for the reply (reply holds it).
        ''' Without block, returns at once; callback(0, reply) is called when the reply comes
        ''' (-3 with Nothing for an abort). 0, -1 not connected, -2 not communicating, -4 T3 timeout.
        ''' </summary>
        Public Function send_msg(ByVal s As Integer, ByVal f As Integer, ByVal body As SecsItem, ByVal wbit As Boolean, ByVal block As Boolean,
                                 ByRef reply As SecsItem, ByVal callback As Action(Of Integer, SecsItem)) As Integer
            If Not selected Then Return -1
            If comm_state <> 2 AndAlso Not (s = 1 AndAlso f = 13) Then Return -2
            Dim p As New PendingReply With {.callback = If(block, Nothing, callback)}
            Dim key As UInteger
            SyncLock pending
                next_sys += 1UI
                key = next_sys
                If wbit Then pending(key) = p
            End SyncLock
            Try
                send_data(s, f, wbit, BitConverter.GetBytes(key), body)
            Catch ex As Exception
                SyncLock pending
                    pending.Remove(key)
                End SyncLock
                Return -1
            End Try
            If Not wbit OrElse Not block Then Return 0
            If Not p.done.WaitOne(CInt(conf_value("T3", "45")) * 1000) Then
                SyncLock pending
                    pending.Remove(key)
                End SyncLock
                Return -4
            End If
            reply = p.reply
            If callback IsNot Nothing Then callback(If(p.got, 0, -3), p.reply)
            Return If(p.got, 0, -3)
        End Function
#End Region

    End Class

    ''' <summary>The engine library's system calls, done in managed code.</summary>
    Partial Public Class eng_lib
        Private Shared last_error As Integer = 0
        Private Shared ReadOnly locks As New Dictionary(Of IntPtr, String)
        Private Shared next_handle As Integer = 0

        ''' <summary>
        ''' Delivers msg to the WndProc of the window h on its own thread and returns the result,
        ''' as user32's SendMessage would.
        ''' </summary>
        Public Shared Function SendMessage(ByVal h As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
            ' Only a Windows Forms control of this process receives the message here. Any other
            ' handle, or a disposed control, gives zero and nothing is delivered. In user32,
            ' SendMessage delivers to any window, including windows of other processes.
            Dim c = Windows.Forms.Control.FromHandle(h)
            If c Is Nothing OrElse c.IsDisposed Then Return IntPtr.Zero
            Dim deliver As Func(Of IntPtr) = Function()
                                                 Dim m = Windows.Forms.Message.Create(h, msg, wp, lp)
                                                 Dim args As Object() = {m}
                                                 GetType(Windows.Forms.Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, args)
                                                 Return CType(args(0), Windows.Forms.Message).Result
                                             End Function
            Try
                If c.InvokeRequired Then Return CType(c.Invoke(deliver), IntPtr)
                Return deliver()
            Catch ex As ObjectDisposedException
                Return IntPtr.Zero
            Catch ex As InvalidOperationException
                Return IntPtr.Zero
            End Try
        End Function

        Public Shared Function SendMessage(ByVal h As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As Integer) As IntPtr
            Return SendMessage(h, msg, wp, New IntPtr(lp))
        End Function

        ''' <summary>
        ''' A named lock between processes: a file in the temp folder holding the owner's process id,
        ''' held until CloseHandle. GetLastError then gives 183 while a live process, this one
        ''' included, holds the name.
        ''' </summary>
        Public Shared Function CreateMutex(ByVal attr As IntPtr, ByVal owner As Boolean, ByVal name As String) As IntPtr
            ' attr and owner are ignored, so the calling thread never gets ownership as it does
            ' with a Win32 mutex created with owner set. The lock is a file that stays on disk if
            ' CloseHandle is never called, whereas a Win32 mutex ends with its last handle. A
            ' leftover file blocks only while the process id written in it is still running.
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), name & ".lock")
            last_error = 0
            If locks.ContainsValue(path) Then last_error = 183
            Try
                If last_error = 0 AndAlso IO.File.Exists(path) Then
                    Dim pid = CInt(IO.File.ReadAllText(path).Trim())
                    If pid <> Process.GetCurrentProcess().Id AndAlso process_alive(pid) Then last_error = 183
                End If
            Catch ex As Exception
            End Try
            If last_error = 0 Then IO.File.WriteAllText(path, Process.GetCurrentProcess().Id.ToString())
            next_handle += 1
            Dim h As New IntPtr(next_handle)
            locks(h) = If(last_error = 0, path, Nothing)
            Return h
        End Function

        Private Shared Function process_alive(ByVal pid As Integer) As Boolean
            Try
                Return Not Process.GetProcessById(pid).HasExited
            Catch ex As ArgumentException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Only CreateMutex sets this value, and all threads share it. Win32's GetLastError is kept
        ''' per thread and set by most system calls.
        ''' </summary>
        Public Shared Function GetLastError() As Integer
            Return last_error
        End Function

        Public Shared Function CloseHandle(ByVal h As IntPtr) As Boolean
            Dim path As String = Nothing
            If Not locks.TryGetValue(h, path) Then Return False
            locks.Remove(h)
            If path IsNot Nothing AndAlso IO.File.Exists(path) Then IO.File.Delete(path)
            Return True
        End Function
    End Class

End Namespace
