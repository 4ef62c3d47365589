Option Explicit On

Class disp_trace_info
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub

	''' <summary>
	''' Prints the trace settings, then each traced SVID with the name a DshV built from it supplies.
	''' </summary>
	Shared Sub disp_DshTrace(ByRef info As DshEngClass.DshTrace)
		Dim i As Integer
		Dim dv As DshEngClass.DshV

		OutLog("----- DshTrace Class Information -----")
		OutLog("    trid       = " + Convert.ToString(info.trid))
		OutLog("    dsper      = " + Convert.ToString(info.dsper))
		OutLog("    totsmp     = " + info.totsmp.ToString)
		OutLog("    repgsz     = " + info.repgsz.ToString)
		OutLog("    svid count = " + info.count.ToString)
		For i = 0 To info.count - 1
			dv = New DshEngClass.DshV(info.svid_list(i))
			OutLog("      " + i.ToString + ". svid = " + info.svid_list(i).ToString + "  " + dv.name)
			dv.Dispose()
		Next i
		OutLog("")
	End Sub
End Class
