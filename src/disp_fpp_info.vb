' Formats an FPP structure and its nested ccode and parameter lists as log lines. Unlike the
' sibling printers, its output goes to the main form's log rather than to DshLog.
Option Explicit On

Class disp_fpp_info
	Private Shared Sub OutLog(ByVal str As String)
		formMain.fm.OutLog(str + vbLf)
	End Sub


	Shared Sub disp_DshFPP(ByRef info As DshEngClass.DshFPP)
		Dim i As Integer
		Dim j As Integer

		OutLog("----- Class DshFPP - FPP_info() -----")
		OutLog("    id         = " + Convert.ToString(info.fppid))
		OutLog("    name       = " + Convert.ToString(info.name))
		OutLog("    mdln       = " + Convert.ToString(info.mdln))
		OutLog("    softrev    = " + Convert.ToString(info.softrev))
		OutLog("    state      = " + info.state.ToString)
		OutLog("    ccode_count= " + info.ccode_count.ToString)
		' ccode_count and each para_count bound the nested loops; each ccode and parameter value
		' is decoded with its own format and size.
		For i = 0 To info.ccode_count -1
			OutLog("     " + i.ToString + ". ccode  = " + DshEngClass.DshLib.DshPtrToFmtDataString(info.ccode_list(i).ccode, info.ccode_list(i).ccode_format, info.ccode_list(i).ccode_size))
			OutLog("      para_count = " + info.ccode_list(i).para_count.ToString)
			For j = 0 To info.ccode_list(i).para_count - 1
				OutLog("        " + j.ToString + ". ppara = " + DshEngClass.DshLib.DshPtrToFmtDataString(info.ccode_list(i).para_list(j).value, info.ccode_list(i).para_list(j).format, info.ccode_list(i).para_list(j).size))
			Next j
		Next i

		OutLog("")
	End Sub

End Class
