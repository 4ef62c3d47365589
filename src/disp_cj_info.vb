' Turns control job data and the related S14 and S16F27 messages into indented text lines logged
' through DshLog. disp_DshCj prints the job's header fields, then sends each attribute, chosen by
' its attr_index tag, to the printer for that attribute's payload, so nesting in the data shows as
' deeper indentation in the log. Every loop is bounded by a count field carried beside its array,
' not by the array's length.
Option Explicit On

Class disp_cj_info
	''' <summary>
	''' Every printer in the class writes through here, so each call produces one log line ending in
	''' a line feed.
	''' </summary>
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


	''' <summary>
	''' Only the member that matches an entry's attr_index is printed, so an attribute kind without
	''' its own Case shows just its attrid line.
	''' </summary>
	Shared Sub disp_DshCj(ByRef info As DshEngClass.DshCj)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- DshCj - Control Job Class Information")
		OutLog("    objspec    = " + Convert.ToString(info.objspec))
		OutLog("    objtype    = " + Convert.ToString(info.objtype))
		OutLog("    objid      = " + Convert.ToString(info.cjid))
		OutLog("    state      = " + info.state.ToString)
		' cnt bounds the loop, so attr_list must hold at least attr_count entries; a count of 0
		' prints the header fields only.
		cnt = info.attr_count
		OutLog("    attr_count = " + cnt.ToString)
		For i = 0 To cnt - 1
			OutLog("      " + i.ToString + ". attrid  = " + info.attr_list(i).attrid + _
				" x=" + info.attr_list(i).attr_index.ToString)
			Select Case info.attr_list(i).attr_index
				Case DshEngClass.DSH_CJ_ATTR_X.OBJID
					OutLog("         objid   = " + info.attr_list(i).str_data)
				' Recipe and FPP parameters share the text_list layout and therefore the same
				' printer.
				Case DshEngClass.DSH_CJ_ATTR_X.RCP_PARA
					disp_DshTextList(info.attr_list(i).text_list)
				Case DshEngClass.DSH_CJ_ATTR_X.FPP_PARA
					disp_DshTextList(info.attr_list(i).text_list)
				Case DshEngClass.DSH_CJ_ATTR_X.PROCESS_PLAN
					OutLog("         plan    = " + info.attr_list(i).str_data)
				' The material status and spec arrays are passed together with the counts held in
				' the same attribute.
				Case DshEngClass.DSH_CJ_ATTR_X.MTRL_OUT_STATUS
					disp_DshMaterialOutStatus(info.attr_list(i).status_count, info.attr_list(i).mtrl_out_status)
				Case DshEngClass.DSH_CJ_ATTR_X.MTRL_OUT_SPEC
					disp_DshMaterialOutSpec(info.attr_list(i).spec_count, info.attr_list(i).mtrl_out_spec)
				Case DshEngClass.DSH_CJ_ATTR_X.PAUSE_EVENT
					disp_DshPauseEvent(info.attr_list(i).pause_event)
				Case DshEngClass.DSH_CJ_ATTR_X.PROC_CONTROL_SPEC
					disp_DshProcControlSpec(info.attr_list(i).proc_count, info.attr_list(i).proc_control_spec)
				Case DshEngClass.DSH_CJ_ATTR_X.ORDER_MGMT_MODE
					OutLog("         order mgmt   = " + info.attr_list(i).num_data.ToString)
				Case DshEngClass.DSH_CJ_ATTR_X.START_METHOD
					' Any non-zero num_data reads as True: 0 prints False, and both 1 and 2 print
					' True.
					If (info.attr_list(i).num_data = 0) Then
						OutLog("         start method = False")
					Else
						OutLog("         start method = True")
					End If
				Case DshEngClass.DSH_CJ_ATTR_X.PRJSTATELIST
					disp_DshPrjStateList(info.attr_list(i).prj_state_list)
			End Select
		Next i
	End Sub

	''' <summary>
	''' Printed inside a PRJSTATELIST attribute, so there is no header and the indentation follows
	''' the attribute level; prj_list and state_list are read at the same index, so both must hold
	''' count entries.
	''' </summary>
	Shared Sub disp_DshPrjStateList(ByRef info As DshEngClass.DshPrjStateList)
		OutLog("         count   = " + info.count.ToString)
		If (info.count > 0) Then
			Dim i As Integer
			For i = 0 To info.count - 1
				OutLog("           " + i.ToString + ". prjid = " + info.prj_list(i))
				OutLog("              state  = " + info.state_list(i).ToString)
			Next i
		End If
	End Sub

	Shared Sub disp_DshTextList(ByRef info As DshEngClass.DshTextList)
		Dim i As Integer

		OutLog("         count   = " + info.count.ToString)
		If (info.count > 0) Then
			For i = 0 To info.count - 1
				OutLog("           " + i.ToString + ". " + info.text_list(i))
			Next i
		End If
	End Sub

	''' <summary>
	''' For each of count entries, prints the status and carrier, then that carrier's slot ids;
	''' slot_count bounds the inner loop, so an entry with slot_count 0 prints no slot lines.
	''' </summary>
	Shared Sub disp_DshMaterialOutStatus(ByVal count As Integer, ByRef list() As DshEngClass.DshMaterialOutStatus)
		Dim i As Integer
		Dim j As Integer

		OutLog("         count   = " + count.ToString)
		For i = 0 To count - 1
			OutLog("           " + i.ToString + ". status    = " + list(i).status.ToString)
			OutLog("              carid     = " + Convert.ToString(list(i).car_slot.carid))
			OutLog("              slotcount = " + list(i).car_slot.slot_count.ToString)
			For j = 0 To list(i).car_slot.slot_count - 1
				OutLog("                " + j.ToString + ". " + list(i).car_slot.slotid_list(j).ToString)
			Next j
		Next i
	End Sub

	''' <summary>
	''' Each spec pairs a source carrier with a destination carrier, printed as two
	''' carrier-and-slots blocks under one numbered line.
	''' </summary>
	Shared Sub disp_DshMaterialOutSpec(ByVal count As Integer, ByRef list() As DshEngClass.DshMaterialOutSpec)
		Dim i As Integer
		Dim j As Integer

		OutLog("         count   = " + count.ToString)
		For i = 0 To count - 1
			OutLog("           " + i.ToString + ".")
			OutLog("              src carid = " + Convert.ToString(list(i).src_car_slot.carid))
			OutLog("              slotcount = " + list(i).src_car_slot.slot_count.ToString)
			For j = 0 To list(i).src_car_slot.slot_count - 1
				OutLog("                " + j.ToString + ". " + list(i).src_car_slot.slotid_list(j).ToString)
			Next j
			OutLog("              dst carid = " + Convert.ToString(list(i).dst_car_slot.carid))
			OutLog("              slotcount = " + list(i).dst_car_slot.slot_count.ToString)
			For j = 0 To list(i).dst_car_slot.slot_count - 1
				OutLog("                " + j.ToString + ". " + list(i).dst_car_slot.slotid_list(j).ToString)
			Next j
		Next i
	End Sub

	Shared Sub disp_DshPauseEvent(ByRef info As DshEngClass.DshPauseEvent)
		dim i as Integer
		Dim ce As DshEngClass.DshCE

		OutLog("         count   = " + info.count.ToString)
		If (info.count > 0) Then
			For i = 0 To info.count - 1
				' A DshCE is built from each id only to get its name; CUInt converts the listed id
				' to the unsigned type the constructor takes.
				ce = New DshEngClass.DshCE(CUInt(info.ceid_list(i)))
				OutLog("           " + i.ToString + ". " + info.ceid_list(i).ToString + "  " + ce.name)
			Next i
		End If
	End Sub

	''' <summary>
	''' Each process job holds two separately counted lists, and rcnt is reused for both, so it is
	''' reloaded before each inner loop.
	''' </summary>
	Shared Sub disp_DshProcControlSpec(ByVal count As Integer, ByRef list() As DshEngClass.DshProcControlSpec)
		Dim i As Integer
		Dim j As Integer
		Dim rcnt As Integer
		dim str as String
		dim rule As DshEngClass.DshObjPara
		dim ms As DshEngClass.DshStatusPara

		OutLog("         count   = " + count.ToString)
		If (count > 0) Then
			For i = 0 To count - 1
				OutLog("           " + i.ToString + ". prjid =  " + Convert.ToString(list(i).prjobid))
				rcnt = list(i).control_rule_list.count
				OutLog("             control rule count = " + rcnt.ToString)
				For j = 0 To rcnt - 1
					rule = list(i).control_rule_list.control_list(j)
					OutLog("              " + j.ToString + ". name  = " + rule.name)
					' Control rule values are rendered from value, format and size together.
					str = DshEngClass.DshLib.DshPtrToFmtDataString(rule.value, rule.format, rule.size)
					OutLog("                 value = " + str)

				Next j
				rcnt = list(i).output_rule_list.count
				OutLog("             output rule count  = " + rcnt.ToString)
				For j = 0 To rcnt - 1
					ms = list(i).output_rule_list.output_list(j)
					OutLog("              " + j.ToString + ". material status = " + ms.status.ToString)
					' Output rule values go through ptr_to_string, which takes only the pointer
					' and the format, unlike the control rules above.
					str = DshEngClass.DshLib.ptr_to_string(ms.value, ms.format)
					OutLog("                 value = " + str)
				Next j
			Next i
		End If
	End Sub

	''' <summary>
	''' func only fills in the header, so one printer serves whichever S14 function number the
	''' caller passes; for example, func 10 gives the header S14F10.
	''' </summary>
	Shared Sub disp_DshS14Rsp(ByVal func As Integer, ByRef info As DshEngClass.DshS14Rsp)
		Dim i As Integer
		Dim cnt As Integer

		OutLog("----- Class DshS14Rsp - S14F" + func.ToString + " -----")
		OutLog("    objack    = " + info.objack.ToString)
		OutLog("    err_count = " + info.count.ToString)
		cnt = info.count
		If (cnt > 0) Then
			For i = 0 To cnt - 1
				OutLog("      " + i.ToString + ". errcode = " + info.list(i).errcode.ToString)
				OutLog("         errtext = " + info.list(i).errtext)
			Next i
		End If
		OutLog("")
	End Sub

	''' <summary>
	''' The command parameter is printed only when para_flag is True; otherwise only cjid and cmd
	''' appear.
	''' </summary>
	Shared Sub disp_DshCjCmd(ByRef info As DshEngClass.DshCjCmd)
		OutLog("----- Class DshCjCmd - S16F27 Information")
		OutLog("    cjid    = " + Convert.ToString(info.cjid))
		OutLog("    cmd     = " + info.cmd.ToString)
		If (info.para_flag = True) Then
			OutLog("    cpname = " + Convert.ToString(info.obj_para.name))
			Dim str As String
			str = DshEngClass.DshLib.DshPtrToFmtDataString(info.obj_para.value, info.obj_para.format, info.obj_para.size)
			OutLog("    cpval  = " + str)

		End If
	End Sub

	Shared Sub disp_DshS16F27Rsp(ByRef info As DshEngClass.DshS16F27Rsp)
		OutLog("----- Class DshS16F27Rsp ------")
		' acka prints false only for 0; any other value prints true.
		If (info.acka = 0) Then
			OutLog("    acka      = false")
		Else
			OutLog("    acka      = true")
		End If
		' errcode and errtext are read only when err_flag is set.
		If (info.err_flag = True) Then
			OutLog("    errcode = " + info.errcode.ToString)
			OutLog("    errtext = " + Convert.ToString(info.errtext))
		Else
			OutLog("    (no error)")
		End If
		OutLog("")
	End Sub
End Class
