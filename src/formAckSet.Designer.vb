<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formAckSet
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgvAck = New System.Windows.Forms.DataGridView()
        Me.clmNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmReply = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmAck = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvAck, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvAck
        '
        Me.dgvAck.AllowUserToAddRows = False
        Me.dgvAck.AllowUserToDeleteRows = False
        Me.dgvAck.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmNo, Me.clmReply, Me.clmAck})
        Me.dgvAck.Location = New System.Drawing.Point(4, 4)
        Me.dgvAck.Name = "dgvAck"
        Me.dgvAck.RowHeadersVisible = False
        Me.dgvAck.Size = New System.Drawing.Size(300, 560)
        '
        'clmNo
        '
        Me.clmNo.HeaderText = "No"
        Me.clmNo.ReadOnly = True
        Me.clmNo.Width = 40
        '
        'clmReply
        '
        Me.clmReply.HeaderText = "Reply"
        Me.clmReply.ReadOnly = True
        Me.clmReply.Width = 140
        '
        'clmAck
        '
        Me.clmAck.HeaderText = "Ack"
        Me.clmAck.Width = 80
        '
        'formAckSet
        '
        Me.ClientSize = New System.Drawing.Size(308, 568)
        Me.Controls.Add(Me.dgvAck)
        Me.Name = "formAckSet"
        Me.Text = "SxFyAck設定"
        CType(Me.dgvAck, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents dgvAck As System.Windows.Forms.DataGridView
    Friend WithEvents clmNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmReply As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmAck As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
