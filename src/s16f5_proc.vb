Imports DshEngClass
''' <summary>
''' Handles S16F5 job commands and replies with S16F6.
''' </summary>
Friend Class s16f5_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S16F5 : PRJob Command Requeset
    Public Shared Sub s16f5(ByVal trid As UInt32, ByRef smsg As DshEngClass.DSHMSG)
        OutLog(" S16F5 : PRJob Command Requeset")

        Dim info As New DshPrjCmd
        Dim ack As Integer
        Dim trc As Integer
        Dim err_count As Integer = 0
        Dim drc As DshS16Rsp
        Dim art As DshS16F6Response
        ack = 0
        err_count = 0
        trc = info.decode(smsg)

        If trc = 0 Then
            Call disp_prj_info.disp_DshPrjCmd(info)
            ' A zero ack adds two synthetic errors, codes 1 and 2 (i + 1).
            ack = formAckSet.get_ack_data(22)
            If ack = 0 Then
                err_count = 2
            End If
            drc = New DshS16Rsp(info.prjid, ack)
            For i As Integer = 0 To err_count - 1
                drc.add_error(i + 1, "err_text-" + i.ToString)
            Next i
        Else
            OutLog(" !! S16F5 decode error")
            ack = 0
            err_count = 1
            ' info.prjid is used even after a failed decode, so the reply carries whatever value
            ' info holds, together with error 5.
            drc = New DshS16Rsp(info.prjid, ack)
            drc.add_error(5, "decode error")
        End If
        art = New DshS16F6Response
        Call art.response(trid, drc)
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub
End Class
