Imports DshEngClass
Class s3f27_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S3F27 : Change Access
    Public Shared Sub s3f27(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S3F27 : Change Access")
        Dim info As New DshPortAccess
        Dim ack As Integer
        Dim drc As DshPortAccessRsp
        Dim art As DshS3F28Response

        ' decode returns 0 on success, and the ack comes from formAckSet slot 10.
        If info.decode(smsg) = 0 Then
            Call disp_port.disp_DshPortAccess(info)
            ack = formAckSet.get_ack_data(10)
            drc = New DshPortAccessRsp(ack)
            If ack <> 0 Then
                ' A nonzero ack adds one error for each port in the request; for example, two
                ' ports give err_text0 and err_text1.
                For i As Integer = 0 To info.count - 1
                    Call drc.add_error(info.port_list(i), 1, "err_text" + i.ToString)
                Next i
            End If
        Else
            OutLog(" !! S3F27 decode error")
            ack = 1
            drc = New DshPortAccessRsp(ack)
            ' Nothing was decoded, so the single format error is reported against port 0.
            Call drc.add_error(0, 99, "Msg Format Error")
        End If
        Call disp_port.disp_DshPortAccessRsp(drc)
        art = New DshS3F28Response
        ' The response is logged and sent on both paths, then disposed along with the request.
        Call art.response(trid, drc)
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub

End Class
