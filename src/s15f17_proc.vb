Imports DshEngClass

Module s15f17_proc

	Private Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub

	''' <summary>
	''' Unlike the other handlers, the ack does not come from formAckSet. Success sends code 0 with
	''' no errors and the body of the asked recipe as S15F13 stored it ("" when none). A decode error
	''' sends code 5, one error, code 2, and "rcp_body".
	''' </summary>
	Public Sub s15f17(ByVal trid As UInteger, ByRef smsg As DSHMSG)
		Dim s15f18_rsp As DshS15F18Response
		Dim rcode, ei, scnt, ecnt As Integer
		Dim rcp As DshRecipeRetrieve
		Dim rcp_rsp As DshRcpS15F18Rsp


		OutLog(" S15F17 : Recipe Retrieve Request")

		rcode = 0
		ecnt = 0

		rcp = New DshRecipeRetrieve
		ei = rcp.decode(smsg)
		If ei = 0 Then
			disp_rcp_info.disp_DshRecipeRetrieve(rcp)
			rcp_rsp = New DshRcpS15F18Rsp
			rcp_rsp.set_init_info(1, rcp.rcpbody, rcode)
			For scnt = 0 To ecnt - 1
				rcp_rsp.add_err(scnt + 2, "err_text-" + scnt.ToString)
			Next
		Else   ' decode error
			rcode = 5
			ecnt = 1
			rcp_rsp = New DshRcpS15F18Rsp
			rcp_rsp.set_init_info(1, "rcp_body", rcode)
			For scnt = 0 To ecnt - 1
				rcp_rsp.add_err(scnt + 2, "err_text-" + scnt.ToString)
			Next
		End If

		s15f18_rsp = New DshS15F18Response
		s15f18_rsp.response(trid, rcp_rsp)

		rcp.Dispose()
		rcp_rsp.Dispose()
		s15f18_rsp.Dispose()
	End Sub
End Module
