' Formats port and carrier action messages and their replies as log lines through DshLog. Requests
' print their header fields followed by a counted list of named parameters, each value decoded
' from its format and size. Replies print an acknowledge code followed by a counted error list.
' Each block ends with a blank line.
Option Explicit On

Class disp_port
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


	''' <summary>
	''' Prints the action and port, then count parameters; a count of 0 leaves only the header
	''' lines.
	''' </summary>
	Shared Sub disp_DshPortAction(ByRef info As DshEngClass.DshPortAction)
		Dim i As Integer
		Dim cnt As Integer
		dim str As String

		OutLog("----- DshPortAction Class -----")
		OutLog("    action     = " + Convert.ToString(info.action))
		OutLog("    port       = " + info.port.ToString)
		cnt = info.count
		OutLog("    para count = " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". para name = " + info.list(i).name)
			str = DshEngClass.DshLib.DshPtrToFmtDataString(info.list(i).value, info.list(i).format, info.list(i).size)
			OutLog("         para val  = " + str)
		Next i
		OutLog("")
	End Sub

	''' <summary>
	''' Same layout as disp_DshPortAction, except that the target is a named port group instead of a
	''' port number.
	''' </summary>
	Shared Sub disp_DshPortGroupAction(ByRef info As DshEngClass.DshPortGroupAction)
		Dim i As Integer
		Dim cnt As Integer
		dim str As String

		OutLog("----- DshPortGroupAction Class -----")
		OutLog("    action     = " + Convert.ToString(info.action))
		OutLog("    group name = " + Convert.ToString(info.group_name))
		cnt = info.count
		OutLog("    para count = " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". para name = " + info.list(i).name)
			str = DshEngClass.DshLib.DshPtrToFmtDataString(info.list(i).value, info.list(i).format, info.list(i).size)
			OutLog("         para val  = " + str)
		Next i
		OutLog("")
	End Sub

	''' <summary>
	''' Lists, by count, the ports that the access mode applies to; a count of 0 prints only the
	''' mode and count.
	''' </summary>
	Shared Sub disp_DshPortAccess(ByRef info As DshEngClass.DshPortAccess)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- DshPortAccess Class -----")
		OutLog("    mode       = " + Convert.ToString(info.mode))
		cnt = info.count
		OutLog("    port count = " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". port = " + info.port_list(i).ToString)
		Next i
		OutLog("")
	End Sub

	''' <summary>
	''' caack is printed as the raw code, followed by errcode and errtext for each of count entries.
	''' </summary>
	Shared Sub disp_DshCarActionRsp(ByRef info As DshEngClass.DshCarActionRsp)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- DshCarActionRsp Class -----")
		OutLog("    caack    = " + info.caack.ToString)
		cnt = info.count
		OutLog("    err count= " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". errcode = " + info.list(i).errcode.ToString)
			OutLog("         errtext = " + info.list(i).errtext)
		Next i
		OutLog("")
	End Sub

	Shared Sub disp_DshPortActionRsp(ByRef info As DshEngClass.DshPortActionRsp)
		Dim i As Integer
		Dim cnt As Integer

		' The header labels this layout for both the S3F23 and S3F25 replies.
		OutLog("----- DshPortActionRsp Class (S3F23,F25)-----")
		OutLog("    caack    = " + info.caack.ToString)
		cnt = info.count
		OutLog("    err count= " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". errcode = " + info.list(i).errcode.ToString)
			OutLog("         errtext = " + info.list(i).errtext)
		Next i
		OutLog("")
	End Sub

	''' <summary>
	''' Unlike the other replies, each error entry also names the port it concerns.
	''' </summary>
	Shared Sub disp_DshPortAccessRsp(ByRef info As DshEngClass.DshPortAccessRsp)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- DshPortAccessRsp Class -----")
		OutLog("    caack    = " + info.caack.ToString)
		cnt = info.count
		OutLog("    err count= " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". port    = " + info.list(i).port.ToString)
			OutLog("         errcode = " + info.list(i).errcode.ToString)
			OutLog("         errtext = " + info.list(i).errtext)
		Next i
		OutLog("")
	End Sub

End Class
