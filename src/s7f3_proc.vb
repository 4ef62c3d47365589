Imports DshEngClass
Class s7f3_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S7F3 : Process Program Send
    Public Shared Sub s7f3(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S7F3 : Process Program Send")
        Dim info As New DshPP
        Dim ack As Integer
        Dim art As New DshS7F4Response

        If info.decode(smsg) = 0 Then
            Call disp_pp_info.disp_DshPP(info)
            ' The ack comes from formAckSet slot 13.
            ack = formAckSet.get_ack_data(13)
            If ack = 0 Then
                ' The PP is stored only on ack 0, so a rejected program never enters the list that
                ' the PP window reads.
                Call info.set()
            End If
        Else
            OutLog(" !! S7F3 decode error")
            ' A decode failure answers with ack 1 and stores nothing.
            ack = 1
        End If
        Call art.response(trid, ack)
        Call info.Dispose()
        Call art.Dispose()
    End Sub

End Class
