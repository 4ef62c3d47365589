<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formDgv
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.btnSend2 = New System.Windows.Forms.Button()
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.dgv = New System.Windows.Forms.DataGridView()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(4, 4)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(80, 23)
        Me.btnRefresh.Text = "更新"
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(88, 4)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(80, 23)
        Me.btnLog.Text = "Log出力"
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(172, 4)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(90, 23)
        Me.btnSend.Text = "送信"
        Me.btnSend.Visible = False
        '
        'btnSend2
        '
        Me.btnSend2.Location = New System.Drawing.Point(266, 4)
        Me.btnSend2.Name = "btnSend2"
        Me.btnSend2.Size = New System.Drawing.Size(90, 23)
        Me.btnSend2.Text = "ｸﾘｱ(S5F1)"
        Me.btnSend2.Visible = False
        '
        'txtText
        '
        Me.txtText.Location = New System.Drawing.Point(4, 32)
        Me.txtText.Name = "txtText"
        Me.txtText.Size = New System.Drawing.Size(400, 19)
        Me.txtText.Visible = False
        '
        'dgv
        '
        Me.dgv.Location = New System.Drawing.Point(4, 32)
        Me.dgv.Name = "dgv"
        Me.dgv.Size = New System.Drawing.Size(400, 200)
        '
        'formDgv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(408, 236)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnLog)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.btnSend2)
        Me.Controls.Add(Me.txtText)
        Me.Controls.Add(Me.dgv)
        Me.Name = "formDgv"
        Me.Text = "formDgv"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents btnSend2 As System.Windows.Forms.Button
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
End Class
