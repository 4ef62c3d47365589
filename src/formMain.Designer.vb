<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMain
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formMain))
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnSpool = New System.Windows.Forms.Button()
        Me.btnMsgSend = New System.Windows.Forms.Button()
        Me.btnPrj = New System.Windows.Forms.Button()
        Me.btnMonitor = New System.Windows.Forms.Button()
        Me.btnCj = New System.Windows.Forms.Button()
        Me.grbScenario = New System.Windows.Forms.GroupBox()
        Me.btnState = New System.Windows.Forms.Button()
        Me.btnWpStop = New System.Windows.Forms.Button()
        Me.btnLoadStop = New System.Windows.Forms.Button()
        Me.label5 = New System.Windows.Forms.Label()
        Me.label4 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.lampUnload = New System.Windows.Forms.Button()
        Me.lampProc = New System.Windows.Forms.Button()
        Me.lampLoad = New System.Windows.Forms.Button()
        Me.btnWpStart = New System.Windows.Forms.Button()
        Me.btnDebug = New System.Windows.Forms.Button()
        Me.btnSubst = New System.Windows.Forms.Button()
        Me.btnSN = New System.Windows.Forms.Button()
        Me.btnCar = New System.Windows.Forms.Button()
        Me.btnRcp = New System.Windows.Forms.Button()
        Me.btnPp = New System.Windows.Forms.Button()
        Me.btnRp = New System.Windows.Forms.Button()
        Me.label7 = New System.Windows.Forms.Label()
        Me.btnDv = New System.Windows.Forms.Button()
        Me.btnSv = New System.Windows.Forms.Button()
        Me.btnEc = New System.Windows.Forms.Button()
        Me.cbCeDisp = New System.Windows.Forms.ComboBox()
        Me.cbBlock = New System.Windows.Forms.ComboBox()
        Me.label2 = New System.Windows.Forms.Label()
        Me.lampGEMconnection = New System.Windows.Forms.Button()
        Me.timer_hsms = New System.Windows.Forms.Timer(Me.components)
        Me.label1 = New System.Windows.Forms.Label()
        Me.label9 = New System.Windows.Forms.Label()
        Me.lampHSMS = New System.Windows.Forms.Button()
        Me.grbOperation = New System.Windows.Forms.GroupBox()
        Me.btnFpp = New System.Windows.Forms.Button()
        Me.btnLimit = New System.Windows.Forms.Button()
        Me.btnTrace = New System.Windows.Forms.Button()
        Me.btnV = New System.Windows.Forms.Button()
        Me.btnTermMsg = New System.Windows.Forms.Button()
        Me.btnAl = New System.Windows.Forms.Button()
        Me.btnCE = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.grboxComm = New System.Windows.Forms.GroupBox()
        Me.btnAck = New System.Windows.Forms.Button()
        Me.btnFocusLog = New System.Windows.Forms.Button()
        Me.label6 = New System.Windows.Forms.Label()
        Me.cbBkUp = New System.Windows.Forms.ComboBox()
        Me.btnDisable = New System.Windows.Forms.Button()
        Me.btnEnable = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnHSMSMon = New System.Windows.Forms.Button()
        Me.grbScenario.SuspendLayout()
        Me.grbOperation.SuspendLayout()
        Me.grboxComm.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.BackColor = System.Drawing.SystemColors.Control
        Me.btnStart.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnStart.Location = New System.Drawing.Point(227, 9)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(86, 23)
        Me.btnStart.TabIndex = 89
        Me.btnStart.Text = "ｴﾝｼﾞﾝ開始"
        Me.btnStart.UseVisualStyleBackColor = False
        '
        'btnSpool
        '
        Me.btnSpool.BackColor = System.Drawing.SystemColors.Control
        Me.btnSpool.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSpool.Location = New System.Drawing.Point(208, 158)
        Me.btnSpool.Name = "btnSpool"
        Me.btnSpool.Size = New System.Drawing.Size(96, 23)
        Me.btnSpool.TabIndex = 100
        Me.btnSpool.Text = "ｽﾌﾟｰﾙ情報"
        Me.btnSpool.UseVisualStyleBackColor = False
        '
        'btnMsgSend
        '
        Me.btnMsgSend.BackColor = System.Drawing.SystemColors.Control
        Me.btnMsgSend.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnMsgSend.Location = New System.Drawing.Point(106, 187)
        Me.btnMsgSend.Name = "btnMsgSend"
        Me.btnMsgSend.Size = New System.Drawing.Size(96, 23)
        Me.btnMsgSend.TabIndex = 98
        Me.btnMsgSend.Text = "1次Msg送信"
        Me.btnMsgSend.UseVisualStyleBackColor = False
        '
        'btnPrj
        '
        Me.btnPrj.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrj.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnPrj.Location = New System.Drawing.Point(106, 158)
        Me.btnPrj.Name = "btnPrj"
        Me.btnPrj.Size = New System.Drawing.Size(96, 23)
        Me.btnPrj.TabIndex = 97
        Me.btnPrj.Text = "PRJ情報"
        Me.btnPrj.UseVisualStyleBackColor = False
        '
        'btnMonitor
        '
        Me.btnMonitor.BackColor = System.Drawing.SystemColors.Control
        Me.btnMonitor.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnMonitor.Location = New System.Drawing.Point(208, 45)
        Me.btnMonitor.Name = "btnMonitor"
        Me.btnMonitor.Size = New System.Drawing.Size(96, 23)
        Me.btnMonitor.TabIndex = 104
        Me.btnMonitor.Text = "ﾓﾆﾀｰ画面"
        Me.btnMonitor.UseVisualStyleBackColor = False
        '
        'btnCj
        '
        Me.btnCj.BackColor = System.Drawing.SystemColors.Control
        Me.btnCj.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCj.Location = New System.Drawing.Point(4, 158)
        Me.btnCj.Name = "btnCj"
        Me.btnCj.Size = New System.Drawing.Size(96, 23)
        Me.btnCj.TabIndex = 96
        Me.btnCj.Text = "CJ情報"
        Me.btnCj.UseVisualStyleBackColor = False
        '
        'grbScenario
        '
        Me.grbScenario.Controls.Add(Me.btnMonitor)
        Me.grbScenario.Controls.Add(Me.btnState)
        Me.grbScenario.Controls.Add(Me.btnWpStop)
        Me.grbScenario.Controls.Add(Me.btnLoadStop)
        Me.grbScenario.Controls.Add(Me.label5)
        Me.grbScenario.Controls.Add(Me.label4)
        Me.grbScenario.Controls.Add(Me.label3)
        Me.grbScenario.Controls.Add(Me.lampUnload)
        Me.grbScenario.Controls.Add(Me.lampProc)
        Me.grbScenario.Controls.Add(Me.lampLoad)
        Me.grbScenario.Controls.Add(Me.btnWpStart)
        Me.grbScenario.Location = New System.Drawing.Point(3, 381)
        Me.grbScenario.Name = "grbScenario"
        Me.grbScenario.Size = New System.Drawing.Size(318, 99)
        Me.grbScenario.TabIndex = 98
        Me.grbScenario.TabStop = False
        Me.grbScenario.Text = "WP処理シナリオ操作"
        '
        'btnState
        '
        Me.btnState.BackColor = System.Drawing.SystemColors.Control
        Me.btnState.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnState.Location = New System.Drawing.Point(106, 72)
        Me.btnState.Name = "btnState"
        Me.btnState.Size = New System.Drawing.Size(96, 23)
        Me.btnState.TabIndex = 103
        Me.btnState.Text = "状況表示"
        Me.btnState.UseVisualStyleBackColor = False
        '
        'btnWpStop
        '
        Me.btnWpStop.BackColor = System.Drawing.SystemColors.Control
        Me.btnWpStop.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnWpStop.Location = New System.Drawing.Point(106, 45)
        Me.btnWpStop.Name = "btnWpStop"
        Me.btnWpStop.Size = New System.Drawing.Size(96, 23)
        Me.btnWpStop.TabIndex = 102
        Me.btnWpStop.Text = "WP停止"
        Me.btnWpStop.UseVisualStyleBackColor = False
        '
        'btnLoadStop
        '
        Me.btnLoadStop.BackColor = System.Drawing.SystemColors.Control
        Me.btnLoadStop.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnLoadStop.Location = New System.Drawing.Point(208, 18)
        Me.btnLoadStop.Name = "btnLoadStop"
        Me.btnLoadStop.Size = New System.Drawing.Size(96, 23)
        Me.btnLoadStop.TabIndex = 99
        Me.btnLoadStop.Text = "終了予約"
        Me.btnLoadStop.UseVisualStyleBackColor = False
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Location = New System.Drawing.Point(26, 76)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(68, 12)
        Me.label5.TabIndex = 98
        Me.label5.Text = "Unload busy"
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(26, 50)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(74, 12)
        Me.label4.TabIndex = 97
        Me.label4.Text = "Process busy"
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(25, 23)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(57, 12)
        Me.label3.TabIndex = 96
        Me.label3.Text = "Load busy"
        '
        'lampUnload
        '
        Me.lampUnload.BackColor = System.Drawing.Color.Lime
        Me.lampUnload.Enabled = False
        Me.lampUnload.Location = New System.Drawing.Point(7, 75)
        Me.lampUnload.Name = "lampUnload"
        Me.lampUnload.Size = New System.Drawing.Size(13, 13)
        Me.lampUnload.TabIndex = 95
        Me.lampUnload.UseVisualStyleBackColor = False
        '
        'lampProc
        '
        Me.lampProc.BackColor = System.Drawing.Color.Lime
        Me.lampProc.Enabled = False
        Me.lampProc.Location = New System.Drawing.Point(7, 49)
        Me.lampProc.Name = "lampProc"
        Me.lampProc.Size = New System.Drawing.Size(13, 13)
        Me.lampProc.TabIndex = 94
        Me.lampProc.UseVisualStyleBackColor = False
        '
        'lampLoad
        '
        Me.lampLoad.BackColor = System.Drawing.Color.Lime
        Me.lampLoad.Enabled = False
        Me.lampLoad.Location = New System.Drawing.Point(7, 22)
        Me.lampLoad.Name = "lampLoad"
        Me.lampLoad.Size = New System.Drawing.Size(13, 13)
        Me.lampLoad.TabIndex = 93
        Me.lampLoad.UseVisualStyleBackColor = False
        '
        'btnWpStart
        '
        Me.btnWpStart.BackColor = System.Drawing.SystemColors.Control
        Me.btnWpStart.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnWpStart.Location = New System.Drawing.Point(106, 18)
        Me.btnWpStart.Name = "btnWpStart"
        Me.btnWpStart.Size = New System.Drawing.Size(96, 23)
        Me.btnWpStart.TabIndex = 90
        Me.btnWpStart.Text = "WP開始"
        Me.btnWpStart.UseVisualStyleBackColor = False
        '
        'btnDebug
        '
        Me.btnDebug.BackColor = System.Drawing.SystemColors.Control
        Me.btnDebug.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnDebug.Location = New System.Drawing.Point(227, 114)
        Me.btnDebug.Name = "btnDebug"
        Me.btnDebug.Size = New System.Drawing.Size(86, 23)
        Me.btnDebug.TabIndex = 97
        Me.btnDebug.Text = "ｸﾗｽ情報参照"
        Me.btnDebug.UseVisualStyleBackColor = False
        '
        'btnSubst
        '
        Me.btnSubst.BackColor = System.Drawing.SystemColors.Control
        Me.btnSubst.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSubst.Location = New System.Drawing.Point(106, 130)
        Me.btnSubst.Name = "btnSubst"
        Me.btnSubst.Size = New System.Drawing.Size(96, 23)
        Me.btnSubst.TabIndex = 99
        Me.btnSubst.Text = "Substrate情報"
        Me.btnSubst.UseVisualStyleBackColor = False
        '
        'btnSN
        '
        Me.btnSN.BackColor = System.Drawing.SystemColors.Control
        Me.btnSN.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSN.Location = New System.Drawing.Point(227, 138)
        Me.btnSN.Name = "btnSN"
        Me.btnSN.Size = New System.Drawing.Size(86, 23)
        Me.btnSN.TabIndex = 96
        Me.btnSN.Text = "製品情報"
        Me.btnSN.UseVisualStyleBackColor = False
        '
        'btnCar
        '
        Me.btnCar.BackColor = System.Drawing.SystemColors.Control
        Me.btnCar.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCar.Location = New System.Drawing.Point(4, 130)
        Me.btnCar.Name = "btnCar"
        Me.btnCar.Size = New System.Drawing.Size(96, 23)
        Me.btnCar.TabIndex = 95
        Me.btnCar.Text = "CARｷｬﾘｱ情報"
        Me.btnCar.UseVisualStyleBackColor = False
        '
        'btnRcp
        '
        Me.btnRcp.BackColor = System.Drawing.SystemColors.Control
        Me.btnRcp.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnRcp.Location = New System.Drawing.Point(208, 102)
        Me.btnRcp.Name = "btnRcp"
        Me.btnRcp.Size = New System.Drawing.Size(96, 23)
        Me.btnRcp.TabIndex = 94
        Me.btnRcp.Text = "RCPﾚｼﾋﾟ情報"
        Me.btnRcp.UseVisualStyleBackColor = False
        '
        'btnPp
        '
        Me.btnPp.BackColor = System.Drawing.SystemColors.Control
        Me.btnPp.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnPp.Location = New System.Drawing.Point(4, 102)
        Me.btnPp.Name = "btnPp"
        Me.btnPp.Size = New System.Drawing.Size(96, 23)
        Me.btnPp.TabIndex = 93
        Me.btnPp.Text = "PP情報(S7F3)"
        Me.btnPp.UseVisualStyleBackColor = False
        '
        'btnRp
        '
        Me.btnRp.BackColor = System.Drawing.SystemColors.Control
        Me.btnRp.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnRp.Location = New System.Drawing.Point(106, 73)
        Me.btnRp.Name = "btnRp"
        Me.btnRp.Size = New System.Drawing.Size(96, 23)
        Me.btnRp.TabIndex = 92
        Me.btnRp.Text = "RPﾚﾎﾟｰﾄ情報"
        Me.btnRp.UseVisualStyleBackColor = False
        '
        'label7
        '
        Me.label7.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label7.Location = New System.Drawing.Point(5, 103)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(98, 10)
        Me.label7.TabIndex = 100
        Me.label7.Text = "SECS-Ⅱ送信ﾓｰﾄﾞ"
        '
        'btnDv
        '
        Me.btnDv.BackColor = System.Drawing.SystemColors.Control
        Me.btnDv.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnDv.Location = New System.Drawing.Point(208, 18)
        Me.btnDv.Name = "btnDv"
        Me.btnDv.Size = New System.Drawing.Size(96, 23)
        Me.btnDv.TabIndex = 91
        Me.btnDv.Text = "DVデータ変数"
        Me.btnDv.UseVisualStyleBackColor = False
        '
        'btnSv
        '
        Me.btnSv.BackColor = System.Drawing.SystemColors.Control
        Me.btnSv.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSv.Location = New System.Drawing.Point(106, 18)
        Me.btnSv.Name = "btnSv"
        Me.btnSv.Size = New System.Drawing.Size(96, 23)
        Me.btnSv.TabIndex = 90
        Me.btnSv.Text = "SV状態変数"
        Me.btnSv.UseVisualStyleBackColor = False
        '
        'btnEc
        '
        Me.btnEc.BackColor = System.Drawing.SystemColors.Control
        Me.btnEc.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnEc.Location = New System.Drawing.Point(4, 18)
        Me.btnEc.Name = "btnEc"
        Me.btnEc.Size = New System.Drawing.Size(96, 23)
        Me.btnEc.TabIndex = 89
        Me.btnEc.Text = "EC装置定数"
        Me.btnEc.UseVisualStyleBackColor = False
        '
        'cbCeDisp
        '
        Me.cbCeDisp.Font = New System.Drawing.Font("ＭＳ 明朝", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cbCeDisp.Items.AddRange(New Object() {" 簡単", " 詳細(V)"})
        Me.cbCeDisp.Location = New System.Drawing.Point(10, 80)
        Me.cbCeDisp.Name = "cbCeDisp"
        Me.cbCeDisp.Size = New System.Drawing.Size(87, 20)
        Me.cbCeDisp.TabIndex = 94
        '
        'cbBlock
        '
        Me.cbBlock.Font = New System.Drawing.Font("ＭＳ 明朝", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cbBlock.Items.AddRange(New Object() {"非ﾌﾞﾛｯｸﾓｰﾄﾞ", "ﾌﾞﾛｯｸﾓｰﾄﾞ"})
        Me.cbBlock.Location = New System.Drawing.Point(7, 115)
        Me.cbBlock.Name = "cbBlock"
        Me.cbBlock.Size = New System.Drawing.Size(90, 20)
        Me.cbBlock.TabIndex = 99
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(29, 39)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(77, 12)
        Me.label2.TabIndex = 9
        Me.label2.Text = "GEM通信確立"
        '
        'lampGEMconnection
        '
        Me.lampGEMconnection.BackColor = System.Drawing.Color.Yellow
        Me.lampGEMconnection.Enabled = False
        Me.lampGEMconnection.Location = New System.Drawing.Point(10, 37)
        Me.lampGEMconnection.Name = "lampGEMconnection"
        Me.lampGEMconnection.Size = New System.Drawing.Size(13, 13)
        Me.lampGEMconnection.TabIndex = 8
        Me.lampGEMconnection.UseVisualStyleBackColor = False
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(28, 17)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(83, 12)
        Me.label1.TabIndex = 7
        Me.label1.Text = "HSMS selected"
        '
        'label9
        '
        Me.label9.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label9.Location = New System.Drawing.Point(8, 69)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(85, 10)
        Me.label9.TabIndex = 95
        Me.label9.Text = "CE内容表示形式"
        '
        'lampHSMS
        '
        Me.lampHSMS.BackColor = System.Drawing.Color.Lime
        Me.lampHSMS.Enabled = False
        Me.lampHSMS.Location = New System.Drawing.Point(10, 16)
        Me.lampHSMS.Name = "lampHSMS"
        Me.lampHSMS.Size = New System.Drawing.Size(13, 13)
        Me.lampHSMS.TabIndex = 6
        Me.lampHSMS.UseVisualStyleBackColor = False
        '
        'grbOperation
        '
        Me.grbOperation.Controls.Add(Me.btnFpp)
        Me.grbOperation.Controls.Add(Me.btnSpool)
        Me.grbOperation.Controls.Add(Me.btnSubst)
        Me.grbOperation.Controls.Add(Me.btnMsgSend)
        Me.grbOperation.Controls.Add(Me.btnPrj)
        Me.grbOperation.Controls.Add(Me.btnCj)
        Me.grbOperation.Controls.Add(Me.btnCar)
        Me.grbOperation.Controls.Add(Me.btnRcp)
        Me.grbOperation.Controls.Add(Me.btnPp)
        Me.grbOperation.Controls.Add(Me.btnRp)
        Me.grbOperation.Controls.Add(Me.btnDv)
        Me.grbOperation.Controls.Add(Me.btnSv)
        Me.grbOperation.Controls.Add(Me.btnEc)
        Me.grbOperation.Controls.Add(Me.btnLimit)
        Me.grbOperation.Controls.Add(Me.btnTrace)
        Me.grbOperation.Controls.Add(Me.btnV)
        Me.grbOperation.Controls.Add(Me.btnTermMsg)
        Me.grbOperation.Controls.Add(Me.btnAl)
        Me.grbOperation.Controls.Add(Me.btnCE)
        Me.grbOperation.Location = New System.Drawing.Point(3, 159)
        Me.grbOperation.Name = "grbOperation"
        Me.grbOperation.Size = New System.Drawing.Size(318, 216)
        Me.grbOperation.TabIndex = 93
        Me.grbOperation.TabStop = False
        Me.grbOperation.Text = "管理情報操作 / 関連ﾒｯｾｰｼﾞ送信"
        '
        'btnFpp
        '
        Me.btnFpp.BackColor = System.Drawing.SystemColors.Control
        Me.btnFpp.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnFpp.Location = New System.Drawing.Point(106, 99)
        Me.btnFpp.Name = "btnFpp"
        Me.btnFpp.Size = New System.Drawing.Size(96, 23)
        Me.btnFpp.TabIndex = 101
        Me.btnFpp.Text = "FPP情報"
        Me.btnFpp.UseVisualStyleBackColor = False
        '
        'btnLimit
        '
        Me.btnLimit.BackColor = System.Drawing.SystemColors.Control
        Me.btnLimit.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnLimit.Location = New System.Drawing.Point(208, 45)
        Me.btnLimit.Name = "btnLimit"
        Me.btnLimit.Size = New System.Drawing.Size(96, 23)
        Me.btnLimit.TabIndex = 88
        Me.btnLimit.Text = "変数ﾘﾐｯﾄ情報"
        Me.btnLimit.UseVisualStyleBackColor = False
        '
        'btnTrace
        '
        Me.btnTrace.BackColor = System.Drawing.SystemColors.Control
        Me.btnTrace.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnTrace.Location = New System.Drawing.Point(106, 45)
        Me.btnTrace.Name = "btnTrace"
        Me.btnTrace.Size = New System.Drawing.Size(96, 23)
        Me.btnTrace.TabIndex = 87
        Me.btnTrace.Text = "SVﾄﾚｰｽ情報"
        Me.btnTrace.UseVisualStyleBackColor = False
        '
        'btnV
        '
        Me.btnV.BackColor = System.Drawing.SystemColors.Control
        Me.btnV.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnV.Location = New System.Drawing.Point(4, 45)
        Me.btnV.Name = "btnV"
        Me.btnV.Size = New System.Drawing.Size(96, 23)
        Me.btnV.TabIndex = 86
        Me.btnV.Text = "V変数情報(全)"
        Me.btnV.UseVisualStyleBackColor = False
        '
        'btnTermMsg
        '
        Me.btnTermMsg.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnTermMsg.Location = New System.Drawing.Point(209, 129)
        Me.btnTermMsg.Name = "btnTermMsg"
        Me.btnTermMsg.Size = New System.Drawing.Size(95, 23)
        Me.btnTermMsg.TabIndex = 85
        Me.btnTermMsg.Text = "端末Msg"
        '
        'btnAl
        '
        Me.btnAl.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnAl.Location = New System.Drawing.Point(208, 73)
        Me.btnAl.Name = "btnAl"
        Me.btnAl.Size = New System.Drawing.Size(96, 23)
        Me.btnAl.TabIndex = 84
        Me.btnAl.Text = "ALｱﾗｰﾑ情報"
        '
        'btnCE
        '
        Me.btnCE.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCE.Location = New System.Drawing.Point(4, 73)
        Me.btnCE.Name = "btnCE"
        Me.btnCE.Size = New System.Drawing.Size(95, 23)
        Me.btnCE.TabIndex = 83
        Me.btnCE.Text = "CEｲﾍﾞﾝﾄ情報"
        '
        'btnStop
        '
        Me.btnStop.BackColor = System.Drawing.SystemColors.Control
        Me.btnStop.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnStop.Location = New System.Drawing.Point(134, 9)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(87, 23)
        Me.btnStop.TabIndex = 90
        Me.btnStop.Text = "ｴﾝｼﾞﾝ停止"
        Me.btnStop.UseVisualStyleBackColor = False
        '
        'grboxComm
        '
        Me.grboxComm.Controls.Add(Me.label2)
        Me.grboxComm.Controls.Add(Me.lampGEMconnection)
        Me.grboxComm.Controls.Add(Me.label1)
        Me.grboxComm.Controls.Add(Me.lampHSMS)
        Me.grboxComm.Location = New System.Drawing.Point(3, 5)
        Me.grboxComm.Name = "grboxComm"
        Me.grboxComm.Size = New System.Drawing.Size(125, 61)
        Me.grboxComm.TabIndex = 91
        Me.grboxComm.TabStop = False
        Me.grboxComm.Text = "通信接続状態"
        '
        'btnAck
        '
        Me.btnAck.BackColor = System.Drawing.SystemColors.Control
        Me.btnAck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnAck.Location = New System.Drawing.Point(227, 90)
        Me.btnAck.Name = "btnAck"
        Me.btnAck.Size = New System.Drawing.Size(86, 23)
        Me.btnAck.TabIndex = 92
        Me.btnAck.Text = "SxFyAck設定"
        Me.btnAck.UseVisualStyleBackColor = False
        '
        'btnFocusLog
        '
        Me.btnFocusLog.BackColor = System.Drawing.SystemColors.Control
        Me.btnFocusLog.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnFocusLog.Location = New System.Drawing.Point(113, 115)
        Me.btnFocusLog.Name = "btnFocusLog"
        Me.btnFocusLog.Size = New System.Drawing.Size(76, 22)
        Me.btnFocusLog.TabIndex = 103
        Me.btnFocusLog.Text = "Log前面"
        Me.btnFocusLog.UseVisualStyleBackColor = False
        '
        'label6
        '
        Me.label6.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label6.Location = New System.Drawing.Point(117, 69)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(57, 10)
        Me.label6.TabIndex = 102
        Me.label6.Text = "情報復旧"
        '
        'cbBkUp
        '
        Me.cbBkUp.Font = New System.Drawing.Font("ＭＳ 明朝", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cbBkUp.Items.AddRange(New Object() {"なし", "あり"})
        Me.cbBkUp.Location = New System.Drawing.Point(113, 80)
        Me.cbBkUp.Name = "cbBkUp"
        Me.cbBkUp.Size = New System.Drawing.Size(67, 20)
        Me.cbBkUp.TabIndex = 101
        '
        'btnDisable
        '
        Me.btnDisable.BackColor = System.Drawing.SystemColors.Control
        Me.btnDisable.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnDisable.Location = New System.Drawing.Point(134, 37)
        Me.btnDisable.Name = "btnDisable"
        Me.btnDisable.Size = New System.Drawing.Size(86, 23)
        Me.btnDisable.TabIndex = 105
        Me.btnDisable.Text = "通信Disable"
        Me.btnDisable.UseVisualStyleBackColor = False
        '
        'btnEnable
        '
        Me.btnEnable.BackColor = System.Drawing.SystemColors.Control
        Me.btnEnable.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnEnable.Location = New System.Drawing.Point(227, 37)
        Me.btnEnable.Name = "btnEnable"
        Me.btnEnable.Size = New System.Drawing.Size(86, 23)
        Me.btnEnable.TabIndex = 104
        Me.btnEnable.Text = "通信Enable"
        Me.btnEnable.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(227, 61)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(86, 23)
        Me.btnCancel.TabIndex = 106
        Me.btnCancel.Text = "Enable取止め"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnHSMSMon
        '
        Me.btnHSMSMon.BackColor = System.Drawing.SystemColors.Control
        Me.btnHSMSMon.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnHSMSMon.Location = New System.Drawing.Point(10, 486)
        Me.btnHSMSMon.Name = "btnHSMSMon"
        Me.btnHSMSMon.Size = New System.Drawing.Size(122, 23)
        Me.btnHSMSMon.TabIndex = 107
        Me.btnHSMSMon.Text = "HSMSﾛｸﾞﾓﾆﾀｰ起動"
        Me.btnHSMSMon.UseVisualStyleBackColor = False
        '
        'formMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 515)
        Me.Controls.Add(Me.btnHSMSMon)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnDisable)
        Me.Controls.Add(Me.btnEnable)
        Me.Controls.Add(Me.btnFocusLog)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.cbBkUp)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.grbScenario)
        Me.Controls.Add(Me.btnDebug)
        Me.Controls.Add(Me.btnSN)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.cbCeDisp)
        Me.Controls.Add(Me.cbBlock)
        Me.Controls.Add(Me.label9)
        Me.Controls.Add(Me.grbOperation)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.grboxComm)
        Me.Controls.Add(Me.btnAck)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "formMain"
        Me.Text = "DshEngClass - デモプログラム VB2008"
        Me.grbScenario.ResumeLayout(False)
        Me.grbScenario.PerformLayout()
        Me.grbOperation.ResumeLayout(False)
        Me.grboxComm.ResumeLayout(False)
        Me.grboxComm.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnSpool As System.Windows.Forms.Button
    Friend WithEvents btnMsgSend As System.Windows.Forms.Button
    Friend WithEvents btnPrj As System.Windows.Forms.Button
    Friend WithEvents btnMonitor As System.Windows.Forms.Button
    Friend WithEvents btnCj As System.Windows.Forms.Button
    Private WithEvents grbScenario As System.Windows.Forms.GroupBox
    Friend WithEvents btnState As System.Windows.Forms.Button
    Friend WithEvents btnWpStop As System.Windows.Forms.Button
    Friend WithEvents btnLoadStop As System.Windows.Forms.Button
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents lampUnload As System.Windows.Forms.Button
    Private WithEvents lampProc As System.Windows.Forms.Button
    Private WithEvents lampLoad As System.Windows.Forms.Button
    Friend WithEvents btnWpStart As System.Windows.Forms.Button
    Friend WithEvents btnDebug As System.Windows.Forms.Button
    Friend WithEvents btnSubst As System.Windows.Forms.Button
    Friend WithEvents btnSN As System.Windows.Forms.Button
    Friend WithEvents btnCar As System.Windows.Forms.Button
    Friend WithEvents btnRcp As System.Windows.Forms.Button
    Friend WithEvents btnPp As System.Windows.Forms.Button
    Friend WithEvents btnRp As System.Windows.Forms.Button
    Friend WithEvents label7 As System.Windows.Forms.Label
    Friend WithEvents btnDv As System.Windows.Forms.Button
    Friend WithEvents btnSv As System.Windows.Forms.Button
    Friend WithEvents btnEc As System.Windows.Forms.Button
    Friend WithEvents cbCeDisp As System.Windows.Forms.ComboBox
    Friend WithEvents cbBlock As System.Windows.Forms.ComboBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents lampGEMconnection As System.Windows.Forms.Button
    Private WithEvents timer_hsms As System.Windows.Forms.Timer
    Private WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents lampHSMS As System.Windows.Forms.Button
    Private WithEvents grbOperation As System.Windows.Forms.GroupBox
    Friend WithEvents btnLimit As System.Windows.Forms.Button
    Friend WithEvents btnTrace As System.Windows.Forms.Button
    Friend WithEvents btnV As System.Windows.Forms.Button
    Friend WithEvents btnTermMsg As System.Windows.Forms.Button
    Friend WithEvents btnAl As System.Windows.Forms.Button
    Friend WithEvents btnCE As System.Windows.Forms.Button
    Private WithEvents btnStop As System.Windows.Forms.Button
    Private WithEvents grboxComm As System.Windows.Forms.GroupBox
    Friend WithEvents btnAck As System.Windows.Forms.Button
    Friend WithEvents btnFpp As System.Windows.Forms.Button
    Friend WithEvents btnFocusLog As System.Windows.Forms.Button
    Friend WithEvents label6 As System.Windows.Forms.Label
    Friend WithEvents cbBkUp As System.Windows.Forms.ComboBox
    Friend WithEvents btnDisable As System.Windows.Forms.Button
    Friend WithEvents btnEnable As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHSMSMon As System.Windows.Forms.Button

End Class
