' Logs event and report contents through DshLog. It builds a DshCE, DshReport or DshV from each ID
' only to print its name, then disposes it. disp_DshCeContent prints the ceid and, when
' get_s6f11_disp_mode is nonzero, each report with its variables. disp_DshRpContent prints one
' report. Both hand each variable to disp_DshV_Value, which calls itself for list values.
Imports DshEngClass

Friend Class disp_ce_info
    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str & vbLf)
    End Sub

    Public Shared Sub disp_DshCeContent(ByRef info As DshEngClass.DshCeContent)
        OutLog("----- DshCeContent Class Information-----")

        Dim ce As New DshCE(info.ceid)

        OutLog("  ceid      = " & info.ceid.ToString & "  " & ce.name)

        ' With a mode of 0, only the ceid line is written and no report is looked up.
        If formid.fm.get_s6f11_disp_mode <> 0 Then
            Dim rp_count As Integer = info.count
            OutLog("  rp count  = " & rp_count.ToString)

            If rp_count > 0 Then
                Dim i, j As Integer
                Dim rp As DshEngClass.DshReport

                For i = 0 To rp_count - 1
                    rp = New DshEngClass.DshReport(info.rp_list(i).rpid)
                    OutLog("  " & i.ToString & ". rpid = " & info.rp_list(i).rpid.ToString & "  " & rp.name)
                    Dim v_count As Integer = info.rp_list(i).count
                    OutLog("     v_count = " & v_count.ToString)
                    If v_count > 0 Then
                        For j = 0 To v_count - 1
                            disp_DshV_Value(info.rp_list(i).v_list(j), j, 0)
                        Next
                    End If
                    rp.Dispose()
                Next
            End If
        End If
        ce.Dispose()
    End Sub

    Public Shared Sub disp_DshRpContent(ByRef info As DshEngClass.DshRpContent)
        OutLog("----- DshRpContent Class Information-----")

        Dim rp As New DshEngClass.DshReport(info.rpid)

        OutLog("  rpid      = " & info.rpid.ToString & "  " & rp.name)
        Dim count As Integer = info.count

        OutLog("    v count   = " & count.ToString)

        If count > 0 Then
            Dim i As Integer
            For i = 0 To count - 1
                disp_DshV_Value(info.v_list(i), i, 0)
            Next
        End If
        rp.Dispose()
    End Sub

    Public Shared Sub disp_DshV_Value(ByRef info As DshEngClass.DshV_Value, ByVal i As Integer, ByVal lvl As Integer)
        Dim v As New DshEngClass.DshV(info.vid)
        Dim space As String = ""

        Dim count, j As Integer

        ' Each nesting level adds four spaces before the fixed prefix, so lvl 2 indents by eight
        ' spaces.
        For j = 0 To lvl - 1
            space = "    " & space
        Next

        OutLog(space & "    " & i.ToString & ". vid =" & info.vid.ToString & "  " & v.name)
        OutLog(space & "       format = " & info.format.ToString)
        OutLog(space & "       size   = " & info.size.ToString)
        ' Format 0 is handled as a list, and its children from v_L_list.list, up to count, are
        ' printed one level deeper. Any other format is turned into text from the value pointer,
        ' format and size.
        If info.format = 0 Then
            count = info.count
            For j = 0 To count - 1
                disp_DshV_Value(info.v_L_list.list(j), j, lvl + 1)
            Next
        Else
            Dim str As String = DshEngClass.DshLib.DshPtrToFmtDataString(info.value, info.format, info.size)
            OutLog(space & "       v value= " & str)
        End If
        v.Dispose()
    End Sub
End Class
