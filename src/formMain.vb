' Main window that starts and stops a DshEngine engine, shows its HSMS and GEM link state as
' lamps, opens the tool forms, and runs the load, process and unload scenario workers. Start goes
' through start_engine: it builds the engine, reserves IDs in setup_eq_start, loads the ID lists,
' starts polling and requests enable. Stop undoes this and resets the lamps. The Shared callbacks
' here do not touch controls directly; they send numbered messages to h_main, and WndProc
' subtracts 3003 from the message number to pick a lamp or button. They reach the form through fm
' and h_main, which formMain_Load sets before the Start button can be used, and the chosen log
' restore index is kept in backup.txt between runs.
Imports DshEngClass

Public Class formMain

    Sub New()
        Me.components = Nothing
        InitializeComponent()
    End Sub

    ' ''EngineClass 呼び出し関連
    Public engine_state As Boolean = False
    ''' <summary>
    ''' Created anew on each Start click and disposed on Stop or on a failed start, so it is Nothing
    ''' until the first Start.
    ''' </summary>
    Public eng_class As DshEngine
    Public poll_class As New poll           ' polling スレッドクラスオブジェクト
    Public dsh_timer As dsh_class_timer

    ''' <summary>
    ''' Set in formMain_Load so the Shared callbacks, which have no instance, can write to this
    ''' form's log.
    ''' </summary>
    Public Shared fm As formMain  ' フォームオブジェクト
    ''' <summary>
    ''' Target of every SendMessage from this form and its callbacks; all lamp and button updates
    ''' routed through WndProc depend on it being set in formMain_Load.
    ''' </summary>
    Public Shared h_main As IntPtr          ' フォームハンドル 

    Public fLog As formLog = Nothing           ' Logフォーム
    Public f_debug As formDebug = Nothing
    ''' <summary>
    ''' Defaults to 1, matching the index formMain_Load gives cbCeDisp;
    ''' cbCeDisp_SelectedIndexChanged keeps it in step with the combo afterwards.
    ''' </summary>
    Public Shared disp_ce_mode As Integer = 1


    ''' <summary>
    ''' Set to 1 only when another instance holds the mutex; formMain_FormClosing then skips
    ''' teardown, because Load returned before the timer and log form were created.
    ''' </summary>
    Private Shared sys_err As Integer = 0
    Private Shared app_mutex As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' One delegate instance held in a Shared field, reused by start_engine and btnEnable_Click for
    ''' every enable request.
    ''' </summary>
    Private Shared cback_enable As New DshCallback.callback_enable(AddressOf callback_enable)

    Public Shared f_WpLoad As WpLoad = Nothing
    Public Shared f_WpProc As WpProc = Nothing
    Public Shared f_WpUnload As WpUnload = Nothing
    Public Shared f_monitor As formMonitor = Nothing    'ﾓﾆﾀｰ画面フォーム

    ''' <summary>
    ''' Written only by WndProc for message 3004: 1 when the enable callback reported success, 0
    ''' otherwise.
    ''' </summary>
    Public Shared GEM_comm_state As Integer             ' GEM通信確立アスキャンステータス
    ''' <summary>
    ''' Replaced by setup_eq_info_list on each engine start, so this initial list only exists until
    ''' the first Start.
    ''' </summary>
    Public ceid_list As New DshIdList(8, 0, 0)
    Public alid_list As New DshIdList(8, 0, 0)
    Public wp_info As New DshWpInfo

    Public BASE_DIR As String
    ''' <summary>
    ''' Matches the Win32 ERROR_ALREADY_EXISTS code compared against GetLastError in
    ''' check_multiple_app_start.
    ''' </summary>
    Private Const ERROR_ALREADY_EXISTS As Integer = 183
    ''' <summary>
    ''' The three BTN_ values travel as wParam of message 3017 and are decoded in WndProc to choose
    ''' which of the Enable, Cancel or Disable buttons to switch.
    ''' </summary>
    Private Const BTN_ENABLE As Integer = 0
    Private Const BTN_CANCEL As Integer = 1
    Private Const BTN_DISABLE As Integer = 2

    Private Sub formMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' False puts the form in the stopped layout: Start and Load Stop enabled, Stop and both
        ' operation groups disabled.
        btn_control(False)                  ' ボタンをセット

        BASE_DIR = Environment.CurrentDirectory

        ' Checked before any form or log is created, so a second instance leaves only a disabled
        ' Start button and closes without teardown.
        If Me.check_multiple_app_start() Then
            MessageBox.Show("DshEngine APP二重起動です。" + vbLf + _
                            "ｴﾝｼﾞﾝを起動できません。" + _
                            "終了させてください。")
            sys_err = 1
            Me.btnStart.Enabled = False
            Exit Sub
        End If

        formid.fm = Me
        fLog = New formLog
        Me.set_form_prop(fLog)
        fLog.Tag = 0
        fLog.Show()
        DshLog.init_log(fLog.Handle)
        Me.Top = fLog.Top
        ' Places this form to the right of the log form, at the same top edge.
        Me.Left = fLog.Width
        fm = Me
        h_main = Me.Handle
        Me.f_debug = New formDebug
        Me.set_form_prop(Me.f_debug)
        ' Shown then hidden so the debug form exists from the start; btnDebug_Click only has to
        ' make it visible.
        Me.f_debug.Show()
        Me.f_debug.Visible = False
        ' Setting SelectedIndex raises cbCeDisp_SelectedIndexChanged, which stores 1 into
        ' disp_ce_mode.
        Me.cbCeDisp.SelectedIndex = 1
        Me.send_mode = 0
        ' Raises cbBlock_SelectedIndexChanged, which writes the same 0 back into send_mode.
        Me.cbBlock.SelectedIndex = Me.send_mode
        'Log復旧コンボボックス初期化
        cbBkUp.SelectedIndex = Me.read_backup()

        '------ 初期化
        WinAPI.SendMessage(h_main, 3003, 0, 0)
        ' Each message with wParam 0 reaches WndProc: 3003 and 3004 turn the HSMS and GEM lamps
        ' black, and 3020 to 3022 turn the load, process and unload lamps black.
        WinAPI.SendMessage(h_main, 3004, 0, 0)
        WinAPI.SendMessage(h_main, 3020, 0, 0)
        WinAPI.SendMessage(h_main, 3021, 0, 0)
        WinAPI.SendMessage(h_main, 3022, 0, 0)

        ' Ack設定情報の保存
        formAckSet.restore_ack_list()
        ' The timer is stopped in formMain_FormClosing, which runs only when sys_err is 0, so it
        ' never touches a Nothing timer.
        Me.dsh_timer = New dsh_class_timer(64)


        ' The four scenario states start at -1; btnState_Click prints the first three.
        DshWpInfo.set_load_state(-1)
        DshWpInfo.set_proc_state(-1)
        DshWpInfo.set_unload_state(-1)
        DshWpInfo.set_monitor_state(-1)

    End Sub

    ''' <summary>
    ''' Gives a child form this form's icon, no maximize box and a fixed, non-resizable border; used
    ''' for every form this window opens.
    ''' </summary>
    Public Sub set_form_prop(ByVal f As Form)
        f.Icon = Me.Icon
        f.MaximizeBox = False
        f.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

    End Sub


#Region "単独二重起動チェック関連"
    Private Function check_multiple_app_start() As Boolean
        Dim str As String
        Dim ecode As Integer

        str = "DSHENG4_APP_MUTEX"
        ' The initial-owner flag is True and the handle stays in app_mutex for as long as the
        ' process runs.
        app_mutex = eng_lib.CreateMutex(IntPtr.Zero, True, str)
        ecode = eng_lib.GetLastError
        ' A named mutex that already exists means another instance created it first, so this start
        ' is refused.
        If ecode = ERROR_ALREADY_EXISTS Then
            Return True
        End If

        Return False

    End Function

    Private Sub close_app_mutex()
        eng_lib.CloseHandle(app_mutex)
        app_mutex = IntPtr.Zero
    End Sub
#End Region

    ' エディト・ボタン制御
    Private Sub btn_control(ByVal f As Boolean)
        ' True gives the running layout: Start and Load Stop disabled, Stop and the operation and
        ' scenario groups enabled.
        btnStart.Enabled = Not f
        btnStop.Enabled = f
        grbOperation.Enabled = f
        grbScenario.Enabled = f
        btnLoadStop.Enabled = Not f
    End Sub

    Private Sub formMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If sys_err <> 0 Then
            Exit Sub
        End If

        '------ ｴﾝｼﾞﾝ停止中？
        ' btnStart is disabled from the start click until the engine is stopped, so a disabled
        ' button means closing is refused.
        If Me.btnStart.Enabled = False Then
            ' Cancelling the close keeps the engine and its polling alive until Stop is used.
            e.Cancel = True
            MessageBox.Show("ｴﾝｼﾞﾝを停止してから終了してください。")
            Exit Sub
        End If

        ' Teardown order: timer first, then the log and debug forms, and last the backup file with
        ' the current cbBkUp index.
        dsh_timer.stop_timer()
        '------ Logフォームの終了
        fLog.Tag = 2
        fLog.Close()
        If f_debug Is Nothing = False Then
            formDebug.close_enable = True
            f_debug.Close()
        End If
        Me.save_backup()
    End Sub

    'Log出力
    Public Sub OutLog(ByVal str As String)
        ' A line feed is always appended, so callers that already end their text with vbLf produce
        ' an empty line after it.
        DshLog.log(str + vbLf)
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim ei As Integer

        ' Disabled at once so a second click cannot start another engine while this one is being
        ' set up.
        Me.btnStart.Enabled = False

        ei = Me.start_engine()
        If ei = 0 Then
            Me.OutLog("* start_engine result is OK")
        Else
            Me.OutLog("* start_engine result is NG")
        End If

        ' Only negative results abort and return to the stopped layout; a positive result is
        ' logged as NG but still leads to the running state.
        If ei < 0 Then
            Me.eng_class.Dispose()
            Me.btnStart.Enabled = True
            Exit Sub
        End If

        Me.btn_control(True)
        ' Started only after the engine has been started and its engine-side polling set up in
        ' start_engine.
        Me.poll_class.start_poll()

        engine_state = True

    End Sub
    '------------------------- 開始時依頼関連
    Private Function start_engine() As Integer
        ' Both configuration paths are rooted at the current drive.
        eng_class = New DshEngClass.DshEngine("\dsheng4\cnf\comm.def", "\dsheng4\cnf\equip.cnf")

        Dim err_code As Integer
        ' The log restore choice read from backup.txt at load, 0 or 1, is handed to the engine.
        Dim backUpCode As Integer = cbBkUp.SelectedIndex
        err_code = eng_class.start(backUpCode)
        ' A failed engine start returns before the ID reservations and the HSMS timer, leaving the
        ' caller to dispose the engine.
        If err_code <> 0 Then
            Return err_code
        End If

        err_code = Me.setup_eq_start()
        If err_code <> 0 Then
            Return err_code
        End If

        ' eq情報リスト作成
        Me.setup_eq_info_list()

        ' From here on timer_hsms_Tick refreshes the HSMS lamp twice a second.
        Me.timer_hsms.Interval = 500    '0.5秒
        Me.timer_hsms.Enabled = True
        eng_class.start_poll(poll.poll_event)

        ' Only Cancel is usable while the enable request is pending; callback_enable then sets all
        ' three buttons from its result.
        btnEnable.Enabled = False
        btnDisable.Enabled = False
        btnCancel.Enabled = True
        ' The value 111 arrives in the callback as upara, which callback_enable does not read.
        eng_class.enable(cback_enable, 111)
        Return 0
    End Function

    ''' <summary>
    ''' Runs when the enable request finishes. With end_status 0 it sends 3004 with wParam 1, so
    ''' WndProc makes the GEM lamp lime and sets GEM_comm_state to 1, then leaves only Disable
    ''' enabled; any other status turns the lamp black, sets the state to 0 and leaves only Enable
    ''' enabled.
    ''' </summary>
    Private Shared Function callback_enable(ByVal end_status As Integer, ByVal upara As UInteger) As Integer

        formMain.fm.OutLog("  ! enable callback() end_status = " + end_status.ToString() + vbLf)

        If end_status = 0 Then
            ' SendMessage runs WndProc on the thread that owns the form and waits for it, so the
            ' lamp and buttons have changed by the time this returns.
            WinAPI.SendMessage(h_main, 3004, 1, 0)
            WinAPI.SendMessage(h_main, 3017, BTN_ENABLE, 0)
            WinAPI.SendMessage(h_main, 3017, BTN_CANCEL, 0)
            WinAPI.SendMessage(h_main, 3017, BTN_DISABLE, 1)
        Else
            WinAPI.SendMessage(h_main, 3004, 0, 0)
            WinAPI.SendMessage(h_main, 3017, BTN_ENABLE, 1)
            WinAPI.SendMessage(h_main, 3017, BTN_CANCEL, 0)
            WinAPI.SendMessage(h_main, 3017, BTN_DISABLE, 0)
        End If
        Return 0

    End Function

    '     (*【説　　明】
    '			装置機構に関連したCEIDを設定する。
    '			(クラス使用の場合)
    '				eng_classをnewしてから使用すること。
    '  【入　　力】
    '			なし
    '  【出　　力】
    '			なし
    '  【戻 り 値】
    '			0 : 正常	    ei<0 : 異常
    
    Public Function setup_eq_start() As Integer
        ' Holds the result of the last reservation tried; it is also the return value.
        Dim ei As Integer
        Dim i As Integer
        Dim ev As SECS2_MsgReg

        Me.OutLog(" * setup_eq_start()")

        ' 装置固有トリガーイベント設定(= S6F11発生)

        ei = 0
        i = 0
        ' The While True runs once; it only gives the reservation chain an Exit While that jumps
        ' to the end at the first negative result.
        While True
            i = i + 1
            ' A positive result does not stop the chain and is overwritten by the next call, so
            ' only negatives cut it short.
            ei = Me.eng_class.set_reserved_ceid(0, 2)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ceid(1, 999)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ceid(2, 15862)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ecid(0, 1)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ecid(1, 2)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ecid(2, 512)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ecid(3, 513)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ecid(4, 4)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = Me.eng_class.set_reserved_ecid(5, 7)
            If ei < 0 Then
                Exit While
            End If

            i = i + 1
            ' SVID slot numbers 0 to 10 are each given once, with slot 10 reserved before 8 and 9.
            ei = eng_class.set_reserved_svid(0, 8192)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(1, 8193)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(2, 823)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(3, 8233)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(4, 8232)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(5, 824)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(6, 8234)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(7, 8250)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(10, 8251)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(8, 8252)
            If ei < 0 Then
                Exit While
            End If
            i = i + 1
            ei = eng_class.set_reserved_svid(9, 8253)
            Exit While
        End While
        Me.OutLog(" * setup_eq_start() end")

        ' Message registration through SECS2_MsgReg happens only when the last reservation
        ' returned 0; a negative result skips it and is passed back to start_engine.
        If ei = 0 Then
            ev = New SECS2_MsgReg
            ev.eng_class = eng_class
            ev.set_SECS2_msg()
        End If

        Return ei
    End Function
    
    ''' <summary>
    ''' Stops in the reverse order of starting: the polling thread first, then the engine, and
    ''' finally the engine object is disposed.
    ''' </summary>
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click

        poll_class.stop_poll()
        eng_class.stop()
        eng_class.Dispose()

        btnStart.Enabled = True
        btnStop.Enabled = False
        timer_hsms.Enabled = False

        '------ 初期化
        WinAPI.SendMessage(h_main, 3003, 0, 0)
        WinAPI.SendMessage(h_main, 3004, 0, 0)

        ' btnWpStart is disabled only while a scenario runs, so this stops the three workers only
        ' when they were started.
        If btnWpStart.Enabled = False Then
            f_WpLoad.stop_load()
            f_WpProc.stop_proc()
            f_WpUnload.stop_unload()
            btnWpStart.Enabled = True

        End If

        btn_control(False)
        engine_state = False

        ' The monitor state is not reset here, unlike at load.
        DshWpInfo.set_load_state(-1)
        DshWpInfo.set_proc_state(-1)
        DshWpInfo.set_unload_state(-1)

        ' Turns the load, process and unload lamps black through WndProc cases 17 to 19.
        WinAPI.SendMessage(h_main, 3020, 0, 0)
        WinAPI.SendMessage(h_main, 3021, 0, 0)
        WinAPI.SendMessage(h_main, 3022, 0, 0)

    End Sub

    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overloads Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim msg As Integer
        Dim enable As Boolean

        ' Maps the custom message numbers to small cases: 3003 is 0, 3004 is 1, 3013 is 10, 3017
        ' is 14 and 3020 to 3022 are 17 to 19. Other messages fall through to the base handler.
        msg = m.Msg - 3003

        Select Case msg

            Case 1
                If CInt(m.WParam) = 1 Then
                    Me.lampGEMconnection.BackColor = Color.Lime

                    ' The only place GEM_comm_state changes, driven by the enable and disable
                    ' callbacks.
                    GEM_comm_state = 1
                Else
                    Me.lampGEMconnection.BackColor = Color.Black
                    GEM_comm_state = 0
                End If


            ' The HSMS lamp is also repainted every 500 ms by timer_hsms_Tick while the engine
            ' runs, so a value set here lasts only until the next tick.
            Case 0
           
                If CInt(m.WParam) = 1 Then
                    Me.lampHSMS.BackColor = Color.Lime
                Else
                    Me.lampHSMS.BackColor = Color.Black
                End If


            Case 17
                ' Lamp colours for cases 17 to 19: wParam 0 is black, 1 is lime, and any other
                ' value is red.
                If CInt(m.WParam) = 0 Then
                    Me.lampLoad.BackColor = Color.Black
                ElseIf CInt(m.WParam) = 1 Then
                    Me.lampLoad.BackColor = Color.Lime
                Else
                    Me.lampLoad.BackColor = Color.Red
                End If

            Case 18
                If CInt(m.WParam) = 0 Then
                    Me.lampProc.BackColor = Color.Black
                ElseIf CInt(m.WParam) = 1 Then
                    Me.lampProc.BackColor = Color.Lime
                Else
                    Me.lampProc.BackColor = Color.Red
                End If

            Case 19
                If CInt(m.WParam) = 0 Then
                    Me.lampUnload.BackColor = Color.Black
                ElseIf CInt(m.WParam) = 1 Then
                    Me.lampUnload.BackColor = Color.Lime
                Else
                    Me.lampUnload.BackColor = Color.Red
                End If
         
            ' Ends a running scenario: stops the three workers and restores the scenario buttons,
            ' without sending the stop messages that btnWpStop_Click sends.
            Case 10
                Me.btnWpStart.Enabled = True
                Me.btnWpStop.Enabled = False
                Me.btnLoadStop.Enabled = False

                formMain.f_WpLoad.stop_load()
                formMain.f_WpProc.stop_proc()
                formMain.f_WpUnload.stop_unload()

            Case 14
                '------ ＡＰ復旧確認
                enable = True

                ' lParam 0 disables the button named by wParam and any other value enables it; a
                ' wParam outside 0 to 2 changes nothing.
                If CInt(m.LParam) = 0 Then
                    enable = False
                End If

                Select Case CInt(m.WParam)
                    Case BTN_ENABLE
                        Me.btnEnable.Enabled = enable

                    Case BTN_CANCEL
                        Me.btnCancel.Enabled = enable

                    Case BTN_DISABLE
                        Me.btnDisable.Enabled = enable

                End Select

        End Select
        ' Every message, including the custom ones handled above, still goes to the base window
        ' procedure.
        MyBase.WndProc(m)

    End Sub


    Private Sub timer_hsms_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timer_hsms.Tick
        Dim cn_state As Integer
        ' A selection state of 0 turns the lamp lime; any other value turns it black.
        cn_state = Me.eng_class.HSMS_selection_state
        If cn_state = 0 Then
            Me.lampHSMS.BackColor = Color.Lime

        Else
            Me.lampHSMS.BackColor = Color.Black
        End If


    End Sub

    '     (*
    '	【説　　明】
    '		設定ファイルから読み込んだＣＥＩＤのクラス、ＳＶＩＤを設定する
    '	【入　　力】
    '		なし
    '	【出　　力】
    '		なし
    '	【戻 り 値】
    '		なし */
    Private Sub setup_eq_info_list()

        ' Both lists are replaced on every start, so any reference taken earlier keeps pointing at
        ' the previous list object.
        Me.alid_list = New DshIdList(0, 0, 0)         '<<<<--- 0はalidファイル読み込み 
        Me.ceid_list = New DshIdList(0, 0, 0)         '<<<<--- 0はceidファイル読み込み

        setup_id_list.setup_ce_list(Me.ceid_list)    'CSV('\dsheng3\lib\data\ceid.csv　)40件
        setup_id_list.setup_al_list(Me.alid_list)    'CSV('\dsheng3\lib\data\alid.csv　)85件

    End Sub
    
    Private Sub btnAck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAck.Click
        Dim f As formAckSet

        f = New formAckSet
        Me.set_form_prop(f)
        f.Show()


        ' The Ack button stays disabled after opening the form, so only one Ack form is opened
        ' from here.
        Me.btnAck.Enabled = False
    End Sub

#Region "表示関連フォーム生成"

    Public Function get_s6f11_disp_mode() As Integer
        Return disp_ce_mode
    End Function


    Private Sub cbCeDisp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCeDisp.SelectedIndexChanged

        ' Keeps disp_ce_mode equal to the combo index; get_s6f11_disp_mode returns it.
        disp_ce_mode = cbCeDisp.SelectedIndex()

    End Sub

    Private Sub btnEc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEc.Click

        ' Each viewer button follows the same pattern: a new form goes into its private field,
        ' gets set_form_prop, and the button is disabled so a second copy cannot be opened from
        ' it.
        f_EC = New formEC
        Me.set_form_prop(f_EC)
        Me.btnEc.Enabled = False
        f_EC.Show()
    End Sub

    Private Sub btnSv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSv.Click
        f_SV = New formSV
        Me.set_form_prop(f_SV)
        Me.btnSv.Enabled = False
        f_SV.Show()
    End Sub

    Private Sub btnDv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDv.Click
        f_DV = New formDV
        Me.set_form_prop(f_DV)
        Me.btnDv.Enabled = False
        f_DV.Show()
    End Sub

    Private Sub btnV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnV.Click
        f_V = New formV
        Me.set_form_prop(f_V)
        Me.btnV.Enabled = False
        f_V.Show()
    End Sub

    Private Sub btnTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTrace.Click
        f_TRACE = New formTRACE
        Me.set_form_prop(f_TRACE)
        Me.btnTrace.Enabled = False
        f_TRACE.Show()
    End Sub
    Private Sub btnLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLimit.Click
        f_LIMIT = New formLIMIT
        Me.set_form_prop(f_LIMIT)
        Me.btnLimit.Enabled = False
        f_LIMIT.Show()
    End Sub

    Private Sub btnCE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCE.Click
        f_CE = New formCE
        Me.set_form_prop(f_CE)
        Me.btnCE.Enabled = False
        f_CE.Show()
    End Sub

    Private Sub btnRp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRp.Click
        f_RP = New formRP
        Me.set_form_prop(f_RP)
        Me.btnRp.Enabled = False
        f_RP.Show()
    End Sub

    Private Sub btnAlarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAl.Click
        f_AL = New formAL
        Me.set_form_prop(f_AL)
        Me.btnAl.Enabled = False
        f_AL.Show()

    End Sub

    Private Sub btnPp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPp.Click
        ' Same pattern for the recipe, message and job buttons below: the previous reference in
        ' the field is replaced by the new form.
        f_PP = New formPP

        Me.set_form_prop(f_PP)
        Me.btnPp.Enabled = False
        f_PP.Show()
    End Sub
    Private Sub btnFpp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFpp.Click
        f_FPP = New formFPP

        Me.set_form_prop(f_FPP)
        Me.btnFpp.Enabled = False
        f_FPP.Show()
    End Sub


    Private Sub btnRcp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRcp.Click
        f_RCP = New formRCP

        Me.set_form_prop(f_RCP)
        Me.btnRcp.Enabled = False
        f_RCP.Show()
    End Sub



    Private Sub btnTermMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTermMsg.Click
        f_S10F1 = New formS10F1

        Me.set_form_prop(f_S10F1)
        Me.btnTermMsg.Enabled = False
        f_S10F1.Show()
    End Sub

    Private Sub btnMsgSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMsgSend.Click
        f_SendReq = New formSendReq

        Me.set_form_prop(f_SendReq)
        Me.btnMsgSend.Enabled = False
        f_SendReq.Show()
    End Sub

    Private Sub btnCar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCar.Click
        f_CAR = New formCAR

        Me.set_form_prop(f_CAR)
        Me.btnCar.Enabled = False
        f_CAR.Show()
    End Sub

    Private Sub btnSubst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubst.Click
        f_SUBST = New formSUBST

        Me.set_form_prop(f_SUBST)
        Me.btnSubst.Enabled = False
        f_SUBST.Show()
    End Sub
    Private Sub btnCj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCj.Click
        f_CJ = New formCJ

        Me.set_form_prop(f_CJ)
        Me.btnCj.Enabled = False
        f_CJ.Show()
    End Sub

    Private Sub btnPrj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrj.Click
        f_PRJ = New formPRJ

        Me.set_form_prop(f_PRJ)
        Me.btnPrj.Enabled = False
        f_PRJ.Show()
    End Sub

    Private Sub btnSpool_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpool.Click
        f_SPOOL = New formSPOOL

        Me.set_form_prop(f_SPOOL)
        Me.btnSpool.Enabled = False
        f_SPOOL.Show()
    End Sub
#End Region

    ''' <summary>
    ''' Each field holds the last form opened by its button and is reassigned on every click.
    ''' </summary>
    Private f_EC As formEC
    Private f_SV As formSV
    Private f_DV As formDV
    Private f_V As formV
    Private f_TRACE As formTRACE
    Private f_LIMIT As formLIMIT
    Private f_CE As formCE
    Private f_RP As formRP
    Private f_AL As formAL
    Private f_PP As formPP
    Private f_FPP As formFPP
    Private f_RCP As formRCP

    Private f_S10F1 As formS10F1
    Private f_SendReq As formSendReq
    Private f_CAR As formCAR
    Private f_SUBST As formSUBST
    Private f_CJ As formCJ
    Private f_PRJ As formPRJ
    Private f_SPOOL As formSPOOL

#Region "デバック補助関連"

    Private Sub btnSN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSN.Click
        Dim str As String
        ' SN is read from the DshEngine type, so it works without a started engine.
        str = DshEngine.SN
        Me.OutLog("  SN : " + str + vbLf)

    End Sub

    Private Sub btnDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDebug.Click
        Me.btnDebug.Enabled = False
        ' The debug form already exists from load; this only shows it and disables the button.
        Me.f_debug.Visible = True

    End Sub


#End Region

#Region "シナリオ操作関連"

    ''' <summary>
    ''' Index chosen in cbBlock; set to 0 at load and read by other code through get_msg_send_mode.
    ''' </summary>
    Private send_mode As Integer = 0

    Private Sub btnWpStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWpStart.Click
        ' While btnWpStart is disabled the scenario counts as running; btnStop_Click and WndProc
        ' case 10 rely on that.
        Me.btnWpStart.Enabled = False
        Me.btnWpStop.Enabled = True
        Me.btnLoadStop.Enabled = True

        '------ 初期化
        WinAPI.SendMessage(h_main, 3020, 0, 0)
        WinAPI.SendMessage(h_main, 3021, 0, 0)
        WinAPI.SendMessage(h_main, 3022, 0, 0)

        ' Clears any end reservation left by an earlier Load Stop click, so the new run is not
        ' ended at once.
        DshWpInfo.reset_end_reservation()   '終了予約を解除


        ' The monitor must exist before init_control_access, which sends messages to its window
        ' handle.
        If formMain.f_monitor Is Nothing Then
            formMain.f_monitor = New formMonitor()
            Me.set_form_prop(formMain.f_monitor)

            formMain.f_monitor.Show()

        End If
        Me.btnMonitor.Enabled = False

        'モニター制御
        Me.init_control_access()

        ' Each worker is created anew and started before the start message is sent and the load
        ' worker's event is set.
        f_WpLoad = New WpLoad
        formMain.f_WpLoad.start_load()
       
        f_WpProc = New WpProc
        formMain.f_WpProc.start_proc()

        f_WpUnload = New WpUnload
        formMain.f_WpUnload.start_unload()


        ' 装置一斉立ち上げメッセージの送信
        System.Threading.Thread.Sleep(10)
        ' A short pause lets the new workers get going before the start message and the load
        ' trigger go out.
        DshWpInfo.send_wp_msg(1, 32768, 0, 0, IntPtr.Zero, IntPtr.Zero)
        f_WpLoad.trigEvent.Set()

    End Sub

    ''' <summary>
    ''' Sets the initial control mode and access mode to 1 in three places each: the shared
    ''' DshWpInfo values, the status variables written through one DshSV object, and the monitor
    ''' window through 3013 and 3014.
    ''' </summary>
    Private Sub init_control_access()
        Dim access_mode As Integer = 1

        '一斉立ち上げ状態の初期化---------------------
        DshWpInfo.set_control_mode(access_mode)                     'モニター変数の設定
        Dim sv As New DshEngClass.DshSV(8235)    'オフラインリモートの設定・送信
        sv.set_value(access_mode)
        WinAPI.SendMessage(f_monitor.Handle, 3013, access_mode, 0)

        '制御権状態の初期化---------------------
        access_mode = 1
        DshWpInfo.set_access_mode(access_mode)                  'モニター変数の設定
        ' The same DshSV object is pointed at each ID in turn with set_id before writing the
        ' value, and disposed once at the end.
        sv.set_id(8221)
        sv.set_value(access_mode)                               'Load LPACCESS
        sv.set_id(8222)
        sv.set_value(access_mode)                               'Unload LPACCESS
        WinAPI.SendMessage(f_monitor.Handle, 3014, access_mode, 0)
        sv.Dispose()

    End Sub

    Private Sub btnWpStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWpStop.Click

        formMain.f_WpLoad.stop_load()
        formMain.f_WpProc.stop_proc()
        formMain.f_WpUnload.stop_unload()

        ' After the workers stop, the same stop message is sent with first argument 1, 2 and 3.
        DshWpInfo.send_wp_msg(1, 65534, 0, 0, IntPtr.Zero, IntPtr.Zero)
        DshWpInfo.send_wp_msg(2, 65534, 0, 0, IntPtr.Zero, IntPtr.Zero)
        DshWpInfo.send_wp_msg(3, 65534, 0, 0, IntPtr.Zero, IntPtr.Zero)

        ' btnLoadStop is not touched here; it stays as it was until the next start or stop.
        btnWpStart.Enabled = True
        btnWpStop.Enabled = False
    End Sub

    Private Sub btnLoadStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadStop.Click
        ' Only reserves the end; btnWpStart_Click clears the reservation at the next scenario
        ' start.
        DshWpInfo.set_end_reservation()
        Me.btnLoadStop.Enabled = False
    End Sub

    Private Sub btnState_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnState.Click
        Me.OutLog("")
        Me.OutLog("***** WP state *********************")

        Me.OutLog("  load    state    : " + DshWpInfo.get_load_state().ToString)
        Me.OutLog("  process state    : " + DshWpInfo.get_proc_state().ToString)
        Me.OutLog("  unload state     : " + DshWpInfo.get_unload_state().ToString)
    End Sub

    Private Sub btnMonitor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMonitor.Click
        ' Always creates a new monitor and replaces the shared reference, whereas btnWpStart_Click
        ' reuses an existing one.
        f_monitor = New formMonitor
        f_monitor.Show()

        Me.set_form_prop(f_monitor)
        Me.btnMonitor.Enabled = False

    End Sub

    ''' <summary>
    ''' Returns the current cbBlock index, 0 until the user changes it.
    ''' </summary>
    Public Function get_msg_send_mode() As Integer
        Return Me.send_mode
    End Function

    Private Sub cbBlock_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBlock.SelectedIndexChanged
        Me.send_mode = Me.cbBlock.SelectedIndex

    End Sub

#End Region

#Region "管理情報操作関連"

    Private Sub btnEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnable.Click
        Dim ei As Integer


        ' The same Shared callback as in start_engine; its later result resets the three buttons
        ' through message 3017.
        ei = Me.eng_class.enable(cback_enable, 111UI)
        Me.OutLog("  enable() ei = " + ei.ToString + vbLf)
        ' A negative result leaves the buttons unchanged; any other result shows the pending
        ' layout with Disable and Cancel enabled.
        If ei < 0 Then
            Exit Sub
        End If

        Me.btnEnable.Enabled = False
        Me.btnDisable.Enabled = True
        Me.btnCancel.Enabled = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim ei As Integer


        ei = Me.eng_class.cancel()
        Me.OutLog("  enbale cancel() ei=" + ei.ToString + vbLf)
        ' Only an exact 0 restores the idle layout with only Enable usable.
        If ei <> 0 Then
            Exit Sub
        End If

        Me.btnEnable.Enabled = True
        Me.btnDisable.Enabled = False
        Me.btnCancel.Enabled = False
    End Sub

    Private Sub btnDisable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisable.Click
        Dim ei As Integer

        ei = Me.eng_class.disable(100, cback_disable, 0)
        Me.OutLog(" disable() ei=" + ei.ToString + vbLf)
        ' Cancel is disabled whatever the result; Enable and Disable change only on a 0 result.
        Me.btnCancel.Enabled = False
        If ei <> 0 Then
            Exit Sub
        End If

        Me.btnEnable.Enabled = True
        Me.btnDisable.Enabled = False
        
    End Sub

    Private Shared cback_disable As New DshEngClass.DshCallback.callback_disable(AddressOf callback_disable)
    ''' <summary>
    ''' Runs when the disable request finishes. A nonzero end_status changes nothing; 0 turns the
    ''' GEM lamp black, sets GEM_comm_state to 0 and leaves only Enable enabled.
    ''' </summary>
    Private Shared Function callback_disable(ByVal end_status As Integer, ByVal upara As UInteger) As Integer

        formMain.fm.OutLog("  ! disable callback() end_status = " + end_status.ToString() + vbLf)

        If end_status <> 0 Then
            Return 0
        End If
        WinAPI.SendMessage(h_main, 3004, 0, 0)
        WinAPI.SendMessage(h_main, 3017, BTN_ENABLE, 1)
        WinAPI.SendMessage(h_main, 3017, BTN_CANCEL, 0)
        WinAPI.SendMessage(h_main, 3017, BTN_DISABLE, 0)
        Return 0

    End Function

    Private Sub btnFocusLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFocusLog.Click
        ' Brings the log form to the front, then gives focus back to this form so typing still
        ' goes here.
        Me.fLog.Focus()
        Me.fLog.BringToFront()
        Me.Focus()
    End Sub

    Private strmW As System.IO.StreamWriter
    Private strmR As System.IO.StreamReader
    ''' <summary>
    ''' Relative path, so the file is read and written in the current directory at the time of each
    ''' call.
    ''' </summary>
    Private Const backup_file As String = "backup.txt"


    Private Sub save_backup() '終了時の復旧ファイル書込

        ' StreamWriter with only a path overwrites the file, so it always holds just the last
        ' index.
        strmW = New System.IO.StreamWriter(backup_file)
        Dim strText As String = cbBkUp.SelectedIndex.ToString
        strmW.Write(strText)
        strmW.Close()
    End Sub

    Private Function read_backup() As Integer '起動時の終了ファイル読込
        Dim RetValue As Integer = 0
        ' A missing file or an empty first line gives 0. For a numeric line any nonzero value
        ' gives 1, for example "2" gives 1; text that is not a number makes Convert.ToInt32 throw.
        If System.IO.File.Exists(backup_file) Then

            strmR = New System.IO.StreamReader(backup_file)
            Dim strText As String = strmR.ReadLine()

            If (strText Is Nothing) = False Then
                If Convert.ToInt32(strText) <> 0 Then
                    RetValue = 1
                End If
            End If
            strmR.Close()
        End If


        Return RetValue

    End Function

#End Region

#Region "LogMon2.exe実行部"
    ''' <summary>
    ''' Relative path; the process name checked below comes from it: GetFileName gives logmon2.exe
    ''' and GetFileNameWithoutExtension gives logmon2.
    ''' </summary>
    Const LogMonEXE As String = "..\logmon2\logmon2.exe"

    Private Sub btnHSMSMon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHSMSMon.Click

        Dim nw As New class_Network()
        Me.OutLog(" My Host Name = " + nw.host_name)
        Me.OutLog(" IP count     = " + nw.ip_count.ToString)
        Dim counter As Integer
        ' Logs every local address that class_Network found; only the first is used to start
        ' logmon2.
        For counter = 0 To nw.ip_count - 1
            Me.OutLog("    ip = " + nw.ip_list(counter))
        Next counter

        If nw.ip_count > 0 Then
            ' Starts logmon2 only when no process named logmon2 is running, so repeated clicks do
            ' not open more copies.
            If Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetFileName(LogMonEXE))).Length = 0 Then
                '第2引数に起動するＩＰアドレスを使用して、logmon2.exeを起動
                Process.Start(LogMonEXE, nw.ip_list(0))
                Me.OutLog(" ! logmon2.exeを起動しました。")
            Else
                Me.OutLog(" ! logmon2.exe は既に動作中です。")
            End If

        Else
            Me.OutLog(" ! LogMon2.exeを起動できませんでした。")
        End If

    End Sub
#End Region

    
End Class
