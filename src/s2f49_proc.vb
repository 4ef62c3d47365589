Imports DshEngClass

''' <summary>
''' Handles S2F49 enhanced remote commands and replies with S2F50.
''' </summary>
Class s2f49_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    Public Shared Sub s2f49(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S2F49 : Enhanced Remote Command Received")
        Dim info As New DshERCmd
        Dim ea As Integer
        Dim ack As Integer
        Dim err_count As Integer = 0
        Dim drc As DshRCmdRsp
        Dim art As DshS2F50Response
        Dim erc_max As Integer

        ea = info.decode(smsg)
        If ea = 0 Then
            Call disp_erc_info.disp_DshERCmd(info)
            ack = formAckSet.get_ack_data(6)
            ' A non-zero ack makes one error entry per decoded command parameter; a zero ack sends
            ' none.
            If ack <> 0 Then
                err_count = info.count
            End If
            drc = New DshRCmdRsp(ack)

            If 0 < err_count Then
                erc_max = info.count - 1
                For i As Integer = 0 To erc_max
                    Dim name = "?????"
                    ' A parameter holding exactly one value is named after that value's name; any
                    ' other parameter uses its cp_name. Codes start at 2 (i + 2), so three
                    ' parameters get 2, 3 and 4.
                    If info.list(i).count = 1 Then
                        If i < info.count Then
                            name = info.list(i).para_list(0).name
                        End If
                        Call drc.add_ack(name, i + 2)
                    Else
                        If i < info.count Then
                            name = info.list(i).cp_name
                        End If
                        Call drc.add_ack(name, i + 2)
                    End If
                Next i
            End If
        Else
            OutLog(" !! S2F49 decode error")
            ' A decode failure answers ack 5 with no entries.
            ack = 5
            drc = New DshRCmdRsp(ack)
        End If
        art = New DshS2F50Response
        Call art.response(trid, drc)
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub
End Class
