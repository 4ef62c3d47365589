''' <summary>
''' The log window. Each DshLog line arrives as message 3001 with WParam pointing at ANSI text.
''' The window stays open while the program runs: only Tag 2, set by formMain, lets it close.
''' </summary>
Public Class formLog
    Private Const MAX_TEXT As Integer = 200000

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = 3001 Then
            Dim str As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(m.WParam)
            If txtLog.TextLength > MAX_TEXT Then txtLog.Text = txtLog.Text.Substring(MAX_TEXT \ 2)
            txtLog.AppendText(str.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
            Exit Sub
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub formLog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If CInt(Me.Tag) <> 2 Then e.Cancel = True
    End Sub

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click
        txtLog.Clear()
    End Sub
End Class
