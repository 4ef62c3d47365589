''' <summary>
''' Logs a DshCarAction through DshLog, one line at a time with a line feed appended. It prints the
''' action, carid and attribute count. Then, for each attribute, it prints the attrid and the single
''' field that attr_index selects. Index 5 lists content_map as numbered lotid and substid pairs,
''' and index 7 lists the slot ids of slot_map, each up to its own count. An attr_index outside 0 to
''' 10 prints only the attrid line. For example, attr_index 2 prints attrid and capacity.
''' Convert.ToString turns a Nothing action or carid into an empty string.
''' </summary>
Friend Class disp_car_act_info
    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str & vbLf)
    End Sub

    Public Shared Sub disp_DshCarAction(ByRef info As DshEngClass.DshCarAction)
        OutLog("----- DshCarAction Class Information -----")

        OutLog("    action    = " & Convert.ToString(info.caction))
        OutLog("    carid     = " & Convert.ToString(info.carid))
        OutLog("    attr count= " & info.count.ToString)
        Dim i, j, k As Integer
        Dim attr_index As Integer
        For i = 0 To info.count - 1
            OutLog("      " & i.ToString & ". attrid    = " & info.list(i).attrid)
            attr_index = info.list(i).attr_index
            Select Case attr_index
                Case 0
                    OutLog("         objtype   = " & info.list(i).objtype)

                Case 1
                    OutLog("         objid     = " & info.list(i).objid)

                Case 2
                    OutLog("         capacity  = " & info.list(i).capacity.ToString)

                Case 3
                    OutLog("         access_status = " & info.list(i).access_status.ToString)

                Case 4
                    OutLog("         id_status = " & info.list(i).id_status.ToString)

                Case 5
                    OutLog("         contentnmap ")
                    OutLog("           count  = " & info.list(i).content_map.count.ToString)
                    For j = 0 To info.list(i).content_map.count - 1
                        OutLog("             " & j.ToString & ". lotid   = " & info.list(i).content_map.lotid_list(j))
                        OutLog("                substid = " & info.list(i).content_map.subst_list(j))
                    Next

                Case 6
                    OutLog("         location  = " & info.list(i).location)

                Case 7
                    OutLog("         slotmap ")
                    OutLog("           count   = " & info.list(i).slot_map.count.ToString)
                    For k = 0 To info.list(i).slot_map.count - 1
                        OutLog("             " & k.ToString & ". slotid   =" & info.list(i).slot_map.slotid_list(k).ToString)
                    Next

                Case 8
                    OutLog("         map_status= " & info.list(i).map_status.ToString)

                Case 9
                    OutLog("         subst count= " & info.list(i).subst_count.ToString)

                Case 10
                    OutLog("         usage     = " & info.list(i).usage)
            End Select
        Next
        OutLog("")
    End Sub
End Class
