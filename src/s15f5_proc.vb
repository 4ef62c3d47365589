Imports DshEngClass

Module s15f5_proc

	Private Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub

	''' <summary>
	''' Works like s15f3, except that a decoded request is acted on through do_rename() and the
	''' reply goes out as S15F6 under the same trid.
	''' </summary>
	Public Sub s15f5(ByVal trid As UInteger, ByRef smsg As DSHMSG)
		Dim rcp_rename As DshRecipeRename
		Dim s15_rsp As DshS15Rsp
		Dim s15f6_rsp As DshS15F6Response
		Dim ei, rcode, scnt, ecnt As Integer

		OutLog(" S15F5 : Recipe Rename Request")

		rcode = 0
		ecnt = 0
		rcp_rename = New DshRecipeRename
		ei = rcp_rename.decode(smsg)
		If ei = 0 Then
			disp_rcp_info.disp_DshRecipeRename(rcp_rename)
			' A negative result from do_rename becomes code 1 with three errors, codes 2, 3 and 4.
			' Zero or positive counts as success. No formAckSet setting is read.
			ei = rcp_rename.do_rename()
			If (ei < 0) Then
				rcode = 1
			End If
			If (rcode <> 0) Then
				ecnt = 3
			End If
			s15_rsp = New DshEngClass.DshS15Rsp(rcode)
			For scnt = 0 To ecnt - 1
				s15_rsp.add_error(scnt + 2, "err_text-" + scnt.ToString)
			Next
		Else
			OutLog(" !! S15F5 decode error")
			rcode = 5
			ecnt = 1
			s15_rsp = New DshEngClass.DshS15Rsp(rcode)
			' Here scnt + 2 gives the single entry code 2 with text "err_text-0", while the
			' response code itself is 5.
			For scnt = 0 To ecnt - 1
				s15_rsp.add_error(scnt + 2, "err_text-" + scnt.ToString)
			Next
		End If
		s15f6_rsp = New DshEngClass.DshS15F6Response
		' The reply is sent before any of the three objects below is disposed.
		s15f6_rsp.response(trid, s15_rsp)

		' Each object is disposed on both paths, since all three are always created.
		rcp_rename.Dispose()
		s15_rsp.Dispose()
		s15f6_rsp.Dispose()
	End Sub
End Module
