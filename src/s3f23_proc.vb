Imports DshEngClass
Class s3f23_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S3F23 : Port Group Action Request
    Public Shared Sub s3f23(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S3F23 : Port Group Action Request")
        Dim info As New DshPortGroupAction
        Dim ack As Integer
        Dim drc As DshPortActionRsp
        Dim art As DshS3F24Response

        ' decode returns 0 on success. The ack then comes from formAckSet slot 8, and a nonzero
        ' ack adds one error to the response.
        If info.decode(smsg) = 0 Then
            Call disp_port.disp_DshPortGroupAction(info)
            ack = formAckSet.get_ack_data(8)
            drc = New DshPortActionRsp(ack)
            If ack <> 0 Then
                Call drc.add_error(1, "err_text0")
            End If
        Else
            OutLog(" !! S3F23 decode error")
            ' A decode failure always answers with ack 1 and error code 99.
            ack = 1
            drc = New DshPortActionRsp(ack)
            Call drc.add_error(99, "Msg Format Error")
        End If
        ' On both paths the response is logged and sent, then all three objects are disposed.
        Call disp_port.disp_DshPortActionRsp(drc)
        art = New DshS3F24Response
        Call art.response(trid, drc)
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub

End Class
