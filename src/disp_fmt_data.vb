' Holds only a private helper that writes one line to DshLog.
Option Explicit On

Class disp_fmt_data
	Private Shared Sub OutLog(ByVal str As String)
		DshLog.log(str + vbLf)
	End Sub


End Class
