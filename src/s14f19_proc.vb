Option Strict Off
Option Explicit On

Imports DshEngClass

Module s14f19_proc
	Public SV_OPT As Integer = 1
	Public s14f19_flag As Integer = 0

	Private Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub

	''' <summary>
	''' An S14F19 passed in by poll gets no processing and no reply from this module.
	''' </summary>
	Public Sub s14f19(ByVal trid As UInteger, ByRef smsg As DSHMSG)

	End Sub

	Public Sub s14f19_GEN(ByVal trid As UInteger, ByRef smsg As DSHMSG)

	End Sub

	Private Sub disp_s14f19_GEN(ByRef info As TS14F19_INFO)

	End Sub

	Private Sub disp_s14f19_para(ByVal i As Integer, ByRef pinfo As TGSV_PARA)

	End Sub

End Module
