Imports DshEngClass
Imports System.Runtime.InteropServices
''' <summary>
''' Decodes an S2F41 remote command into shared state, logs it, and replies with S2F42.
''' </summary>
Class s2f41_proc

    Private Shared Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    ''' <summary>
    ''' rcmd holds the command name and plist six parameter strings. w_count is the number of wafer
    ''' entries, and datax holds 35 strings per entry.
    ''' </summary>
    Structure TS2F41_INFO
        Public rcmd As String
        Public plist() As String
        Public w_count As Integer
        Public datax()() As String
    End Structure
    ''' <summary>
    ''' This state is shared across calls. Each decode overwrites it, and print_content reads
    ''' whatever it holds.
    ''' </summary>
    Public Shared info As New TS2F41_INFO

    'pp_proc for S2F41 : Remote Host Command Received
    Public Shared Sub s2f41(ByVal trid As UInt32, ByRef smsg As DSHMSG)
        OutLog(" S2F41 : Remote Host Command Received")
        Dim ack As Integer = 0
        Dim ea As Integer = 0
        Dim err_count As Integer = 0

        ea = decode_s2f41(smsg)
        OutLog(" decode_s2f41() = " & ea.ToString)

        ' Any negative decode result gives ack 5 and one entry named "?????" with code 1. Success
        ' sends ack 0 with no entries.
        If ea < 0 Then
            ack = 5
            err_count = 1
        End If
        Dim my_res As New DshRCmdRsp(ack)
        For i As Integer = 0 To err_count - 1
            Dim name As String = "?????"
            Call my_res.add_ack(name, i + 1)
        Next i

        Dim art As New DshS2F42Response
        Call art.response(trid, my_res)
        Call my_res.Dispose()
        Call art.Dispose()
    End Sub


    Public Shared Function decode_s2f41(ByRef smsg As DshEngClass.DSHMSG) As Integer

        Dim bbuf() As Byte
        Dim ea = -1
        Dim ptmp As IntPtr

        ' One byte more than D_GetItem copies, for the terminating 0.
        ReDim bbuf(256)
        ' The unmanaged buffer is 257 bytes, the same size as bbuf, so a 256-byte item plus its
        ' terminating 0 fits. The Finally block frees it on every exit.
        ptmp = Marshal.AllocCoTaskMem(257)

        Try
            ' The Do loop runs once. It acts as a block that Exit Do can leave at the first decode
            ' failure.
            Do
                ' Resets reading to the start of the message; each D_GetItem after this reads the
                ' next item in order.
                Call HSMS.D_InitItemGet(smsg)
                Dim ld As Integer = HSMS.D_GetItem(smsg, 0, bbuf, 0)
                ' The top list must report exactly 2 elements: the command and the parameter list.
                If ld <> 2 Then
                    OutLog("  !! S2F41 - decodo error 1")
                    Exit Do
                End If
                ld = HSMS.D_GetItem(smsg, 16, bbuf, 256)
                ' The command name item must be exactly 9 bytes long.
                If ld <> 9 Then
                    OutLog("  !! S2F41 - decodo error 2")
                    Exit Do
                End If
                ' Terminates the bytes so PtrToStringAnsi stops at ld. With ld = 9, 10 bytes are
                ' copied.
                bbuf(ld) = 0
                Marshal.Copy(bbuf, 0, ptmp, ld + 1)
                info.rcmd = Marshal.PtrToStringAnsi(ptmp)

                ld = HSMS.D_GetItem(smsg, 0, bbuf, 0)
                ' This list must report 7 elements. Six strings are read next, then the following
                ' item is read as the wafer list.
                If ld <> 7 Then
                    OutLog("  !! S2F41 - decode error 3")
                    Exit Do
                End If
                ea = 0
                ReDim info.plist(5)
                For i As Integer = 0 To 6 - 1
                    ld = HSMS.D_GetItem(smsg, 16, bbuf, 256)
                    If ld < 0 Then
                        ea = -1
                        Exit For
                    End If
                    ' Clamps the length to 256 so the terminator write stays within bbuf's 257
                    ' bytes.
                    ld = Math.Min(ld, 256)
                    bbuf(ld) = 0
                    Marshal.Copy(bbuf, 0, ptmp, ld + 1)
                    info.plist(i) = Marshal.PtrToStringAnsi(ptmp)
                Next i
                If ea < 0 Then
                    Exit Do
                End If

                ea = -1
                ld = HSMS.D_GetItem(smsg, 0, bbuf, 0)
                If ld < 0 Then
                    Exit Do
                End If
                ' The list's reported count is taken as the number of wafer entries. A count of 0
                ' yields an empty datax.
                info.w_count = ld
                ReDim info.datax(info.w_count - 1)
                ea = 0
                For i As Integer = 0 To info.w_count - 1
                    ld = HSMS.D_GetItem(smsg, 0, bbuf, 0)
                    ' Each wafer entry must be a list of exactly 35 strings.
                    If ld <> 35 Then
                        'decode err
                        ea = -1
                        Exit For
                    End If
                    ReDim info.datax(i)(34)
                    For j As Integer = 0 To 35 - 1
                        ld = HSMS.D_GetItem(smsg, 16, bbuf, 256)
                        If ld < 0 Then
                            'decode err
                            ea = -1
                            Exit For
                        End If
                        ld = Math.Min(ld, 256)
                        bbuf(ld) = 0
                        Marshal.Copy(bbuf, 0, ptmp, ld + 1)
                        info.datax(i)(j) = Marshal.PtrToStringAnsi(ptmp)
                    Next j
                    If ea < 0 Then
                        Exit For
                    End If
                Next i
                If ea < 0 Then
                    Exit Do
                End If
                Exit Do
            Loop
        Finally
            Call Marshal.FreeCoTaskMem(ptmp)
        End Try
        ' Content is logged only after a complete decode, because print_content indexes all six
        ' parameters and 35 strings per wafer.
        If ea = 0 Then
            Call print_content()
        End If
        Return ea
    End Function

    Public Shared Sub print_content()
        OutLog("*----- S2F41 content ------------*")
        OutLog("  rcmd = " & info.rcmd)
        OutLog("  parameter list")
        For i As Integer = 0 To 6 - 1
            OutLog("    i-" & i.ToString & ".  = " & info.plist(i))
        Next i
        OutLog("  no. of wafer = " & info.w_count.ToString)
        For i As Integer = 0 To info.w_count - 1
            OutLog("")
            For j As Integer = 0 To 35 - 1
                OutLog("     " & i.ToString & "-" & j.ToString & " = " & info.datax(i)(j))
            Next j
        Next i
        OutLog("")
    End Sub

End Class
