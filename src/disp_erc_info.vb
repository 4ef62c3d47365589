' Formats a remote command structure as indented log lines. Each parameter is shown as a single
' value, as a list of values from sub_list, or as a list of named sub-parameters.
Option Explicit On

Class disp_erc_info
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


	Shared Sub disp_DshERCmd(ByRef info As DshEngClass.DshERCmd)
		Dim i As Integer
		Dim j As Integer
		Dim cnt As Integer
		dim str As String

		OutLog("----- DshERCmd Class Information -----")
		OutLog("    objspec    = " + Convert.ToString(info.objspec))
		OutLog("    command    = " + Convert.ToString(info.cmd))
		OutLog("    para count = " + info.count.ToString)
		For i = 0 To info.count - 1
			OutLog("      " + i.ToString + ". cpname = " + info.list(i).para_list(0).name)
			cnt = info.list(i).count
			' The branch order sets the layout: count 0 prints only the name, a sub_list entry
			' takes priority over multi_flag, multi_flag 1 lists named parameters, and multi_flag
			' 0 with no sub_list prints one value. Any other multi_flag with no sub_list prints
			' nothing more.
			If (cnt = 0) Then

			ElseIf (info.list(i).multi_flag = 0 And info.sub_list(i) Is Nothing) Then
				str = DshEngClass.DshLib.DshPtrToFmtDataString(info.list(i).para_list(0).value, info.list(i).para_list(0).format, info.list(i).para_list(0).size)
				OutLog("         cpval  = " + str)

			ElseIf (info.sub_list(i) IsNot Nothing) Then
				OutLog("         multi data count = " + info.sub_list(i).count.ToString)
				For j = 0 To info.sub_list(i).count - 1
					str = DshEngClass.DshLib.DshPtrToFmtDataString(info.sub_list(i).data_list(j).value, info.sub_list(i).data_list(j).format, info.sub_list(i).data_list(j).size)
					OutLog("           " + j.ToString + ", cpval  = " + str)
				Next j

			elseIf (info.list(i).multi_flag = 1) Then
				OutLog("         multi para count = " + info.list(i).count.ToString)
				For j=0 To info.list(i).count - 1
					OutLog("        " + j.ToString + ". cpname = " + info.list(i).para_list(j).name)
					str = DshEngClass.DshLib.DshPtrToFmtDataString(info.list(i).para_list(j).value, info.list(i).para_list(j).format, info.list(i).para_list(j).size)
					OutLog("            cpval  = " + str)
				Next j
			End If
		Next i
		OutLog("")
	End Sub


End Class
