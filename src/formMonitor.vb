''' <summary>
''' ﾓﾆﾀｰ画面: control mode (message 3013, WParam 0 OFFLINE / 1 ONLINE), access mode (message
''' 3014, 0 MANUAL / 1 AUTO) and the three worker states, refreshed by timer_state.
''' </summary>
Public Class formMonitor

    Private Sub formMonitor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Registers this window with DshWpInfo, which posts messages 3013 and 3014 to it. The
        ' monitor state is 1 while the window is open and -1 after it closes.
        DshWpInfo.wp_monitor = Me
        DshWpInfo.set_monitor_state(1)
        ' Modes are read once here, and later changes arrive as messages. The three worker states
        ' are polled by the timer instead.
        show_control(DshWpInfo.get_control_mode())
        show_access(DshWpInfo.get_access_mode())
        show_state()
        timer_state.Enabled = True
    End Sub

    Private Sub formMonitor_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' The timer stops before the registration is withdrawn, so no later tick reads states for
        ' a closed window.
        timer_state.Enabled = False
        DshWpInfo.wp_monitor = Nothing
        DshWpInfo.set_monitor_state(-1)
        ' Clearing f_monitor and enabling the button lets formMain open a new monitor.
        formMain.f_monitor = Nothing
        formMain.fm.btnMonitor.Enabled = True
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case 3013
                show_control(CInt(m.WParam))
            Case 3014
                show_access(CInt(m.WParam))
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub show_control(ByVal mode As Integer)
        ' Any mode other than 1 shows OFFLINE, with the raw number after it; e.g. 2 gives "OFFLINE
        ' (2)".
        lblControl.Text = "Control mode : " + If(mode = 1, "ONLINE", "OFFLINE") + " (" + mode.ToString + ")"
    End Sub

    Private Sub show_access(ByVal mode As Integer)
        lblAccess.Text = "Access mode  : " + If(mode = 1, "AUTO", "MANUAL") + " (" + mode.ToString + ")"
    End Sub

    Private Sub show_state()
        lblLoad.Text = "load    state : " + DshWpInfo.get_load_state().ToString
        lblProc.Text = "process state : " + DshWpInfo.get_proc_state().ToString
        lblUnload.Text = "unload  state : " + DshWpInfo.get_unload_state().ToString
    End Sub

    Private Sub timer_state_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer_state.Tick
        show_state()
    End Sub

End Class
