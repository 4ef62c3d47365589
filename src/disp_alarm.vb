''' <summary>
''' Logs a DshAlarm's alid with its name, on_off and altx. alcd is printed as at least two lowercase
''' hex digits, so 10 prints as 0x0a.
''' </summary>
Friend Class disp_alarm
    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str & vbLf)
    End Sub


    Public Shared Sub disp_S5F1(ByRef info As DshEngClass.DshAlarm)
        OutLog("----- DshAlarm Class Information -----")

        OutLog(" alid = " & CStr(info.alid) & " " & info.name)
        OutLog(" on_off= " & info.on_off.ToString)
        OutLog(" alcd = 0x" & info.alcd.ToString("x2"))
        OutLog(" altx = " & info.altx)
        OutLog("")
    End Sub

End Class
