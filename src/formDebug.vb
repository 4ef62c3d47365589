''' <summary>
''' The debug window (ｸﾗｽ情報参照). Closing it only hides it and gives formMain's button back,
''' until close_enable is set when the program ends.
''' </summary>
Public Class formDebug
    Public Shared close_enable As Boolean = False

    Private Sub formDebug_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If close_enable Then Exit Sub
        e.Cancel = True
        Me.Visible = False
        formMain.fm.btnDebug.Enabled = True
    End Sub
End Class
