Imports DshEngClass
''' <summary>
''' Handles S2F45 variable limit definitions and replies with S2F46.
''' </summary>
Class s2f45_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S2F45 : Define Variable Limit Attributes
    Public Shared Sub s2f45(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S2F45 : Define Variable Limit Attributes")
        Dim info As New DshLimitList
        Dim ack As Integer
        Dim drc As DshLimitRspList
        Dim art As DshS2F46Response

        If info.decode(smsg) = 0 Then
            ' Limits are stored before the ack is chosen, so they stay stored whatever ack is
            ' sent.
            Call info.set()
            Call disp_limit_info.disp_DshLimitList(info)
            ack = formAckSet.get_ack_data(5)
            drc = New DshLimitRspList(ack)
            ' A non-zero ack lists each variable with code 1 and each of its limit ids with code
            ' 1.
            If ack <> 0 Then
                For i As Integer = 0 To info.count - 1
                    Dim unit As DshLimitRsp = drc.add(info.list(i).vid, 1)
                    For j As Integer = 0 To info.list(i).count - 1
                        Call unit.add(info.list(i).id_list(j), 1)
                    Next j
                Next i
            End If
        Else
            OutLog(" !! S2F45 decode error")
            ' A decode failure replies ack 1 with an empty list, which is still logged before
            ' sending.
            ack = 1
            drc = New DshLimitRspList(ack)
        End If
        Call disp_limit_info.disp_DshLimitRspList(drc)
        art = New DshS2F46Response
        Call art.response(trid, drc)
        Call info.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub

End Class
