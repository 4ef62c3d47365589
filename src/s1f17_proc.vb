Imports DshEngClass

''' <summary>
''' Handles S1F17 by switching the control mode to 1 and replying with S1F18.
''' </summary>
Class s1f17_proc

    'Online Request
    Public Shared Sub s1f17(ByVal trid As UInt32, ByRef smsg As DSHMSG)

        formMain.fm.OutLog(" S1F17 : Online Request" & vbLf)

        Dim ea As Integer
        Dim ack As Integer

        'control_state change
        Dim control_mode As Integer = 1
        Dim sv As DshSV
        sv = New DshSV(8194UI)
        ' A negative result from writing the status variable is only logged; the mode change and
        ' the reply still go ahead.
        ea = sv.set_value(control_mode)
        If ea < 0 Then
            formMain.fm.OutLog("  !! SV_ControlState change fail. ei=" + ea.ToString)
        End If
        Call sv.Dispose()

        Call DshWpInfo.set_control_mode(control_mode)

        If DshWpInfo.wp_monitor IsNot Nothing Then
            ' If the monitor window is open, it is sent message 3013 with the new mode as its
            ' wParam.
            WinAPI.SendMessage(DshWpInfo.wp_monitor.Handle, 3013, control_mode, 0)
        End If

        ack = formAckSet.get_ack_data(1)
        Dim drc As New DshS1F18Response
        Call drc.response(trid, ack)
        Call drc.Dispose()
    End Sub

End Class
