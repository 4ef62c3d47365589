Imports DshEngClass
Class s3f35_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S3F35 : Reticle Transfer Job Request
    Public Shared Sub s3f35(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S3F35 : Reticle Transfer Job Request")
        Dim info As New DshReticleJob
        Dim ack As Integer
        Dim drc As DshPortActionRsp
        Dim art As DshS3F36Response

        If info.decode(smsg) = 0 Then
            ' The request fields are logged directly instead of through a disp_ helper, and the
            ' remove and place lists are joined with commas.
            OutLog("    jobaction  = " + info.action)
            OutLog("    podid      = " + info.podid)
            OutLog("    inptn      = " + info.inptn.ToString + "  outptn = " + info.outptn.ToString)
            OutLog("    attr count = " + info.attr_list.Count.ToString)
            OutLog("    remove     = " + String.Join(",", info.remove_list))
            OutLog("    place      = " + String.Join(",", info.place_list))
            ' The ack comes from formAckSet slot 11, and a nonzero ack adds one error.
            ack = formAckSet.get_ack_data(11)
            ' The port action response type also carries the S3F36 reply.
            drc = New DshPortActionRsp(ack)
            If ack <> 0 Then
                Call drc.add_error(1, "err_text0")
            End If
        Else
            OutLog(" !! S3F35 decode error")
            ' A decode failure always answers with ack 1 and error code 99.
            ack = 1
            drc = New DshPortActionRsp(ack)
            Call drc.add_error(99, "Msg Format Error")
        End If
        ' Unlike the port handlers, this response is sent without being logged first.
        art = New DshS3F36Response
        Call art.response(trid, drc)
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub

End Class
