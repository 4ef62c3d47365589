<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMonitor
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblControl = New System.Windows.Forms.Label()
        Me.lblAccess = New System.Windows.Forms.Label()
        Me.lblLoad = New System.Windows.Forms.Label()
        Me.lblProc = New System.Windows.Forms.Label()
        Me.lblUnload = New System.Windows.Forms.Label()
        Me.timer_state = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblControl
        '
        Me.lblControl.Location = New System.Drawing.Point(8, 8)
        Me.lblControl.Name = "lblControl"
        Me.lblControl.Size = New System.Drawing.Size(220, 18)
        '
        'lblAccess
        '
        Me.lblAccess.Location = New System.Drawing.Point(8, 30)
        Me.lblAccess.Name = "lblAccess"
        Me.lblAccess.Size = New System.Drawing.Size(220, 18)
        '
        'lblLoad
        '
        Me.lblLoad.Location = New System.Drawing.Point(8, 60)
        Me.lblLoad.Name = "lblLoad"
        Me.lblLoad.Size = New System.Drawing.Size(220, 18)
        '
        'lblProc
        '
        Me.lblProc.Location = New System.Drawing.Point(8, 82)
        Me.lblProc.Name = "lblProc"
        Me.lblProc.Size = New System.Drawing.Size(220, 18)
        '
        'lblUnload
        '
        Me.lblUnload.Location = New System.Drawing.Point(8, 104)
        Me.lblUnload.Name = "lblUnload"
        Me.lblUnload.Size = New System.Drawing.Size(220, 18)
        '
        'timer_state
        '
        Me.timer_state.Interval = 500
        '
        'formMonitor
        '
        Me.ClientSize = New System.Drawing.Size(236, 130)
        Me.Controls.Add(Me.lblControl)
        Me.Controls.Add(Me.lblAccess)
        Me.Controls.Add(Me.lblLoad)
        Me.Controls.Add(Me.lblProc)
        Me.Controls.Add(Me.lblUnload)
        Me.Name = "formMonitor"
        Me.Text = "ﾓﾆﾀｰ画面"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents lblControl As System.Windows.Forms.Label
    Friend WithEvents lblAccess As System.Windows.Forms.Label
    Friend WithEvents lblLoad As System.Windows.Forms.Label
    Friend WithEvents lblProc As System.Windows.Forms.Label
    Friend WithEvents lblUnload As System.Windows.Forms.Label
    Private WithEvents timer_state As System.Windows.Forms.Timer
End Class
