''' <summary>
''' Handles S14F9 control job creation. It decodes the job, registers it through set, and displays
''' it unless get_proc_state reports 10. It replies with S14F10 using ack setting 16, where a
''' nonzero ack adds five errors with codes 1, 4, 7, 10 and 13. A decode failure replies with code 5
''' and no errors. Only after the reply, and only for a zero ack, a state of 10 stores the cjid and
''' sends the WP a message.
''' </summary>
Module s14f9_proc

	Private Sub OutLog(ByVal str As String)
		formMain.fm.OutLog(str + vbLf)
	End Sub

	Public Sub s14f9(ByVal trid As UInteger, ByRef smsg As DshEngClass.DSHMSG)
		Dim rcode As Integer
		Dim ei, scnt, ecnt, proc_state As Integer
		Dim cjname As String
		Dim s14f10_res As DshEngClass.DshS14F10Response

		cjname = ""

		OutLog("  S14F9 : Create Object Request(Cj)")
		Dim req_class As DshEngClass.DshCj
		Dim rsp As DshEngClass.DshS14Rsp

		rsp = New DshEngClass.DshS14Rsp
		s14f10_res = New DshEngClass.DshS14F10Response
		rcode = 0
		ecnt = 0
		req_class = New DshEngClass.DshCj

		ei = req_class.decode(smsg)
		OutLog("  S14F9 decode() ei=" + ei.ToString)
		If ei = 0 Then
			cjname = req_class.cjid

			' set is attempted only after a successful decode, and cjname is taken before it.
			ei = req_class.[set]()
			OutLog("  S14F9 req_class.set() = " + ei.ToString)
			If ei = 0 Then
				proc_state = DshWpInfo.get_proc_state()
				If (proc_state = 10) Then
					' WP PJOBMG 中は、Complete にしない
				Else
					disp_cj_info.disp_DshCj(req_class)
				End If
			End If
			' The ack is read whether or not set succeeded, so a failed set still replies with the
			' configured ack.
			rcode = formAckSet.get_ack_data(16)
			If (rcode <> 0) Then
				ecnt = 5
			End If
			rsp.init_set(req_class, rcode)
			For scnt = 0 To ecnt - 1
				rsp.add_error(scnt * 3 + 1, "errtext-" + scnt.ToString)
			Next
		Else            ' decode error
			OutLog("  !! S14F9 decode error")
			rcode = 5
			rsp.init_set(req_class, rcode)

			For scnt = 0 To ecnt - 1
				rsp.add_error(scnt * 3 + 1, "errtext-" + scnt.ToString)
			Next
		End If
		s14f10_res.response(trid, rsp)

		If rcode = 0 Then
			' スレッドの状態を確認し、Active に
			proc_state = DshWpInfo.get_proc_state()
			If (proc_state = 10) Then
				' The cjid is stored before the WP message is sent.
				DshWpInfo.set_cjid(cjname)
				DshWpInfo.send_wp_msg(2, &HE09, 0, 0, IntPtr.Zero, IntPtr.Zero)
			End If
		End If
	End Sub

End Module
