Imports DshEngClass
Class s7f1_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S7F1 : Process Program Load Inquire
    Public Shared Sub s7f1(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S7F1 : Process Program Load Inquire")
        Dim info As New DshPPI
        Dim ack As Integer
        Dim art As New DshS7F2Response

        If info.decode(smsg) = 0 Then
            Call disp_pp_info.disp_DshPPI(info)
            ' The ack comes from formAckSet slot 12. The reply holds only the ack, with no error
            ' list.
            ack = formAckSet.get_ack_data(12)
        Else
            OutLog(" !! S7F1 decode error")
            ' A decode failure answers with ack 5, not the 1 used by the other handlers.
            ack = 5
        End If
        Call art.response(trid, ack)
        Call info.Dispose()
        Call art.Dispose()
    End Sub

End Class
