''' <summary>
''' Logs carrier data through DshLog. disp_DshCar prints the carrier fields and slot count, then
''' hands each slot to disp_slot_info, while disp_car_slot prints only the count and the slots. Both
''' loops read slot_list up to slot_count - 1, so slot_list must hold at least slot_count entries. A
''' count of 0 or less prints no slots. disp_slot_info passes the index to DshLib.LeftPad with width
''' 2, then prints mid, substid and location, and Convert.ToString turns Nothing into an empty
''' string.
''' </summary>
Friend Class disp_car_info
    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str & vbLf)
    End Sub

    Public Shared Sub disp_DshCar(ByRef info As DshEngClass.DshCar)
        OutLog("----- DshCar Class information -----")

        OutLog("    carid      = " & Convert.ToString(info.carid))
        OutLog("    capacity   = " & info.capacity.ToString)
        OutLog("    usage      = " & Convert.ToString(info.usage))
        OutLog("    location   = " & Convert.ToString(info.location))
        OutLog("    map status = " & info.map_status.ToString)
        OutLog("    acc status = " & info.acc_status.ToString)
        OutLog("    Id  status = " & info.id_status.ToString)
        OutLog("    slot count = " & info.slot_count.ToString)

        If info.slot_count > 0 Then
            Dim i As Integer
            For i = 0 To info.slot_count - 1
                disp_slot_info(i, info.slot_list(i))
            Next
        End If
        OutLog("")
    End Sub

    ''' <summary>
    ''' Prints the same slot output as disp_DshCar without the carrier fields.
    ''' </summary>
    Public Shared Sub disp_car_slot(ByRef info As DshEngClass.DshCar)
        OutLog("----- DshCar.slot_list Information -----")
        OutLog("    slot count = " & info.slot_count.ToString)
        If info.slot_count > 0 Then
            Dim i As Integer
            For i = 0 To info.slot_count - 1
                disp_slot_info(i, info.slot_list(i))
            Next
        End If
        OutLog("")
    End Sub

    Public Shared Sub disp_slot_info(ByVal i As Integer, ByRef info As DshEngClass.DshCarSlot)
        OutLog("     " & DshEngClass.DshLib.LeftPad(i.ToString, 2) & ". slotid     = " & info.id.ToString)
        OutLog("        mid         = " & Convert.ToString(info.mid))
        OutLog("        substid     = " & Convert.ToString(info.substid))
        OutLog("        location    = " & Convert.ToString(info.location))
    End Sub

End Class
