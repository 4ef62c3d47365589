''' <summary>
''' Unload worker (target 3). For each carrier the process worker hands over (&H8002): state 1
''' undocking, then CE 3008 CarrierUnloaded and state 0. With 終了予約 set the scenario ends
''' (message 3013 to formMain); otherwise the load worker is triggered for the next carrier.
''' </summary>
Public Class WpUnload
    Inherits WpWorker

    Public Sub New()
        target = 3
    End Sub

    Public Sub start_unload()
        start()
    End Sub

    Public Sub stop_unload()
        [stop]()
    End Sub

    Protected Overrides Sub set_state(ByVal st As Integer)
        DshWpInfo.set_unload_state(st)
    End Sub

    Protected Overrides Sub work()
        Do
            If Not wait_msg(&H8002) Then Exit Sub
            lamp(1)
            If Not [step](1, 500) Then Exit Sub
            If Not send_ce(3008) Then Exit Sub
            set_state(0)
            lamp(0)
            If DshWpInfo.get_end_reservation() Then
                OutLog("  WP unload : 終了予約 -> end")
                WinAPI.SendMessage(formMain.h_main, 3013, 0, 0)
                Exit Sub
            End If
            formMain.f_WpLoad.trigEvent.Set()
        Loop
    End Sub

End Class
