''' <summary>
''' Handles an S15F13 recipe create or update request. It decodes and stores the recipe, and
''' displays it unless the process state is 101. It answers with S15F14 using ack setting 20, where
''' a nonzero ack adds three errors with codes 2, 3 and 4. A decode failure answers code 5 with a
''' single error, code 2 and text err_text-0. After replying with code 0 in state 101, it records
''' the rcpid and messages the WP.
''' </summary>
Module s15f13_proc

    Private Sub OutLog(ByVal str As String)
        formMain.fm.OutLog(str + vbLf)
    End Sub

    Public Sub s15f13(ByVal trid As UInteger, ByRef smsg As DshEngClass.DSHMSG)
        Dim rcp_info As DshEngClass.DshRecipe
        Dim s15f14 As DshEngClass.DshS15F14Response
        Dim rsp As DshEngClass.DshS15Rsp
        Dim ei, rcode, scnt, ecnt, proc_state As Integer
        Dim rcpname As String = ""

        OutLog("  S15F13 : Create / Update Recipe Request")

        rcode = 0
        ecnt = 0
        rcp_info = New DshEngClass.DshRecipe
        ei = rcp_info.decode(smsg)
        If ei = 0 Then
            rcpname = rcp_info.rcpid
            ' Unlike S14F9 and S16F11, the result of set is not checked, so the ack path runs even
            ' if storing fails.
            rcp_info.[set]()
            ' オートハンドリングしていなかったら
            proc_state = DshWpInfo.get_proc_state()
            If (proc_state = 101) Then
            Else
                disp_rcp_info.disp_DshRecipe(rcp_info)
            End If

            rcode = formAckSet.get_ack_data(20)
            If (rcode <> 0) Then
                ecnt = 3
            End If
            rsp = New DshEngClass.DshS15Rsp(rcode)
            For scnt = 0 To ecnt - 1
                rsp.add_error(scnt + 2, "err_text-" + scnt.ToString)
            Next
        Else           ' decode error
            rcode = 5
            ecnt = 1
            rsp = New DshEngClass.DshS15Rsp(rcode)
            For scnt = 0 To ecnt - 1
                rsp.add_error(scnt + 2, "err_text-" + scnt.ToString)
            Next
        End If

        s15f14 = New DshEngClass.DshS15F14Response
        s15f14.response(trid, rsp)
        ' The WP follow-up happens after the reply is sent and is skipped for any nonzero code.
        If rcode = 0 Then
            ' スレッドの状態を確認し、Active に
            proc_state = DshWpInfo.get_proc_state()
            If (proc_state = 101) Then
                DshWpInfo.set_rcpid(rcpname)
                DshWpInfo.send_wp_msg(2, &HF0D, 0, 0, IntPtr.Zero, IntPtr.Zero)
            End If
        End If
    End Sub

End Module
