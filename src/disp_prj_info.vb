' Formats process job structures, process job id and state lists, process job commands and the S16
' replies as log lines through DshLog. Each printer writes a header, loops over its count fields,
' so the arrays must hold at least that many entries, and ends with a blank line. The
' disp_DshPrjStateList here prints its own header, unlike the copy nested in the control job
' output.
Option Explicit On

Class disp_prj_info
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


	''' <summary>
	''' Prints three separately counted lists: carriers, material ids and pause event ids. A count
	''' of 0 leaves only that list's count line.
	''' </summary>
	Shared Sub disp_DshPrj(ByRef info As DshEngClass.DshPrj)
		Dim i As Integer

		OutLog("----- DshPrj Class Information -----")
		OutLog("    prjid          = " + Convert.ToString(info.prjid))
		OutLog("    state          = " + info.state.ToString)
		OutLog("    mf             = " + info.mf.ToString)
		OutLog("    carid_count    = " + info.carid_count.ToString)
		For i = 0 To info.carid_count - 1
			OutLog("       " + i.ToString + ". " + info.carid_list(i))
		Next i
		OutLog("    mid_count      = " + info.mid_count.ToString)
		For i = 0 To info.mid_count - 1
			OutLog("       " + i.ToString + ". " + info.mid_list(i))
		Next i
		OutLog("    prrecipemethod = " + info.prrecipemethod.ToString)
		OutLog("    rcpid          = " + Convert.ToString(info.rcpid))
		OutLog("    prprocessstart = " + info.prprocessstart.ToString)
		OutLog("    ceid_count     = " + info.ceid_count.ToString)
		For i = 0 To info.ceid_count - 1
			OutLog("       " + i.ToString + ". " + info.pause_ceid_list(i).ToString)
		Next i
		OutLog("")
	End Sub

	Shared Sub disp_DshPrjIdList(ByRef info As DshEngClass.DshPrjIdList)
		Dim i As Integer

		OutLog("----- DshPrjIdList Class Information -----")
		OutLog("    id count = " + info.count.ToString)
		For i = 0 To info.count - 1
			OutLog("      " + i.ToString + ". " + info.list(i))
		Next i
		OutLog("")
	End Sub


	''' <summary>
	''' func sets the header text and decides whether the job id is shown: only func 6 prints
	''' prjobid, so S16F6 shows it and other function numbers do not.
	''' </summary>
	Shared Sub disp_DshS16Rsp(ByVal func As Integer, ByRef info As DshEngClass.DshS16Rsp)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- DshS16Rsp Class - S16F" + func.ToString + " -----")
		If (func = 6) Then
			OutLog("    prjobid   = " + Convert.ToString(info.prjid))
		End If
		' acka 0 prints false; any other value prints true.
		If (info.acka = 0) Then
			OutLog("    acka      = false")
		Else
			OutLog("    acka      = true")
		End If
		cnt = info.count
		OutLog("    err_count = " + cnt.ToString)
		If (cnt > 0) Then
			For i = 0 To cnt - 1
				OutLog("      " + i.ToString + ". errcode = " + info.list(i).errcode.ToString)
				OutLog("         errtext = " + info.list(i).errtext)
			Next i
		End If
		OutLog("")
	End Sub

	''' <summary>
	''' Lists the affected job ids before the acknowledge; the job list and the error list are
	''' bounded by prj_count and err_count respectively.
	''' </summary>
	Shared Sub disp_DshS16MultiPrjRsp(ByVal func As Integer, ByRef info As DshEngClass.DshS16MultiPrjRsp)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- DshS16MultiPrjRsp Class - S16F" + func.ToString + " -----")
		cnt = info.prj_count
		OutLog("    prj_count = " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". prjid   = " + info.prj_list(i))
		Next i
		If (info.acka = 0) Then
			OutLog("    acka      = false")
		Else
			OutLog("    acka      = true")
		End If
		cnt = info.err_count
		OutLog("    err_count = " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". errcode = " + info.err_list(i).errcode.ToString)
			OutLog("         errtext = " + info.err_list(i).errtext)
		Next i
		OutLog("")
	End Sub

	''' <summary>
	''' prj_list and state_list are paired by index, so both must hold count entries.
	''' </summary>
	Shared Sub disp_DshPrjStateList(ByRef info As DshEngClass.DshPrjStateList)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- DshPrjStateList Class -----")
		cnt = info.count
		OutLog("   count      = " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". prjid   = " + info.prj_list(i))
			OutLog("         state   = " + info.state_list(i).ToString)

		Next i
		OutLog("")
	End Sub

	Shared Sub disp_DshPrjCmd(ByRef info As DshEngClass.DshPrjCmd)
		Dim i As Integer
		dim str As String

		OutLog("----- DshPrjCmd Class -----")
		OutLog("    prjobid  = " + Convert.ToString(info.prjid))
		OutLog("    command  = " + Convert.ToString(info.cmd))
		OutLog("    cp count = " + info.count.ToString)
		' Each command parameter value is decoded from its own format and size.
		For i = 0 To info.count - 1
			OutLog("      " + i.ToString + ". cpname = " + info.list(i).name)
			str = DshEngClass.DshLib.DshPtrToFmtDataString(info.list(i).value, info.list(i).format, info.list(i).size)
			OutLog("         cpval  = " + str)
		Next i
		OutLog("")
	End Sub

End Class
