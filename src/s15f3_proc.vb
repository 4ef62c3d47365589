''' <summary>
''' Answers an S15F3 recipe name action request by decoding the incoming message and showing the
''' decoded request. It then builds an S15 response whose code and error entries depend on decode
''' success and a configured ack setting. The response is sent as S15F4 under the caller's
''' transaction id, and the request, response and sender objects are all disposed afterwards.
''' </summary>
Module s15f3_proc

    Private Sub OutLog(ByVal str As String)
        ' A line feed is appended so that each call ends its own log line.
        DshLog.log(str + vbLf)
    End Sub

    Public Sub s15f3(ByVal trid As UInteger, ByRef smsg As DshEngClass.DSHMSG)
        Dim rcp_name_act As DshEngClass.DshRecipeNameAction
        Dim rcp_name_act_rsp As DshEngClass.DshS15Rsp
        Dim rcp_name_act_rsp_f4 As DshEngClass.DshS15F4Response
        Dim ei, rcode, scnt, ecnt As Integer

        OutLog(" S15F3 : Recipe Name Action Request")
        rcp_name_act = New DshEngClass.DshRecipeNameAction
        rcode = 0
        ecnt = 0
        ei = rcp_name_act.decode(smsg)
        If ei = 0 Then
            disp_rcp_info.disp_DshRecipeNameAction(rcp_name_act)

            ' A non-zero ack from setting 18 adds two error entries, with codes 5 and 7 (scnt * 2
            ' + 5).
            rcode = formAckSet.get_ack_data(18)
            If (rcode <> 0) Then
                ecnt = 2
            End If
            rcp_name_act_rsp = New DshEngClass.DshS15Rsp(rcode)
            ' With ecnt at 0 this loop runs no times, so a zero ack sends code 0 with no errors.
            For scnt = 0 To ecnt - 1
                rcp_name_act_rsp.add_error(scnt * 2 + 5, "errtext-" + scnt.ToString)
            Next
        Else            ' decode error
            OutLog(" !! S15F3 decode error")
            ' A decode error sends code 5 with one error entry, code 5.
            rcode = 5
            ecnt = 1
            rcp_name_act_rsp = New DshEngClass.DshS15Rsp(rcode)
            For scnt = 0 To ecnt - 1
                rcp_name_act_rsp.add_error(scnt * 2 + 5, "errtext-" + scnt.ToString)
            Next
        End If
        rcp_name_act_rsp_f4 = New DshEngClass.DshS15F4Response
        ' Passing trid through pairs this reply with the request's transaction.
        rcp_name_act_rsp_f4.response(trid, rcp_name_act_rsp)

        ' Disposal comes only after response() has sent the message that uses these objects.
        rcp_name_act.Dispose()
        rcp_name_act_rsp.Dispose()
        rcp_name_act_rsp_f4.Dispose()
    End Sub

End Module
