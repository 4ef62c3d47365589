''' <summary>The panel, through formMain's own buttons.</summary>
<TestFixture>
Public Class PanelTests
    <Test, Order(1)>
    Public Sub StartOpensLogWithBlackLampsAndRestoresBackup()
        ' The first read of Rig.main builds the whole rig, so this test, ordered first, sees
        ' formMain just after it opened, before any engine has run.
        Dim f As formMain = Rig.main
        Assert.IsTrue(Rig.ui(Function() f.fLog.Visible))
        For Each b As String In {"lampHSMS", "lampGEMconnection", "lampLoad", "lampProc", "lampUnload"}
            Assert.AreEqual(Drawing.Color.Black, Rig.lamp(b))
        Next
        ' Rig writes backup.txt as "1" before it creates formMain, so index 1 shows that the form
        ' read that file when it started.
        Assert.AreEqual(1, Rig.ui(Function() f.cbBkUp.SelectedIndex), "backup.txt holds 1")
        Assert.IsFalse(Rig.ui(Function() f.f_debug.Visible))
    End Sub

    <Test, Order(2)>
    Public Sub EngineStartRegistersAndLightsLamps()
        ' log_mark is the log's current text length, and log_since gives only the text appended
        ' after it, so lines left by earlier tests cannot satisfy these checks.
        Dim mark As Integer = Rig.log_mark()
        Rig.start_engine()
        Dim f As formMain = Rig.main
        StringAssert.Contains("* start_engine result is OK", Rig.log_since(mark))
        StringAssert.Contains(" * setup_eq_start() end", Rig.log_since(mark))
        ' start_engine only waits for GEM_comm_state = 1, so the HSMS lamp may still turn green
        ' afterwards and is polled for up to 5 s; the host's wait_until serves as a plain poller
        ' here.
        Assert.IsTrue(Rig.host.wait_until(Function() Rig.lamp("lampHSMS") = Drawing.Color.Lime, 5000))
        Assert.AreEqual(Drawing.Color.Lime, Rig.lamp("lampGEMconnection"))
        Assert.Greater(f.ceid_list.count, 2)
        Assert.Greater(f.alid_list.count, 1)
        Assert.IsFalse(Rig.ui(Function() f.btnStart.Enabled))
    End Sub

    <Test, Order(3)>
    Public Sub DisableCancelEnableFollowCallbacks()
        ' When the engine already runs, start_engine only waits for communication, so each test
        ' can run alone or after the others.
        Rig.start_engine()
        Dim f As formMain = Rig.main
        Rig.click(f.btnDisable)
        Assert.IsTrue(Rig.host.wait_until(Function() Rig.lamp("lampGEMconnection") = Drawing.Color.Black, 5000))
        Assert.IsTrue(Rig.ui(Function() f.btnEnable.Enabled AndAlso Not f.btnDisable.Enabled))
        ' The host denies S1F13, so the enable stays pending until it is cancelled.
        Rig.host.commack = 1
        Rig.click(f.btnEnable)
        ' The current received count is passed as the start index, so wait_for ignores any S1F13
        ' seen before this click.
        Assert.IsNotNull(Rig.host.wait_for(Function(m) m.s = 1 AndAlso m.f = 13, 5000, Rig.host.received.Count))
        Dim mark As Integer = Rig.log_mark()
        Rig.click(f.btnCancel)
        StringAssert.Contains("cancel() ei=0", Rig.log_since(mark))
        Assert.IsTrue(Rig.ui(Function() f.btnEnable.Enabled AndAlso Not f.btnCancel.Enabled))
        Rig.host.commack = 0
        Rig.click(f.btnEnable)
        ' This enable is answered with COMMACK 0, and start_engine waits for GEM_comm_state to
        ' reach 1 before the button states are polled.
        Rig.start_engine()
        Assert.IsTrue(Rig.host.wait_until(Function() Rig.ui(Function() f.btnDisable.Enabled AndAlso Not f.btnEnable.Enabled), 5000))
    End Sub

    <Test, Order(4)>
    Public Sub ProductInfoLogsSN()
        Rig.start_engine()
        Dim mark As Integer = Rig.log_mark()
        Rig.click(Rig.main.btnSN)
        StringAssert.Contains("SN : DSHENG4-DEMO-000001", Rig.log_since(mark))
    End Sub

    <Test, Order(5)>
    Public Sub LogToFrontRaisesLogOverTheDebugWindow()
        Dim f As formMain = Rig.main
        Rig.click(f.btnDebug)
        Rig.ui(Sub() f.f_debug.BringToFront())
        ' stacked_over queries the X server through libX11, so this test needs an X display. It
        ' compares where the two forms' top-level windows sit in the root's stacking order.
        Assert.IsTrue(Rig.stacked_over(f.f_debug, f.fLog), "debug window over the log")
        Rig.click(f.btnFocusLog)
        Assert.IsTrue(Rig.stacked_over(f.fLog, f.f_debug), "log over the debug window")
        Rig.ui(Sub() f.f_debug.Close())
    End Sub

    <Test, Order(6)>
    Public Sub LogMonitorStartsOnce()
        Dim dst As String = IO.Path.Combine(IO.Path.GetDirectoryName(Rig.work_dir), "logmon2")
        IO.Directory.CreateDirectory(dst)
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "logmon2", "logmon2.exe")
        IO.File.Copy(exe, IO.Path.Combine(dst, "logmon2.exe"), True)
        ' The ids of logmon2 processes that already run are kept, so that only the ones started by
        ' this test are killed at the end.
        Dim before As List(Of Integer) = Process.GetProcessesByName("logmon2").Select(Function(p) p.Id).ToList()
        Dim mark As Integer = Rig.log_mark()
        Rig.click(Rig.main.btnHSMSMon)
        StringAssert.Contains(" My Host Name = " & Net.Dns.GetHostName(), Rig.log_since(mark))
        StringAssert.Contains("logmon2.exeを起動しました", Rig.log_since(mark))
        ' The pause gives the started process time to appear before the second click, which must
        ' then find it running.
        Threading.Thread.Sleep(3000)
        Rig.click(Rig.main.btnHSMSMon)
        StringAssert.Contains("logmon2.exe は既に動作中です", Rig.log_since(mark))
        For Each p As Process In Process.GetProcessesByName("logmon2").Where(Function(q) Not before.Contains(q.Id))
            p.Kill()
        Next
    End Sub

    <Test, Order(7)>
    Public Sub BackupBringsBackWhatTheEngineHeld()
        Rig.start_engine()
        Dim f As formMain = Rig.main
        ' S1F15 requests off-line, and an OFLACK of 0 means it was accepted, so the state held
        ' before each stop is one the restore check can tell apart.
        Assert.AreEqual(0, Rig.host.send(1, 15, Nothing).body.Value())
        ' The engine is stopped and restarted first with backup index 1, then with 0. The SV read
        ' after each restart must differ between the two, showing whether the state held before
        ' the stop came back.
        For Each restore As Integer In {1, 0}
            Rig.click(Rig.ctl("btnStop"))
            Rig.ui(Sub() f.cbBkUp.SelectedIndex = restore)
            Rig.start_engine()
            Dim sv As New DshSV(8194UI)
            Assert.AreEqual(If(restore = 1, "0", "1"), DshLib.ptr_to_string(sv.value, sv.format), "control state with 情報復旧 " & restore)
        Next
    End Sub

    <Test, Order(8)>
    Public Sub EngineStopBlacksLamps()
        Rig.start_engine()
        Dim f As formMain = Rig.main
        Rig.click(Rig.ctl("btnStop"))
        Assert.IsFalse(f.engine_state)
        Assert.AreEqual(Drawing.Color.Black, Rig.lamp("lampGEMconnection"))
        ' Stopping the engine closes its socket, which ends HostLink's receive loop and clears
        ' selected; that change is polled for up to 5 s.
        Assert.IsTrue(Rig.host.wait_until(Function() Not Rig.host.selected, 5000), "connection closed")
        Assert.IsTrue(Rig.ui(Function() f.btnStart.Enabled AndAlso Not Rig.ctl("grbOperation").Enabled))
    End Sub

    <Test, Order(9)>
    Public Sub AckSettingIsUsedAndKept()
        Rig.start_engine()
        Dim f As formMain = Rig.main
        Rig.click(f.btnAck)
        ' The settings form is taken from Application.OpenForms on the UI thread, as the click
        ' gives no reference to it.
        Dim ack As formAckSet = Rig.ui(Function() Application.OpenForms.OfType(Of formAckSet)().First())
        Assert.AreEqual(26, Rig.ui(Function() ack.dgvAck.Rows.Count))
        Rig.ui(Sub()
                   ack.dgvAck.Rows(1).Cells(2).Value = "3"
                   ' Setting a cell's value in code does not end an edit, so CellEndEdit is raised
                   ' by hand for column 2, row 1.
                   ack.dgvAck_CellEndEdit(Nothing, New DataGridViewCellEventArgs(2, 1))
               End Sub)
        ' The S1F17 reply must now carry 3, the value just entered.
        Assert.AreEqual(3, Rig.host.send(1, 17, Nothing).body.Value())
        ' restore_ack_list reloads the settings, so reading 3 back shows that the edit was written
        ' out and not only held in memory.
        formAckSet.restore_ack_list()
        Assert.AreEqual(3, formAckSet.get_ack_data(1), "kept in ack_set.txt")
        ' Row 1 goes back to 0 so that later S1F17 answers are as before.
        Rig.ui(Sub() formAckSet.set_ack_data(1, 0))
        Rig.ui(Sub() ack.Close())
        Assert.IsTrue(Rig.ui(Function() f.btnAck.Enabled))
    End Sub

    <Test, Order(10)>
    Public Sub DebugWindowHidesInsteadOfClosing()
        Dim f As formMain = Rig.main
        Rig.click(f.btnDebug)
        Assert.IsTrue(Rig.ui(Function() f.f_debug.Visible AndAlso Not f.btnDebug.Enabled))
        Rig.ui(Sub() f.f_debug.Close())
        ' f_debug must survive Close undisposed, because later clicks on btnDebug and the close
        ' tests use the same instance.
        Assert.IsTrue(Rig.ui(Function() Not f.f_debug.Visible AndAlso Not f.f_debug.IsDisposed AndAlso f.btnDebug.Enabled))
    End Sub
End Class

''' <summary>Closing and the refusal of a second instance: they end the program's form, so they run last.</summary>
<TestFixture>
Public Class ZzCloseTests
    ''' <summary>
    ''' While the engine runs, Close must raise exactly one message box, which Rig's timer closes
    ''' and counts in boxes, and the form must stay open.
    ''' </summary>
    <Test, Order(1)>
    Public Sub CloseRefusedWhileEngineRunsThenKeepsBackup()
        Rig.start_engine()
        Dim f As formMain = Rig.main
        Dim before As Integer = Rig.boxes
        Rig.ui(Sub() f.Close())
        Assert.AreEqual(before + 1, Rig.boxes)
        Assert.IsFalse(Rig.ui(Function() f.IsDisposed))
        Rig.click(Rig.ctl("btnStop"))
        ' Index 0 differs from the "1" Rig wrote, so finding "0" in backup.txt shows the file was
        ' written on this close.
        Rig.ui(Sub() f.cbBkUp.SelectedIndex = 0)
        Rig.ui(Sub() f.Close())
        Assert.IsTrue(Rig.ui(Function() f.fLog.IsDisposed AndAlso f.f_debug.IsDisposed))
        Assert.AreEqual("0", IO.File.ReadAllText(IO.Path.Combine(Rig.work_dir, "backup.txt")))
    End Sub

    <Test, Order(2)>
    Public Sub SecondInstanceIsRefused()
        Dim before As Integer = Rig.boxes
        ' The second formMain is built and shown on the UI thread. It must raise one message box
        ' and come up with no log form and a disabled start button.
        Dim second As formMain = Rig.ui(Function()
                                             Dim s As New formMain
                                             s.Show()
                                             Return s
                                         End Function)
        Assert.AreEqual(before + 1, Rig.boxes)
        Assert.IsFalse(Rig.ui(Function() second.btnStart.Enabled))
        Assert.IsNull(second.fLog)
        Rig.ui(Sub() second.Close())
    End Sub
End Class
