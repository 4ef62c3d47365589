Imports DshEngClass
''' <summary>
''' Handles S16F17 by deleting the named jobs, or every job when the list is empty, and replies with
''' S16F18.
''' </summary>
Class s16f17_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    'pp_proc for S16F17 : PRJob Dequeue
    Public Shared Sub s16f17(ByVal trid As UInt32, ByRef smsg As DshEngClass.DSHMSG)
        OutLog(" S16F17 : PRJob Dequeue")

        Dim id_list As New DshPrjIdList
        Dim ack As Integer
        Dim err_count As Integer = 0
        ' These are parallel arrays. err_id_list and err_s_list hold the code and id of each
        ' failed delete, and ok_str_list holds the deleted ids. err_count and ok_count are how
        ' many entries each holds.
        Dim err_id_list(255) As Integer
        Dim err_s_list(255) As String
        Dim ok_count As Integer = 0
        Dim ok_str_list(255) As String
        Dim trc As Integer
        Dim drc As DshS16MultiPrjRsp
        Dim art As DshS16F18Response

        trc = id_list.decode(smsg)
        If trc = 0 Then
            Call disp_prj_info.disp_DshPrjIdList(id_list)
            If 0 < id_list.count Then
                ' Grows the arrays when more than 256 ids arrive. For example, 300 ids give an
                ' upper bound of 299, while 10 ids keep 255.
                Dim list_upper As Integer = Math.Max(255, id_list.count - 1)
                ReDim err_id_list(list_upper)
                ReDim err_s_list(list_upper)
                ReDim ok_str_list(list_upper)
                For i As Integer = 0 To id_list.count - 1
                    Dim prj As New DshPrj
                    ' A negative return from delete counts as a failure, and the list position i
                    ' becomes its error code.
                    trc = prj.delete(id_list.list(i))
                    If trc < 0 Then
                        err_id_list(err_count) = i
                        err_s_list(err_count) = id_list.list(i)
                        err_count += 1
                    Else
                        ok_str_list(ok_count) = id_list.list(i)
                        ok_count += 1
                    End If
                Next i
                ' The ack comes from the settings form only when every delete succeeded. A zero
                ' ack then adds one synthetic error, code 5 "TestError". When any delete fails,
                ' ack stays 0.
                If err_count = 0 Then
                    ack = formAckSet.get_ack_data(24)
                    If ack = 0 Then
                        err_count = 1
                        err_id_list(0) = 5
                        err_s_list(0) = "TestError"
                    End If
                End If
                drc = New DshS16MultiPrjRsp(ack)
                OutLog("**** err_count=" & err_count.ToString)
                If 0 < err_count Then
                    For i As Integer = 0 To err_count - 1
                        Call drc.add_error(err_id_list(i), err_s_list(i))
                    Next i
                End If
                For i As Integer = 0 To ok_count - 1
                    drc.prjid += ok_str_list(i)
                Next i
                Call drc.Dispose()
            Else
                OutLog(" delete all prj")
                Dim prj As New DshPrj
                ' get_id_list is told 256 entries, matching these arrays, and returns how many ids
                ' it wrote.
                Dim id_list1(255) As String
                Dim id_list2(255) As String
                Dim cnt As Integer
                cnt = prj.get_id_list(id_list1, id_list2, 256)
                For i As Integer = 0 To cnt - 1
                    trc = prj.delete(id_list1(i))
                    If trc < 0 Then
                        ' In delete-all mode every failure gets code 1 rather than its position.
                        err_id_list(err_count) = 1
                        err_s_list(err_count) = id_list1(i)
                        err_count += 1
                    Else
                        ok_str_list(ok_count) = id_list1(i)
                        ok_count += 1
                    End If
                Next i
                ' Ack becomes 1 only if every job was deleted; otherwise it stays 0.
                If err_count = 0 Then
                    ack = 1
                End If
            End If
            ' This is the response that is sent for both paths: the successful ids joined
            ' together, then one error per recorded failure.
            drc = New DshS16MultiPrjRsp(ack)
            For i As Integer = 0 To ok_count - 1
                drc.prjid = drc.prjid & ok_str_list(i)
            Next i
            For i As Integer = 0 To err_count - 1
                drc.add_error(err_id_list(i), err_s_list(i))
            Next i
        Else
            OutLog(" !! S16F17 decode error")
            ack = 0
            ' A decode failure sends ack 0 with a single error, code 5.
            err_count = 1
            drc = New DshS16MultiPrjRsp(ack)
            drc.add_error(5, "decode error")
        End If
        Call disp_prj_info.disp_DshS16MultiPrjRsp(18, drc)
        art = New DshS16F18Response
        Call art.response(trid, drc)

        ' The decoded list, the response and the sender are disposed after the reply has gone out.
        Call id_list.Dispose()
        Call drc.Dispose()
        Call art.Dispose()
    End Sub

End Class
