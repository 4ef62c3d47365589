''' <summary>
''' Process worker (target 2). For each carrier the load worker hands over (&H8001): state 101
''' wait for the recipe (S15F13, CE 3003 RecipeRequested), 9 the process job (S16F11, CE 3004),
''' 10 the control job (S14F9, CE 3005), 11-13 processing (CE 3006 ProcessStarted), 16 wait for
''' the control job's delete (S14F11, CE 3007 ProcessCompleted); then the carrier goes to the
''' unload worker (&H8002) and the state is 0.
''' </summary>
Public Class WpProc
    Inherits WpWorker

    Public Sub New()
        target = 2
    End Sub

    Public Sub start_proc()
        start()
    End Sub

    Public Sub stop_proc()
        [stop]()
    End Sub

    Protected Overrides Sub set_state(ByVal st As Integer)
        DshWpInfo.set_proc_state(st)
    End Sub

    Protected Overrides Sub work()
        Do
            If Not wait_msg(&H8001) Then Exit Sub
            lamp(1)
            If Not wait_host(101, 3003, &HF0D) Then Exit Sub
            If Not wait_host(9, 3004, &H100B) Then Exit Sub
            If Not wait_host(10, 3005, &HE09) Then Exit Sub
            OutLog("  WP process : rcp=" + DshWpInfo.get_rcpid() + " prj=" + DshWpInfo.get_prjid() + " cj=" + DshWpInfo.get_cjid())
            If Not send_ce(3006) Then Exit Sub
            If Not [step](11, 500) Then Exit Sub
            If Not [step](12, 500) Then Exit Sub
            If Not [step](13, 500) Then Exit Sub
            If Not wait_host(16, 3007, &HE0B) Then Exit Sub
            DshWpInfo.send_wp_msg(3, &H8002, 0, 0, IntPtr.Zero, IntPtr.Zero)
            set_state(0)
            lamp(0)
        Loop
    End Sub

End Class
