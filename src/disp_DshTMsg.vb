''' <summary>
''' Writes the tid and text of a DshTermMsg, or the tid, count and each numbered list entry of a
''' DshTermMultiMsg, to DshLog. Each line gets a line feed appended, and the output ends with a
''' blank line.
''' </summary>
Friend Class disp_DshTMsg
    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str & vbLf)
    End Sub

    Public Shared Sub disp_DshTermMsg(ByRef info As DshEngClass.DshTermMsg)
        OutLog("----- DshTermMsg Class Information -----")

        OutLog("    tid   = " & info.tid.ToString)
        OutLog("    text  = " & Convert.ToString(info.text))
        OutLog("")
    End Sub

    Public Shared Sub disp_DshTermMultiMsg(ByRef info As DshEngClass.DshTermMultiMsg)
        OutLog("----- DshTermMultiMsg Class Information -----")

        OutLog("    tid   = " & info.tid.ToString)
        OutLog("    count = " & info.count.ToString)
        Dim i As Integer
        For i = 0 To info.count - 1
            OutLog("      " & i.ToString & ". " & info.list(i))
        Next i

        OutLog("")
    End Sub
End Class
