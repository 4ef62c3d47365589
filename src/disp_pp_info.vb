' Prints process program data and lists of ids to DshLog. DshPP and DshPPI carry managed strings,
' while TPP_INFO holds unmanaged pointers that must be converted before printing.
Option Explicit On

Imports DshEngClass
Imports System.Runtime.InteropServices

Class disp_pp_info
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


	Shared Sub disp_DshPP(ByRef info As DshEngClass.DshPP)
		OutLog("----- DshPP Class Infromation -----")
		OutLog(" ppid = " + info.ppid)
		OutLog(" ppbody = " + info.ppbody)
		OutLog("")
	End Sub

	Shared Sub disp_DshPPI(ByRef info As DshEngClass.DshPPI)
		OutLog("----- DshPPI Class Information -----")
		OutLog(" ppid = " + info.id)
		OutLog(" length = " + info.length.ToString)
		OutLog("")
	End Sub

	Shared Sub disp_DshStrList(ByRef info As DshEngClass.DshStrList)
		Dim i As Integer

		OutLog("----- DshStrList Class Infromation -----")
		OutLog(" count = " + info.count.ToString)
		For i = 0 To info.count - 1
			OutLog(" " + i.ToString + ". " + info.list(i))
		Next i
		OutLog("")
	End Sub


	Shared Sub disp_TPP_INFO(ByRef info As DshEngClass.TPP_INFO)
		dim str As String

		OutLog("----- PP Information -----")
		' PtrToStringAnsi reads a null-terminated ANSI string from unmanaged memory, so ppid and
		' ppbody must point to valid text while this runs.
		str = Marshal.PtrToStringAnsi(info.ppid)
		OutLog(" ppid = " + str)
		str = Marshal.PtrToStringAnsi(info.ppbody)
		OutLog(" ppbody = " + str)
	End Sub

End Class
