Option Explicit On

Class disp_spool
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub

	''' <summary>
	''' Prints each spooled stream with its functions. A stream with no function spools all of them.
	''' </summary>
	Shared Sub disp_DshSpool(ByRef info As DshEngClass.DshSpool)
		Dim i As Integer
		Dim j As Integer

		OutLog("----- DshSpool Class Information -----")
		OutLog("    stream count = " + info.count.ToString)
		For i = 0 To info.count - 1
			OutLog("      " + i.ToString + ". stream = " + info.list(i).stream.ToString)
			OutLog("         func count = " + info.list(i).count.ToString)
			For j = 0 To info.list(i).count - 1
				OutLog("           " + j.ToString + ". func = " + info.list(i).func_list(j).ToString)
			Next j
		Next i
		OutLog("")
	End Sub
End Class
