''' <summary>
''' The debug window (ｸﾗｽ情報参照). Closing it only hides it and gives formMain's button back,
''' until close_enable is set when the program ends. It logs every object of the chosen engine
''' class with the disp_* helper of that class (the classes the information windows show).
''' </summary>
Public Class formDebug
    Public Shared close_enable As Boolean = False
    Private kinds As New List(Of Integer)

    Private Sub formDebug_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        For i As Integer = 0 To formDgv.class_names.Length - 1
            If formDgv.class_names(i) <> "" Then
                cbClass.Items.Add(formDgv.class_names(i))
                kinds.Add(i)
            End If
        Next
        cbClass.SelectedIndex = 0
    End Sub

    Private Sub btnLogAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogAll.Click
        Dim kind As Integer = kinds(cbClass.SelectedIndex)
        Dim rows As List(Of String()) = formDgv.list_rows(kind)
        formMain.fm.OutLog("***** " & cbClass.Text & " : " & rows.Count.ToString & " objects *****")
        For Each r As String() In rows
            formDgv.log_entry(kind, r(0))
            If kind = formDgv.K_SPOOL Then Exit For     ' one DshSpool holds every stream
        Next
    End Sub

    Private Sub formDebug_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If close_enable Then Exit Sub
        e.Cancel = True
        Me.Visible = False
        formMain.fm.btnDebug.Enabled = True
    End Sub
End Class
