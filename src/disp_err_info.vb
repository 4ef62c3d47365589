' Prints one error code and its text to DshLog, numbering entries from 1.
Option Explicit On

Imports DshEngClass
Imports System.Runtime.InteropServices

Class disp_err_info
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


	Shared Sub disp_TERR_INFO(ByVal i As Integer, ByRef info As DshEngClass.TERR_INFO)
		dim str As String

		' i is passed ByVal, so the caller's zero-based index is left unchanged; an index of 0
		' prints as 1.
		i = i + 1
		str = Marshal.PtrToStringAnsi(info.errtext)
		OutLog(" " + i.ToString + ". errcode = " + info.errcode.ToString)
		OutLog(" errtext = " + str)
	End Sub

End Class
