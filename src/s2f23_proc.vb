Imports DshEngClass
''' <summary>
''' Handles S2F23 trace setup and replies with S2F24.
''' </summary>
Class s2f23_proc

    'pp_proc for S2F23 : Trace Condition Received
    Public Shared Sub s2f23(ByVal trid As UInt32, ByRef smsg As DshEngClass.DSHMSG)

        DshLog.log(" S2F23 : Trace Condition Received***" & vbLf)
        Dim ack As Integer = 0
        Dim drc As DshS2F24Response

        Dim ea As Integer
        Dim trace_info As New DshTrace
        ea = trace_info.decode(smsg)

        ' Any non-negative decode result counts as success here. The trace is stored and enabled
        ' before the ack is chosen, so it stays active whatever the settings form returns.
        If ea >= 0 Then
            Call trace_info.set()
            Call trace_info.enable()
            Call disp_trace_info.disp_DshTrace(trace_info)
            ack = formAckSet.get_ack_data(2)
            drc = New DshS2F24Response
            Call drc.response(trid, ack)
        Else
            ' A decode failure replies with ack 1 and stores no trace.
            ack = 1
            drc = New DshS2F24Response
            Call drc.response(trid, ack)
        End If
        Call trace_info.Dispose()
        Call drc.Dispose()
    End Sub

End Class
