Imports DshEngClass
''' <summary>
''' Handles S16F15 by logging each decoded job and replying with S16F16.
''' </summary>
Friend Class s16f15_proc

    Private Shared Sub OutLog(ByVal str As String)
        ' Writes to the main form's log rather than DshLog, adding a line feed.
        formMain.fm.OutLog(str & ControlChars.Lf)
    End Sub


    'pp_proc for S16F15 : Multi PRJob Create
    Public Shared Sub s16f15(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog("  S16F15 : Multi PRJob Create")

        Dim info As New DshMultiPrj
        Dim ack As Integer
        Dim err_count As Integer
        Dim trc As Integer
        Dim drc As DshS16MultiPrjRsp
        Dim art As DshS16F16Response
        err_count = 0
        ack = 0
        trc = info.decode(smsg)
        If trc = 0 Then
            OutLog("---- S16F15 - prj count = " & info.count.ToString & "----")
            If 0 < info.count Then
                For i As Integer = 0 To info.count - 1
                    Call disp_prj_info.disp_DshPrj(info.list(i))
                Next i
            End If
            ' A zero ack from the settings form makes the reply carry five synthetic errors with
            ' codes 3 to 7 (i + 3).
            ack = formAckSet.get_ack_data(23)
            If ack = 0 Then
                err_count = 5
            End If
            drc = New DshS16MultiPrjRsp(ack)
            For i As Integer = 0 To info.count - 1
                ' Job ids are joined into one string in list order, with no separator.
                drc.prjid += info.list(i).prjid
            Next i
            For i As Integer = 0 To err_count - 1
                drc.add_error(i + 3, "errtext-" & i.ToString)
            Next i
        Else
            OutLog("  !! S16F15 decode error")
            ack = 0
            drc = New DshS16MultiPrjRsp(ack)
            ' On decode failure the reply still gets a prjid value of four spaces, plus error 5.
            drc.prjid += "    "
            drc.add_error(5, "Decode Error")
        End If
        art = New DshS16F16Response
        Call art.response(trid, drc)
    End Sub
End Class
