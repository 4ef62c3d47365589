Imports DshEngClass
''' <summary>
''' Handles S16F27 control commands and replies with S16F28.
''' </summary>
Class s16f27_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S16F27 : Control Command Request
    Public Shared Sub s16f27(ByVal trid As UInt32, ByRef smsg As DshEngClass.DSHMSG)
        OutLog(" S16F27 : Control Command Request")

        Dim info As New DshCjCmd
        Dim ack As Integer = 0
        Dim trc As Integer
        Dim drc As DshS16F27Rsp
        Dim art As DshS16F28Response
        trc = info.decode(smsg)
        If trc = 0 Then
            Call disp_cj_info.disp_DshCjCmd(info)
            ' A zero ack from the settings form builds a response with error code 1 "errtext". Any
            ' other value builds one with no error.
            ack = formAckSet.get_ack_data(25)
            If ack = 0 Then
                drc = New DshS16F27Rsp(ack, 1, "errtext")
            Else
                drc = New DshS16F27Rsp(ack)
            End If
        Else
            OutLog(" !! S16F27 decode error")
            ack = 0
            ' A decode failure answers ack 0 with error code 5.
            drc = New DshS16F27Rsp(ack, 5, "decode error")
        End If
        art = New DshS16F28Response()
        Call art.response(trid, drc)
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub
End Class
