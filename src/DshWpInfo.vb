Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' What the WP scenario shares: the states of the load, process and unload workers (-1 = not
''' started), the monitor state, 終了予約, control and access mode, the ids the host gave, the
''' monitor window, and one message queue per worker (target 1 load, 2 process, 3 unload).
''' </summary>
Public Class DshWpInfo
    Private Shared load_state As Integer = -1
    Private Shared proc_state As Integer = -1
    Private Shared unload_state As Integer = -1
    Private Shared monitor_state As Integer = -1
    Private Shared end_reservation As Boolean = False
    Private Shared control_mode As Integer = 0
    Private Shared access_mode As Integer = 0
    Private Shared cjid As String = ""
    Private Shared prjid As String = ""
    Private Shared rcpid As String = ""

    Public Shared wp_monitor As formMonitor = Nothing       'ﾓﾆﾀｰ画面

    ' 1 メッセージ = CoTaskMem ブロック (code, wp, lp, p1, p2)
    Private Shared wp_list() As DshList = {New DshList(16), New DshList(16), New DshList(16)}
    Private Shared wp_event() As AutoResetEvent = {New AutoResetEvent(False), New AutoResetEvent(False), New AutoResetEvent(False)}

    Public Shared Sub set_load_state(ByVal st As Integer)
        load_state = st
    End Sub
    Public Shared Function get_load_state() As Integer
        Return load_state
    End Function
    Public Shared Sub set_proc_state(ByVal st As Integer)
        proc_state = st
    End Sub
    Public Shared Function get_proc_state() As Integer
        Return proc_state
    End Function
    Public Shared Sub set_unload_state(ByVal st As Integer)
        unload_state = st
    End Sub
    Public Shared Function get_unload_state() As Integer
        Return unload_state
    End Function
    Public Shared Sub set_monitor_state(ByVal st As Integer)
        monitor_state = st
    End Sub

    Public Shared Sub set_end_reservation()
        end_reservation = True
    End Sub
    Public Shared Sub reset_end_reservation()
        end_reservation = False
    End Sub
    Public Shared Function get_end_reservation() As Boolean
        Return end_reservation
    End Function

    Public Shared Sub set_control_mode(ByVal mode As Integer)
        control_mode = mode
    End Sub
    Public Shared Function get_control_mode() As Integer
        Return control_mode
    End Function
    Public Shared Sub set_access_mode(ByVal mode As Integer)
        access_mode = mode
    End Sub
    Public Shared Function get_access_mode() As Integer
        Return access_mode
    End Function

    Public Shared Sub set_cjid(ByVal id As String)
        cjid = id
    End Sub
    Public Shared Function get_cjid() As String
        Return cjid
    End Function
    Public Shared Sub set_prjid(ByVal id As String)
        prjid = id
    End Sub
    Public Shared Function get_prjid() As String
        Return prjid
    End Function
    Public Shared Sub set_rcpid(ByVal id As String)
        rcpid = id
    End Sub
    Public Shared Function get_rcpid() As String
        Return rcpid
    End Function

    ''' <summary>
    ''' Queues a message for a worker. code is stream*256+function of a host message, &H8000 the
    ''' start-up broadcast, &HFFFE ends the worker's current wait. A full queue drops the message.
    ''' </summary>
    Public Shared Sub send_wp_msg(ByVal target As Integer, ByVal code As Integer, ByVal wp As Integer, ByVal lp As Integer, ByVal p1 As IntPtr, ByVal p2 As IntPtr)
        Dim p As IntPtr = Marshal.AllocCoTaskMem(32)
        Marshal.WriteInt32(p, 0, code)
        Marshal.WriteInt32(p, 4, wp)
        Marshal.WriteInt32(p, 8, lp)
        Marshal.WriteIntPtr(p, 16, p1)
        Marshal.WriteIntPtr(p, 24, p2)
        If wp_list(target - 1).put(p) <> 0 Then
            Marshal.FreeCoTaskMem(p)
        End If
        wp_event(target - 1).Set()
    End Sub

    ''' <summary>
    ''' Takes the next message code of a worker, waiting up to timeout_ms; -1 when none came.
    ''' </summary>
    Public Shared Function recv_wp_msg(ByVal target As Integer, ByVal timeout_ms As Integer) As Integer
        Dim p As IntPtr = wp_list(target - 1).get()
        If p = IntPtr.Zero Then
            wp_event(target - 1).WaitOne(timeout_ms)
            p = wp_list(target - 1).get()
            If p = IntPtr.Zero Then
                Return -1
            End If
        End If
        Dim code As Integer = Marshal.ReadInt32(p)
        Marshal.FreeCoTaskMem(p)
        Return code
    End Function

    ''' <summary>
    ''' Drops what an earlier run left in a worker's queue.
    ''' </summary>
    Public Shared Sub clear_wp_msg(ByVal target As Integer)
        wp_list(target - 1).clear()
    End Sub

End Class

''' <summary>
''' One scenario worker: a thread that runs work() until stop (or &HFFFE), with the steps the
''' three share. target is 1 load, 2 process, 3 unload; its lamp is message 3019 + target: lime
''' while the worker holds a carrier, black when idle or stopped, red when a step failed.
''' </summary>
Public MustInherit Class WpWorker
    Protected target As Integer
    Protected running As Boolean = False

    Protected MustOverride Sub work()
    Protected MustOverride Sub set_state(ByVal st As Integer)

    Protected Sub start()
        DshWpInfo.clear_wp_msg(target)
        set_state(0)
        running = True
        Dim th As New Thread(AddressOf run)
        th.IsBackground = True
        th.Start()
    End Sub

    Protected Sub [stop]()
        running = False
    End Sub

    ''' <summary>
    ''' A stopped worker goes back to -1 with a black lamp; a failed one keeps its state and red.
    ''' </summary>
    Private Sub run()
        work()
        If Not running Then
            set_state(-1)
            lamp(0)
        End If
    End Sub

    Protected Shared Sub OutLog(ByVal str As String)
        formMain.fm.OutLog(str)
    End Sub

    ''' <summary>1 busy (lime), 0 idle (black), other = error (red).</summary>
    Protected Sub lamp(ByVal v As Integer)
        WinAPI.SendMessage(formMain.h_main, 3019 + target, v, 0)
    End Sub

    ''' <summary>
    ''' Marks a failed step: red lamp, and the worker ends.
    ''' </summary>
    Protected Function fail(ByVal str As String) As Boolean
        OutLog("  !! WP" + target.ToString + " " + str)
        lamp(2)
        Return False
    End Function

    ''' <summary>
    ''' Announces the step to the host with the S6F11 of ceid. False when it could not be sent.
    ''' </summary>
    Protected Function send_ce(ByVal ceid As Integer) As Boolean
        Dim content As DshEngClass.DshCeContent = Nothing
        Dim ei As Integer = New DshEngClass.DshCE(CUInt(ceid)).send(False, content, Nothing)
        OutLog("  WP" + target.ToString + " CE " + ceid.ToString + " send() ei=" + ei.ToString)
        If ei <> 0 Then
            Return fail("CE " + ceid.ToString + " send error")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets state st, announces it with ceid and waits for the host message code.
    ''' </summary>
    Protected Function wait_host(ByVal st As Integer, ByVal ceid As Integer, ByVal code As Integer) As Boolean
        set_state(st)
        Return send_ce(ceid) AndAlso wait_msg(code)
    End Function

    ''' <summary>
    ''' Waits for code, dropping other codes. False when the worker is stopped or &HFFFE came.
    ''' </summary>
    Protected Function wait_msg(ByVal code As Integer) As Boolean
        Dim c As Integer
        Do
            c = DshWpInfo.recv_wp_msg(target, 100)
            If c = &HFFFE Then
                running = False
            End If
            If Not running Then
                Return False
            End If
        Loop Until c = code
        Return True
    End Function

    ''' <summary>A timed step of state st (ms milliseconds on formMain's timer).</summary>
    Protected Function [step](ByVal st As Integer, ByVal ms As Integer) As Boolean
        Dim tn As Integer
        set_state(st)
        tn = formMain.fm.dsh_timer.dsh_start_timer(ms)
        If tn < 0 Then
            Return fail("no free timer")
        End If
        formMain.fm.dsh_timer.wait_event(tn)
        Return running
    End Function

End Class
