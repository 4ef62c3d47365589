' Decodes an S10F5 multi-line terminal message and displays it on success. It always answers with
' S10F6, carrying code 0, or 1 after a decode failure, and disposes the decoder and the response
' afterwards.
Imports DshEngClass

Module s10f5_proc

    Private Sub OutLog(ByVal str As String)
        DshLog.log(str + vbLf)
    End Sub

    Public Sub s10f5(ByVal trid As UInteger, ByRef smsg As DSHMSG)
        Dim rcode, ret As Integer
        Dim ltrms As DshTermMultiMsg
        Dim s10f6_rsp As DshS10F6Response

        rcode = 0

        ltrms = New DshTermMultiMsg
        ret = ltrms.decode(smsg)
        If ret = 0 Then
            disp_DshTMsg.disp_DshTermMultiMsg(ltrms)
        Else
            OutLog(" !! S10F5 decode error")
            rcode = 1
        End If

        s10f6_rsp = New DshS10F6Response
        s10f6_rsp.response(trid, rcode)

        ltrms.Dispose()
        s10f6_rsp.Dispose()
    End Sub
End Module
