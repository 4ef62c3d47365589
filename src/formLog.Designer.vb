<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formLog
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(4, 32)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLog.Size = New System.Drawing.Size(552, 620)
        Me.txtLog.WordWrap = False
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(4, 4)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(80, 24)
        Me.btnClear.Text = "Clear"
        '
        'formLog
        '
        Me.ClientSize = New System.Drawing.Size(560, 656)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.btnClear)
        Me.Name = "formLog"
        Me.Text = "Log"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
End Class
