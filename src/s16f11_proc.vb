''' <summary>
''' Handles S16F11 process job creation. It decodes and registers the job, and displays it unless
''' the state is 9. It answers with S16F12. The ack comes from setting 22, and a failed set forces
''' it to 0. An ack of 0 adds three errors with codes 3, 4 and 5. A decode failure sends prjid "
''' " with one error, code 5. Only an ack of exactly 1 in state 9 stores the prjid and messages the
''' WP.
''' </summary>
Module s16f11_proc

	Private Sub OutLog(ByVal str As String)
		formMain.fm.OutLog(str + vbLf)
	End Sub

	Public Sub s16f11(ByVal trid As UInteger, ByRef smsg As DshEngClass.DSHMSG)
		Dim prj_info As DshEngClass.DshPrj
		Dim s16f12 As DshEngClass.DshS16F12Response
		Dim rsp As DshEngClass.DshS16Rsp
		Dim prjid As String
		Dim ack As Integer
		Dim ei, proc_state, ecnt, scnt As Integer

		OutLog("  S16F11 : PRJob Create")

		prjid = ""
		prj_info = New DshEngClass.DshPrj
		ack = 0
		ecnt = 0
		ei = prj_info.decode(smsg)
		OutLog("  S16F11 decode ei=" + ei.ToString)
		If ei = 0 Then
			prjid = prj_info.prjid
			ei = prj_info.[set]()
			OutLog("  S16F11 set ei=" + ei.ToString)
			If ei = 0 Then
				' オートハンドリングしていなかったら
				proc_state = DshWpInfo.get_proc_state()
				If (proc_state = 9) Then
				Else
					disp_prj_info.disp_DshPrj(prj_info)
				End If
				ack = formAckSet.get_ack_data(22)
			Else
				ack = 0
			End If
			If (ack = 0) Then
				ecnt = 3
			End If
			rsp = New DshEngClass.DshS16Rsp(prj_info.prjid, ack)
			For scnt = 0 To ecnt - 1
				rsp.add_error(scnt + 3, "errtext-" + scnt.ToString)
			Next
		Else
			OutLog("  !! S16F11 decode error")
			ack = 0
			ecnt = 1
			' prj_info may be only partly decoded here, so a fixed blank id of four spaces is sent
			' instead of its prjid.
			rsp = New DshEngClass.DshS16Rsp("    ", ack)
			rsp.add_error(5, "S16F11 decode error")
		End If

		s16f12 = New DshEngClass.DshS16F12Response
		s16f12.response(trid, rsp)
		If (ack = 1) Then
			' スレッドの状態を確認し、まだ生成指示していなかったら、Active に
			proc_state = DshWpInfo.get_proc_state()
			OutLog("  S16F11 st=" + proc_state.ToString)
			If (proc_state = 9) Then
				DshWpInfo.set_prjid(prjid)
				DshWpInfo.send_wp_msg(2, &H100B, 0, 0, IntPtr.Zero, IntPtr.Zero)
			End If
		End If
	End Sub

End Module
