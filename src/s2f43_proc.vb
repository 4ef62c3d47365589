Imports DshEngClass
''' <summary>
''' Handles S2F43 spooling reset and replies with S2F44.
''' </summary>
Class s2f43_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S2F43 : Reset Stream and Function(Spooling)
    Public Shared Sub s2f43(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S2F43 Reset Stream and Function(Spooling)")
        Dim spool_class As New DshSpool
        Dim info As New DshSpoolList
        Dim err As Integer = 0
        Dim drc As DshSpoolRsp
        Dim art As DshS2F44Response
        Dim ea As Integer

        err = info.decode(smsg)
        If err = 0 Then
            For i As Integer = 0 To info.count - 1
                Dim str As Integer = info.list(i).stream
                OutLog(" s2f43() s=" & str.ToString)
                ' Each listed stream's spool set is cleared, refilled with the requested
                ' functions, then committed by set(str). A stream listed with no functions
                ' therefore ends up cleared.
                Call spool_class.clear_stream(str)
                For j As Integer = 0 To info.list(i).count - 1
                    Call spool_class.add_func(str, info.list(i).func_list(j))
                Next j
                Call spool_class.set(str)
            Next i
            Call disp_spool.disp_DshSpool(spool_class)
            ' The ack is taken from the settings form after spooling has already been changed, so
            ' a non-zero ack does not undo the change.
            ea = formAckSet.get_ack_data(4)
            drc = New DshSpoolRsp(ea)
            ' A non-zero ack echoes every requested stream/function pair with strack 1.
            If ea <> 0 Then
                For i As Integer = 0 To info.count - 1
                    For j As Integer = 0 To info.list(i).count - 1
                        Dim unit As New DshSpoolRspUnit
                        unit.strack = 1
                        unit.stream = info.list(i).stream
                        unit.func = info.list(i).func_list(j)
                        Call drc.add(unit)
                    Next j
                Next i
            End If
        Else
            ' A decode failure replies ack 1 with no units and changes no spooling.
            ea = 1
            drc = New DshSpoolRsp(ea)
        End If
        art = New DshS2F44Response
        Call art.response(trid, drc)
        Call spool_class.Dispose()
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub

End Class
