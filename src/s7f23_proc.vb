Imports DshEngClass
Class s7f23_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S7F23 : Formatted Process Program Send
    Public Shared Sub s7f23(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S7F23 : Formatted Process Program Send")
        Dim info As New DshFPP
        Dim ack As Integer
        Dim art As New DshS7F24Response

        If info.decode(smsg) = 0 Then
            Call disp_fpp_info.disp_DshFPP(info)
            ' The ack comes from formAckSet slot 14.
            ack = formAckSet.get_ack_data(14)
            If ack = 0 Then
                ' The decoded FPP is stored only when the ack is 0, so a rejected program is not
                ' kept.
                Call info.set()
            End If
        Else
            OutLog(" !! S7F23 decode error")
            ' A decode failure answers with ack 1 and stores nothing.
            ack = 1
        End If
        Call art.response(trid, ack)
        Call info.Dispose()
        Call art.Dispose()
    End Sub

End Class
