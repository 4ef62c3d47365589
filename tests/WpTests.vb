Imports NUnit.Framework
Imports DshEngClass

''' <summary>The WP scenario, Rig.host playing the host's part of each carrier.</summary>
<TestFixture>
Public Class WpTests
    ''' <summary>
    ''' Index into Rig.host.received from which the next ce search starts. start_wp and each ce move
    ''' it forward.
    ''' </summary>
    Private Shared n As Integer         ' host messages already looked at

    ''' <summary>Waits for the S6F11 of ceid that comes after the messages looked at.</summary>
    Private Shared Sub ce(ByVal ceid As Integer, Optional ByVal ms As Integer = 10000)
        ' Searches only from n on, so earlier events, even with the same ceid, never match again.
        Dim m = Rig.host.wait_for(Function(x) x.s = 6 AndAlso x.f = 11 AndAlso CInt(x.body(1).Value()) = ceid, ms, n)
        Assert.IsNotNull(m, "CE " & ceid)
        ' received is read under its own lock. n moves just past the match, which makes successive
        ' ce calls demand the events in that order.
        SyncLock Rig.host.received
            n = Rig.host.received.IndexOf(m) + 1
        End SyncLock
    End Sub

    ''' <summary>Sends a host primary and checks the first item of the reply.</summary>
    Private Shared Sub host(ByVal s As Integer, ByVal f As Integer, ByVal body As SecsItem, ByVal ack As Integer)
        Dim r = Rig.host.send(s, f, body)
        Assert.IsNotNull(r, "S" & s & "F" & (f + 1))
        Dim a = r.body
        ' The ack sits at the head of a trailing two-item list whose first item is not a list, as
        ' in S16F12, which carries the job id and then the ack with its errors. Otherwise, as in
        ' an S3F18 with an empty error list, it is the first item.
        If a.fmt = SecsItem.F_L Then
            ' the ack: in the trailing L,2 (ack, errors) or the first item
            a = If(a(a.Count - 1).Count = 2 AndAlso a(a.Count - 1)(0).fmt <> SecsItem.F_L, a(a.Count - 1)(0), a(0))
        End If
        Assert.AreEqual(ack, CInt(a.Value()), "ack of S" & s & "F" & (f + 1))
    End Sub

    Private Shared Function pwc(ByVal cid As String, ByVal ParamArray attrs() As SecsItem) As SecsItem
        ' The carrier action with no attributes, or with the pairs given.
        Return L(SecsItem.U4(1), SecsItem.A("ProceedWithCarrier"), SecsItem.A(cid), SecsItem.U1(1), L(attrs))
    End Function

    ''' <summary>The host's part of one carrier from its CarrierArrived to its CarrierUnloaded.</summary>
    Private Shared Sub carrier(ByVal cid As String, Optional ByVal arrived As Boolean = False)
        ' Skips the wait when the caller has already consumed this carrier's 3001.
        If Not arrived Then ce(3001)
        ' The first S3F17 has no attributes. The second carries the slot and content data, and
        ' only then does 3003 follow.
        host(3, 17, pwc(cid), 0)
        ce(3002)
        host(3, 17, pwc(cid, L(SecsItem.A("Capacity"), SecsItem.U1(2)),
                           L(SecsItem.A("ContentMap"), L(L(SecsItem.A("LOT1"), SecsItem.A(cid & ".1")), L(SecsItem.A("LOT1"), SecsItem.A(cid & ".2")))),
                           L(SecsItem.A("SlotMap"), L(SecsItem.U1(3), SecsItem.U1(3)))), 0)
        ce(3003)
        ' The process lamp must be Lime once 3003 has arrived.
        Assert.AreEqual(Drawing.Color.Lime, Rig.lamp("lampProc"), "process busy")
        host(15, 13, L(SecsItem.U4(1), SecsItem.Bool(False), SecsItem.A("RCP-" & cid), L(), SecsItem.A("body")), 0)
        ce(3004)
        host(16, 11, L(SecsItem.U4(1), SecsItem.A("PJ-" & cid), SecsItem.Bin(13), L(L(SecsItem.A(cid), L(SecsItem.U1(1), SecsItem.U1(2)))),
                       L(SecsItem.U1(1), SecsItem.A("RCP-" & cid), L()), SecsItem.Bool(True), L()), 1)
        ce(3005)
        host(14, 9, L(SecsItem.A("CJ-" & cid), SecsItem.A("ControlJob"),
                      L(L(SecsItem.A("ObjID"), SecsItem.A("CJ-" & cid)))), 0)
        ce(3006)
        ce(3007)
        ' While the control job runs, the process state reads 16 and the current job id is this
        ' carrier's.
        Assert.AreEqual(16, DshWpInfo.get_proc_state())
        Assert.AreEqual("CJ-" & cid, DshWpInfo.get_cjid())
        ' Deleting the control job leads to 3008, the last event of the carrier.
        host(14, 11, L(SecsItem.A("CJ-" & cid), L()), 0)
        ce(3008)
    End Sub

    Private Shared Sub start_wp()
        Rig.start_engine()
        ' Taken before the click, so that the first ce sees the events of this start.
        n = Rig.host.received.Count
        Rig.click(Rig.main.btnWpStart)
    End Sub

    ''' <summary>
    ''' The timer of the WP steps: a wait ends when its timer expired before the wait or was shorter
    ''' than a tick, and an expiry next to a stopped timer leaves the timer working.
    ''' </summary>
    <Test, Order(0)>
    Public Sub WpStepTimer_WaitsEndAndTheTimerKeepsTicking()
        Dim t As dsh_class_timer = Rig.main.dsh_timer
        ' Runs wait_event on a task and reports whether it returned within 3000 ms.
        Dim waited As Func(Of Integer, Boolean) = Function(tn) Threading.Tasks.Task.Run(Sub() t.wait_event(tn)).Wait(3000)
        Dim late As Integer = t.dsh_start_timer(20)
        ' The 20 ms timer has expired before the wait starts.
        Threading.Thread.Sleep(200)
        Assert.IsTrue(waited(late), "expired before the wait")
        Assert.IsTrue(waited(t.dsh_start_timer(0)), "shorter than a tick")
        Dim y As Integer = t.dsh_start_timer(50)
        ' A 10 ms timer is started and stopped at once, while y (50 ms) keeps running.
        t.dsh_stop_timer(t.dsh_start_timer(10))
        Assert.IsTrue(waited(y), "expiry next to a stopped timer")
        ' A new timer must still end, showing that ticking goes on.
        Assert.IsTrue(waited(t.dsh_start_timer(10)), "ticking after that expiry")
    End Sub

    <Test, Order(1)>
    Public Sub WpStartRunsACarrierThroughLoadProcessUnload()
        start_wp()
        Assert.IsTrue(Rig.ui(Function() formMain.f_monitor IsNot Nothing AndAlso formMain.f_monitor.Visible), "monitor open")
        ' Each of the three DshV items must read 1 after the start.
        For Each id In {8235, &H201D, &H201E}
            Assert.AreEqual(1, CInt(DshV.item_of(CUInt(id)).Value()), "SV " & id)
        Next
        ce(3001)
        Assert.AreEqual(4, DshWpInfo.get_load_state())
        Assert.AreEqual(Drawing.Color.Lime, Rig.lamp("lampLoad"))
        ' The 3001 was consumed just above, so carrier is told not to wait for it again.
        carrier("CAR1", True)
        ' the next carrier is loaded
        Dim mark As Integer = Rig.log_mark()
        ' The start of the next carrier's load is shown by a second 3001 and its send line in the
        ' log.
        ce(3001)
        Assert.IsTrue(Rig.wait_log("WP1 CE 3001 send() ei=0", mark))
    End Sub

    <Test, Order(2)>
    Public Sub StateLogsTheThreeWorkerStates()
        ' Order(2) runs after the WP started in Order(1), while the first load is still in state 4
        ' and the other two workers are in state 0.
        Dim mark As Integer = Rig.log_mark()
        Rig.click(Rig.main.btnState)
        Dim s As String = Rig.log_since(mark)
        StringAssert.Contains("load    state    : 4", s)
        StringAssert.Contains("process state    : 0", s)
        StringAssert.Contains("unload state     : 0", s)
    End Sub

    <Test, Order(3)>
    Public Sub MonitorShowsModesStatesAndFollowsS1F15S1F17()
        Dim m As formMonitor = formMain.f_monitor
        Dim txt As Func(Of String) = Function() Rig.ui(Function() m.lblControl.Text + "|" + m.lblAccess.Text + "|" + m.lblLoad.Text)
        ' Polls the three labels until they match, since the monitor updates them on its own.
        Assert.IsTrue(Rig.host.wait_until(Function() txt() = "Control mode : ONLINE (1)|Access mode  : AUTO (1)|load    state : 4", 3000), txt())
        host(1, 15, Nothing, 0)
        StringAssert.StartsWith("Control mode : OFFLINE (0)", txt())
        host(1, 17, Nothing, 0)
        StringAssert.StartsWith("Control mode : ONLINE (1)", txt())
        ' Closing the monitor clears DshWpInfo.wp_monitor and enables btnMonitor again. Reopening
        ' it shows the same access mode.
        Rig.ui(Sub() m.Close())
        Assert.IsNull(DshWpInfo.wp_monitor)
        Assert.IsTrue(Rig.ui(Function() Rig.main.btnMonitor.Enabled))
        Rig.click(Rig.main.btnMonitor)
        StringAssert.Contains("AUTO (1)", Rig.ui(Function() formMain.f_monitor.lblAccess.Text))
    End Sub

    <Test, Order(4)>
    Public Sub WpStopStopsTheWorkers()
        Dim f As formMain = Rig.main
        Rig.click(f.btnWpStop)
        ' All three states must read -1 within 3000 ms of the stop.
        Assert.IsTrue(Rig.host.wait_until(Function() DshWpInfo.get_load_state() = -1 AndAlso DshWpInfo.get_proc_state() = -1 AndAlso DshWpInfo.get_unload_state() = -1, 3000))
        Assert.AreEqual(Drawing.Color.Black, Rig.lamp("lampLoad"))
        Assert.IsTrue(Rig.ui(Function() f.btnWpStart.Enabled AndAlso Not f.btnWpStop.Enabled))
    End Sub

    <Test, Order(5)>
    Public Sub EndReservationEndsAfterTheLastCarrier()
        Dim f As formMain = Rig.main
        start_wp()
        carrier("CAR2")
        ce(3001)
        ' Pressed after the next carrier's 3001, so CAR3 still runs to its end and no carrier
        ' follows it.
        Rig.click(f.btnLoadStop)
        carrier("CAR3", True)
        ' The WP must end by itself, enabling Start and disabling Stop.
        Assert.IsTrue(Rig.host.wait_until(Function() Rig.ui(Function() f.btnWpStart.Enabled AndAlso Not f.btnWpStop.Enabled), 3000), "3013")
        Assert.IsTrue(Rig.host.wait_until(Function() DshWpInfo.get_load_state() = -1 AndAlso DshWpInfo.get_unload_state() = -1, 3000))
        ' Waits 1500 ms first; then no S6F11 at all may come after the last event consumed.
        Threading.Thread.Sleep(1500)
        Assert.IsNull(Rig.host.wait_for(Function(x) x.s = 6 AndAlso x.f = 11, 100, n), "no new carrier")
    End Sub
End Class
