<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formDebug
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'formDebug
        '
        Me.ClientSize = New System.Drawing.Size(300, 200)
        Me.Name = "formDebug"
        Me.Text = "ｸﾗｽ情報参照"
        Me.ResumeLayout(False)
    End Sub
End Class
