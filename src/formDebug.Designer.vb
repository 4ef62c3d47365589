<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formDebug
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbClass = New System.Windows.Forms.ComboBox()
        Me.btnLogAll = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cbClass
        '
        Me.cbClass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbClass.Location = New System.Drawing.Point(8, 8)
        Me.cbClass.Name = "cbClass"
        Me.cbClass.Size = New System.Drawing.Size(150, 20)
        '
        'btnLogAll
        '
        Me.btnLogAll.Location = New System.Drawing.Point(166, 6)
        Me.btnLogAll.Name = "btnLogAll"
        Me.btnLogAll.Size = New System.Drawing.Size(120, 23)
        Me.btnLogAll.Text = "全ｵﾌﾞｼﾞｪｸﾄLog出力"
        '
        'formDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 40)
        Me.Controls.Add(Me.cbClass)
        Me.Controls.Add(Me.btnLogAll)
        Me.Name = "formDebug"
        Me.Text = "ｸﾗｽ情報参照"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents cbClass As System.Windows.Forms.ComboBox
    Friend WithEvents btnLogAll As System.Windows.Forms.Button
End Class
