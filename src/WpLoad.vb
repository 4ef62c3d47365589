Imports System.Threading

''' <summary>
''' Load worker (target 1). After the start-up message &H8000 it loads a carrier each time
''' trigEvent is set (WP開始, then the unload worker after each carrier): state 1 arrival, 4 wait
''' for ProceedWithCarrier (S3F17, announced by CE 3001 CarrierArrived), 6 docking and mapping,
''' 8 wait for ProceedWithCarrier again (CE 3002 CarrierIDVerified), 9 loaded; then the carrier
''' goes to the process worker (&H8001) and the state is 0.
''' </summary>
Public Class WpLoad
    Inherits WpWorker

    Public trigEvent As New AutoResetEvent(False)

    Public Sub New()
        target = 1
    End Sub

    Public Sub start_load()
        start()
    End Sub

    Public Sub stop_load()
        [stop]()
        trigEvent.Set()
    End Sub

    Protected Overrides Sub set_state(ByVal st As Integer)
        DshWpInfo.set_load_state(st)
    End Sub

    Protected Overrides Sub work()
        Dim n As Integer = 0

        '装置一斉立ち上げ待ち
        If Not wait_msg(&H8000) Then
            Exit Sub
        End If
        Do
            trigEvent.WaitOne()
            If Not running Then
                Exit Sub
            End If
            n += 1
            OutLog("  WP load : carrier " + n.ToString)
            lamp(1)
            If Not [step](1, 500) Then Exit Sub
            If Not wait_host(4, 3001, &H311) Then Exit Sub
            If Not [step](6, 500) Then Exit Sub
            If Not wait_host(8, 3002, &H311) Then Exit Sub
            If Not [step](9, 500) Then Exit Sub
            DshWpInfo.send_wp_msg(2, &H8001, n, 0, IntPtr.Zero, IntPtr.Zero)
            set_state(0)
            lamp(0)
        Loop
    End Sub

End Class
