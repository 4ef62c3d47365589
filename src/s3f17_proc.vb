Imports DshEngClass
Imports DshEngClass.eng_lib
''' <summary>
''' Handles S3F17 carrier and pod actions. It updates carrier, substrate and status variable
''' records, then replies with S3F18.
''' </summary>
Class s3f17_proc

    Private Shared Sub OutLog(ByVal str As String)
        Call formMain.fm.OutLog(str + vbLf)
    End Sub


    'pp_proc for S3F17 : Action Command to Carrier
    Public Shared Sub s3f17(ByVal trid As UInt32, ByRef smsg As DshEngClass.DSHMSG)
        ' Index 0 selects the carrier action path; any other value is handled as a pod action.
        Dim action_obj = DshGetS3F17ActionObjectIndex(smsg)
        OutLog("  action_obj=" + action_obj.ToString)
        If action_obj = 0 Then
            'proc for Carrier Action Message
            s3f17_CarrierAction(trid, smsg)
        Else
            'proc for Port Action Message
            s3f17_PodAction(trid, smsg)
        End If
    End Sub


    Public Shared Sub s3f17_CarrierAction(ByVal trid As UInt32, ByRef smsg As DshEngClass.DSHMSG)
        ' pp_proc for S3F17 : Carrier Action Control
        OutLog("  S3F17 : Carrier Action Control")
        Dim ack As Integer = 0
        Dim err_count As Integer = 0
        Dim info As New DshEngClass.DshCarAction
        Dim drc As New DshEngClass.DshCarActionRsp
        Dim res As New DshEngClass.DshS3F18Response()
        Dim trc = info.decode(smsg)
        If trc = 0 Then
            ack = formAckSet.get_ack_data(7)
            ' VB Case blocks do not fall through. Indexes 0 to 10 run nothing and keep the form
            ' ack, only 11 updates the carrier, and any other index sets ack 1.
            Select Case info.caction_index
                Case 0
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
                Case 6
                Case 7
                Case 8
                Case 9
                Case 10
                Case 11
                    OutLog("  CA_ProcessWithCarrier()")
                    Call S3F17_ProceedWithCarrier(info)
                Case Else
                    OutLog("  ??? action 不明")
                    ack = 1
            End Select
            If ack = 0 Then
                OutLog("*** check carrier state ***")
            End If
            If ack <> 0 Then
                ' A non-zero ack adds three errors with codes 1, 3 and 5 (2 * i + 1).
                err_count = 3
            End If
            drc = New DshEngClass.DshCarActionRsp(ack)
            For i As Integer = 0 To err_count - 1
                drc.add_error(2 * i + 1, "err_text" + i.ToString)
            Next i
        Else
            ack = 1
            err_count = 1
            drc = New DshEngClass.DshCarActionRsp(ack)
            ' A decode failure replies ack 1 with error 99.
            drc.add_error(99, "Msg Format Error")
        End If
        trc = res.response(trid, drc)

        ' This runs only after a reply with ack 0. Load states 4 and 8 trigger message &H311; any
        ' other state sends nothing.
        If ack = 0 Then
            Select Case DshWpInfo.get_load_state()
                Case 4, 8
                    Call DshWpInfo.send_wp_msg(1, &H311, 0, 0, IntPtr.Zero, IntPtr.Zero)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Loads the carrier and applies every action attribute through DoS3F17Proc. It then writes a
    ''' record for each slot's substrate and copies first-slot and attribute values into status
    ''' variables.
    ''' </summary>
    Public Shared Sub S3F17_ProceedWithCarrier(ByRef info As DshEngClass.DshCarAction)
        Dim car_class As DshEngClass.DshCar
        Dim ea As Integer = 0

        Dim pos As Integer
        Dim capacity As Integer = 0
        Dim carid As String = info.carid
        Dim sid As String

        car_class = New DshEngClass.DshCar(carid)
        Dim subst_class As New DshEngClass.DshSubst

        Call car_class.get(carid)
        ' The default capacity is set first, so it stays unless an attribute 2 or 5 replaces it.
        car_class.capacity = info.default_capacity
        OutLog("  s3f17 carid=" + carid)
        ea = DoS3F17Proc(info, car_class)
        ' The slot count after the attributes are applied bounds the substrate loop. The content
        ' map lists must therefore have at least that many entries.
        capacity = car_class.slot_count
        pos = info.get_attr_pos(5)
        OutLog("  info.get_attr_pos(dsh_const.CA_ContentMap)=" + pos.ToString())
        ' Without a content map attribute (5), the substrate updates, the status variable writes
        ' and the final carrier set are all skipped.
        If pos < 0 Then
            Exit Sub
        End If

        For i As Integer = 0 To capacity - 1
            sid = info.list(pos).content_map.subst_list(i)
            subst_class = New DshSubst(sid)
            ' A non-zero get is handled by allocating a record under that id, before its lot id is
            ' written and stored.
            ea = subst_class.get(sid)
            If ea <> 0 Then
                subst_class.alloc_id(sid)
            End If
            subst_class.lot_id = info.list(pos).content_map.lotid_list(i)
            Call subst_class.set()
            car_class.slot_list(i).mid = sid
        Next i

        Dim sv As New DshSV(8207UI)
        ' Values are taken from entry 0, so each content map list needs at least one entry here.
        Call sv.set_value(info.list(pos).content_map.lotid_list(0))

        sv = New DshSV(8208UI)
        Call sv.set_value(info.list(pos).content_map.subst_list(0))

        pos = info.get_attr_pos(10)
        ' Usage (attribute 10) and location (attribute 6) are copied only when present.
        If pos >= 0 Then
            sv = New DshSV(8211UI)
            Call sv.set_value(info.list(pos).usage)
        End If
        pos = info.get_attr_pos(6)
        If pos >= 0 Then
            sv = New DshSV(8212UI)
            Call sv.set_value(info.list(pos).location)
        End If
        Call car_class.set()
        OutLog("  check_state-1 ")
    End Sub


    ''' <summary>
    ''' Applies each parameter in order and stops at the first non-zero result. The carrier is saved
    ''' only when all parameters returned 0; since ea starts at 0, the Or just passes the latest
    ''' result through.
    ''' </summary>
    Public Shared Function DoS3F17Proc(ByRef info As DshEngClass.DshCarAction, ByRef car_class As DshEngClass.DshCar) As Integer
        Dim ea As Integer = 0
        Dim i As Integer = 0
        While ea = 0 AndAlso i < info.count
            ea = ea Or DoProceedWithCarrier(info, info.list(i), car_class)
            i = i + 1
        End While
        If ea = 0 Then
            Call car_class.set()
        End If
        Return ea
    End Function

    ''' <summary>
    ''' Copies one attribute's value onto the carrier according to attr_index. Indexes 1, 7 and 9,
    ''' and values not listed, change nothing, and every branch returns 0.
    ''' </summary>
    Public Shared Function DoProceedWithCarrier(ByRef info As DshEngClass.DshCarAction, ByRef pinfo As DshEngClass.DshCarActionPara, ByRef car_class As DshEngClass.DshCar) As Integer
        Dim ea As Integer = 0
        Select Case pinfo.attr_index
            Case 1
                Return 0
            Case 2
                car_class.capacity = pinfo.capacity
            Case 3
                car_class.acc_status = pinfo.access_status
            Case 4
                car_class.id_status = pinfo.id_status
            Case 5
                car_class.capacity = pinfo.capacity

                OutLog("  Do_ProceedWithCarrier capacity=" + car_class.capacity.ToString)

                ' For example, capacity 3 adds three slots built from entries 0 to 2 of the slot
                ' map and content map. Each slot's state gets its slot id list value.
                For i As Integer = 0 To pinfo.capacity - 1
                    Dim slot = New DshCarSlot(pinfo.slot_map.slotid_list(i), pinfo.content_map.lotid_list(i), pinfo.content_map.subst_list(i), pinfo.location)
                    slot.state = pinfo.slot_map.slotid_list(i)
                    car_class.add(slot)
                Next i
            Case 6
                car_class.location = pinfo.location
            Case 7
                Return 0
            Case 8
                car_class.map_status = pinfo.map_status
            Case 9
            Case 10
                car_class.usage = pinfo.usage

        End Select
        Return ea

    End Function


    Public Shared Sub s3f17_PodAction(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        ' pp_proc for S3F17 : Pod Action Control
        OutLog("  S3F17 : Pod Action Control")
        Dim ack As Integer = 0
        Dim info As New DshEngClass.TPACT_INFO
        Dim drc As DshEngClass.DshCarActionRsp
        Dim res As New DshEngClass.DshS3F18Response()
        If info.decode(smsg) = 0 Then
            OutLog("  action=" + info.action + " podid=" + info.podid + " ptn=" + info.ptn.ToString)
            For i As Integer = 0 To info.count - 1
                ' Each name/value pair is logged, formatted by its own format and size.
                OutLog("    " + info.list(i).name + " = " + DshLib.DshPtrToFmtDataString(info.list(i).value, info.list(i).format, info.list(i).size))
            Next i
            ' Uses the same ack index 7 as the carrier path. PodActionProc runs only when that ack
            ' is 0, and it returns 0.
            ack = formAckSet.get_ack_data(7)
            If ack = 0 Then
                ack = PodActionProc(info)
            End If
            drc = New DshEngClass.DshCarActionRsp(ack)
            If ack <> 0 Then
                ' Any non-zero ack adds one error, code 1. A decode failure instead uses code 99,
                ' as the carrier path does.
                drc.add_error(1, "err_text0")
            End If
        Else
            ack = 1
            drc = New DshEngClass.DshCarActionRsp(ack)
            drc.add_error(99, "Msg Format Error")
        End If
        Call disp_port.disp_DshCarActionRsp(drc)
        Call res.response(trid, drc)
    End Sub

    Private Shared Function PodActionProc(ByRef info As DshEngClass.TPACT_INFO) As Integer
        Return 0
    End Function

End Class
