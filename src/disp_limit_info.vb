' Formats variable limit definitions and the replies to them as log lines. disp_DshLimitList
' prints a header and then passes each entry to disp_DshLimit, so a list's output is the list
' block followed by one block per variable.
Option Explicit On

Class disp_limit_info
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub

	Shared Sub disp_DshLimitList( ByRef info As DshEngClass.DshLimitList)
		Dim i As Integer

		OutLog("===== DshLimitList Information =====")
		OutLog("    vid count  = " + info.count.ToString)
		For i = 0 To info.count - 1
			disp_DshLimit(info.list(i))
		Next i
		OutLog("")
	End Sub

	Shared Sub disp_DshLimit( ByRef info As DshEngClass.DshLimit)
		OutLog("----- DshLimit Class Information -----")
		OutLog("    vid            = " + info.vid.ToString + "  " + Convert.ToString(info.name))
		OutLog("    limitid count  = " + info.count.ToString)
		If (info.count > 0) Then
			Dim str As String
			Dim i As Integer
			For i = 0 To info.count - 1
				OutLog("      " + i.ToString + ". limit id = " + info.id_list(i).ToString)
				' All limits of one variable share info.format, and each upper or lower value is
				' decoded as a single item, so size is 1.
				str = DshEngClass.DshLib.DshPtrToFmtDataString(info.upper_db(i), info.format, 1)
				OutLog("         upperdb  = " + str)
				str = DshEngClass.DshLib.DshPtrToFmtDataString(info.lower_db(i), info.format, 1)
				OutLog("         lowerdb  = " + str)
			Next i
		End If
		OutLog("")
	End Sub

	Shared Sub disp_DshLimitRspList(ByRef info As DshEngClass.DshLimitRspList)
		Dim i As Integer
		Dim j As Integer
		Dim dv As DshEngClass.DshV

		OutLog("----- DshLimitRspList Class Information -----")
		OutLog("    vlaack   = " + info.vlaack.ToString)
		OutLog("    count    = " + info.count.ToString)
		For i = 0 To info.count - 1
			' A DshV built from the vid supplies the variable's name for display.
			dv = New DshEngClass.DshV(info.list(i).vid)

			OutLog("    " + i.ToString + ". vid    = " + info.list(i).vid.ToString + "  " + dv.name)
			OutLog("       lvack  = " + info.list(i).lvack.ToString)
			OutLog("       idcount= " + info.list(i).count.ToString)
			' limit_id and limitack are read at the same index, so each must hold count entries.
			For j = 0 To info.list(i).count - 1
				OutLog("         " + j.ToString + ". limitid = " + info.list(i).limit_id(j).ToString)
				OutLog("            limitack= " + info.list(i).limitack(j).ToString )

			Next j
		Next i
	End Sub
End Class
