' Decodes an S10F3 terminal message and displays it when the decode succeeds. It always replies
' with S10F4, using code 0 on success and 1 when decoding fails, then disposes both objects.
Imports DshEngClass

Module s10f3_proc

    Private Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    Public Sub s10f3(ByVal trid As UInteger, ByRef smsg As DSHMSG)
        Dim rcode, ret As Integer
        Dim ltrm As DshTermMsg
        Dim s10f4_rsp As DshS10F4Response

        rcode = 0

        ltrm = New DshTermMsg
        ret = ltrm.decode(smsg)
        If ret = 0 Then
            disp_DshTMsg.disp_DshTermMsg(ltrm)
        Else
            OutLog(" !! S10F3 decode error")
            rcode = 1
        End If

        s10f4_rsp = New DshS10F4Response
        s10f4_rsp.response(trid, rcode)

        ltrm.Dispose()
        s10f4_rsp.Dispose()
    End Sub

End Module
