''' <summary>
''' Passes a fixed list of stream and function number pairs, S1F1 to S15F17 as the trailing comments
''' name them, to eng_class.set_pri_msg one at a time in the order written. The Do loop runs once
''' and serves only as a block that can be left early. The first nonzero return code stops the run
''' and is returned, so later pairs are not passed and earlier ones are not undone here. A result of
''' 0 means every pair returned 0. eng_class must be assigned before the call, because it is
''' dereferenced for the first pair.
''' </summary>
Public Class SECS2_MsgReg
    Public eng_class As DshEngClass.DshEngine

    Public Function set_SECS2_msg() As Integer
        Dim rc As Integer = 0

        Do
            rc = eng_class.set_pri_msg(1, 1)                ' S1F1
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(1, 15)               ' S1F15
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(1, 17)               ' S1F17
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(2, 23)               ' S2F23
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(2, 41)               ' S2F41
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(2, 43)               ' S2F43
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(2, 45)               ' S2F45
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(2, 49)               ' S2F49
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(3, 17)               ' S3F17
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(3, 23)               ' S3F23
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(3, 25)               ' S3F25
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(3, 27)               ' S3F27
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(3, 35)               ' S3F35
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(10, 3)               ' S10F3
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(10, 5)               ' S10F5
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(14, 9)               ' S14F9
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(14, 11)              ' S14F11
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(14, 19)              ' S14F19
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(16, 5)               ' S16F5
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(16, 11)              ' S16F11
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(16, 15)              ' S16F15
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(16, 17)              ' S16F17
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(16, 27)              ' S16F27
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(7, 27)               ' S7F27
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(7, 29)               ' S7F29
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(7, 1)                ' S7F1
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(7, 3)                ' S7F3
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(7, 23)               ' S7F23
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(15, 3)               ' S15F3
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(15, 5)               ' S15F5
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(15, 13)              ' S15F13
            If rc <> 0 Then
                Exit Do
            End If

            rc = eng_class.set_pri_msg(15, 17)              ' S15F17
            If rc <> 0 Then
                Exit Do
            End If

            Exit Do
        Loop

        Return rc
    End Function

End Class
