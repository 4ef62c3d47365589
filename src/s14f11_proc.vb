''' <summary>
''' Handles S14F11 for a control job. It decodes the job, deletes it by its cjid, shows it, and
''' answers with S14F12. The ack is taken from formAckSet setting 16. A nonzero ack adds five errors
''' with codes 1, 4, 7, 10 and 13 and texts errtext-0 to errtext-4. A decode failure answers code 5,
''' and because ecnt is still 0 at that point, no errors are added.
''' </summary>
Module s14f11_proc

	Private Sub OutLog(ByVal str As String)
		formMain.fm.OutLog(str + vbLf)
	End Sub

	Public Sub s14f11(ByVal trid As UInteger, ByRef smsg As DshEngClass.DSHMSG)
		Dim req_class As DshEngClass.DshCj
		Dim rsp As DshEngClass.DshS14Rsp
		Dim rcode, ei, scnt, ecnt, proc_state As Integer
		Dim d_res As DshEngClass.DshS14F12Response

		OutLog("  S14F11 : Delete Object Request(Cj)")
		rsp = New DshEngClass.DshS14Rsp
		d_res = New DshEngClass.DshS14F12Response

		rcode = 0
		ecnt = 0

		req_class = New DshEngClass.DshCj
		ei = req_class.decode(smsg)
		If ei = 0 Then
			' オートハンドリングしていなかったら
			proc_state = DshWpInfo.get_proc_state()
			If (proc_state = 16) Then
				' WPにPJオペレーション中キュー
				DshWpInfo.send_wp_msg(2, &HE0B, 0, 0, IntPtr.Zero, IntPtr.Zero)
			End If
			' PJ をDELETEする
			req_class.delete(req_class.cjid)
			disp_cj_info.disp_DshCj(req_class)
			rcode = formAckSet.get_ack_data(16)
			If (rcode <> 0) Then
				ecnt = 5
			End If
			rsp.init_set(req_class, rcode)
			For scnt = 0 To ecnt - 1
				rsp.add_error(scnt * 3 + 1, "errtext-" + scnt.ToString)
			Next
		Else
			OutLog("  !! S14F11 decode error")
			rcode = 5
			rsp.init_set(req_class, rcode)
			For scnt = 0 To ecnt - 1
				rsp.add_error(scnt * 3 + 1, "errtext-" + scnt.ToString)
			Next
		End If

		d_res.response(trid, rsp)

	End Sub


End Module
