''' <summary>The information windows of grbOperation and the debug window's content.</summary>
<TestFixture>
Public Class WindowsTests
    ''' <summary>Clicks the window's button with the engine started; the window shows more than one entry.</summary>
    Private Shared Function open(Of T As formDgv)(ByVal b As Button) As T
        ' Rig.ui runs the lambda on the UI thread. The window is the first open form of type T.
        Rig.start_engine()
        Rig.click(b)
        Dim f As T = Rig.ui(Function() Application.OpenForms.OfType(Of T)().First())
        ' The button stays disabled while its window is open; close checks that it is enabled
        ' again.
        Assert.IsFalse(Rig.ui(Function() b.Enabled))
        ' The terminal-message window is the one form exempt from the row-count check.
        If GetType(T) IsNot GetType(formS10F1) Then Assert.Greater(Rig.ui(Function() f.dgv.Rows.Count), 1)
        Return f
    End Function

    ''' <summary>Chooses the row whose key column holds key (0: keep the current row) and clicks btn; waits for text in the log.</summary>
    Private Shared Function press(ByVal f As formDgv, ByVal btn As Button, ByVal key As String, ByVal text As String) As String
        Dim mark As Integer = Rig.log_mark()
        Rig.ui(Sub()
                   ' The key sits in column 2 when column 1's header text is "名前", otherwise in
                   ' column 1. First throws when no row holds the key, which fails the test.
                   If key <> "" Then f.dgv.CurrentCell = f.dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(If(f.dgv.Columns(1).HeaderText = "名前", 2, 1)).Value) = key).Cells(0)
                   btn.PerformClick()
               End Sub)
        Assert.IsTrue(Rig.wait_log(text, mark), text)
        ' Returns the log written since the press, so callers can check further lines.
        Return Rig.log_since(mark)
    End Function

    ''' <summary>Closes the window; formMain's button comes back.</summary>
    Private Shared Sub close(ByVal f As Form, ByVal b As Button)
        Rig.ui(Sub() f.Close())
        Assert.IsTrue(Rig.ui(Function() b.Enabled))
    End Sub

    Private Shared Sub log_window(Of T As formDgv)(ByVal b As Button, ByVal key As String, ByVal text As String)
        Dim f As T = open(Of T)(b)
        press(f, f.btnLog, key, text)
        ' After the refresh, the grid must still show more than one row.
        Rig.click(f.btnRefresh)
        Assert.Greater(Rig.ui(Function() f.dgv.Rows.Count), 1)
        close(f, b)
    End Sub

    ''' <summary>The host stand-in sends SxFy with each body (SML) first, so that the store window has entries.</summary>
    Private Shared Sub store_window(Of T As formDgv)(ByVal b As Button, ByVal key As String, ByVal text As String, ByVal s As Integer, ByVal f As Integer, ByVal ParamArray smls() As String)
        Rig.start_engine()
        For Each sml As String In smls
            ' Each reply must be the secondary (for example, S7F3 answered by S7F4) before the
            ' window opens, so the store already holds the sent entries.
            Assert.AreEqual(f + 1, Rig.host.send(s, f, SecsItem.ParseSml(sml, 0)).f)
        Next
        log_window(Of T)(b, key, text)
    End Sub

    ''' <summary>
    ''' Carrier-proceed SML with two content entries for LOT1, whose ids are given by w1 and w2.
    ''' </summary>
    Private Shared Function car(ByVal id As String, ByVal w1 As String, ByVal w2 As String) As String
        Return "<L <U4 1> <A ProceedWithCarrier> <A " & id & "> <U1 1> <L <L <A Capacity> <U1 2>> <L <A ContentMap> <L <L <A LOT1> <A " & w1 & _
            ">> <L <A LOT1> <A " & w2 & ">>>> <L <A SlotMap> <L <U1 3> <U1 3>>>>>"
    End Function

    Private Shared Sub send_mode(ByVal m As Integer)
        ' At index 1, a send waits for the reply, and at index 0 it does not, as
        ' BlockModeSendReturnsAfterTheReply measures.
        Rig.ui(Sub() Rig.main.cbBlock.SelectedIndex = m)
    End Sub

    <Test>
    Public Sub CeDisplayModeChoosesReportsOrNot()
        Dim f As formCE = open(Of formCE)(Rig.main.btnCE)
        ' Index 0 of cbCeDisp leaves report lines out of the log, and index 1 logs the report
        ' values.
        Rig.ui(Sub() Rig.main.cbCeDisp.SelectedIndex = 0)
        Dim mark As Integer = Rig.log_mark()
        press(f, f.btnSend, "3006", "ceid      = 3006  ProcessStarted")
        Assert.IsTrue(Rig.wait_log("S6F12 reply st = 0", mark))
        ' The whole log since the press is searched, so no report line may appear anywhere in it.
        StringAssert.DoesNotContain("rp count", Rig.log_since(mark))
        Rig.ui(Sub() Rig.main.cbCeDisp.SelectedIndex = 1)
        press(f, f.btnSend, "3006", "vid =9002  ProcessTemperature")
        close(f, Rig.main.btnCE)
    End Sub

    <Test>
    Public Sub BlockModeSendReturnsAfterTheReply()
        Dim f As formCE = open(Of formCE)(Rig.main.btnCE)
        Dim n As Integer = Rig.host.received.Count
        ' Delays every reply by 1500 ms, so a blocking send must take at least that long and a
        ' non-blocking one less.
        Rig.host.reply_delay_ms = 1500
        Try
            For Each m As Integer In {1, 0}
                send_mode(m)
                Dim mark As Integer = Rig.log_mark()
                Dim sw As Stopwatch = Stopwatch.StartNew()
                press(f, f.btnSend, "999", "S6F11 send ei = 0")
                ' For example, with m = 1 the press must take 1500 ms or more, and with m = 0
                ' under 1500 ms.
                Assert.AreEqual(m = 1, sw.ElapsedMilliseconds >= 1500, CStr(Rig.ui(Function() Rig.main.cbBlock.Text)) & " took " & sw.ElapsedMilliseconds & " ms")
                Assert.IsTrue(Rig.wait_log("S6F12 reply st = 0", mark))
            Next
        Finally
            ' Reset in Finally, so that a failed assert does not slow the replies of later tests.
            Rig.host.reply_delay_ms = 0
        End Try
        Dim ids = Rig.host.received.Skip(n).Where(Function(x) x.s = 6 AndAlso x.f = 11).Select(Function(x) CLng(x.body(0).Value())).ToList()
        ' The two sends of this test must carry two different first items.
        Assert.AreEqual(2, ids.Distinct().Count(), "each S6F11 carries its own DATAID")
        close(f, Rig.main.btnCE)
    End Sub

    <Test>
    Public Sub DebugLogsEveryObjectOfTheChosenClass()
        Dim f As formMain = Rig.main
        Rig.start_engine()
        Rig.click(f.btnDebug)
        Dim mark As Integer = Rig.log_mark()
        Rig.ui(Sub()
                   ' Choosing the class and clicking happen in one UI call.
                   f.f_debug.cbClass.SelectedItem = "DshReport"
                   f.f_debug.btnLogAll.PerformClick()
               End Sub)
        Assert.IsTrue(Rig.wait_log("rpid      = 104  ProcessReport", mark))
        ' The log line names the class and the count of objects.
        StringAssert.Contains("DshReport : 5 objects", Rig.log_since(mark))
        Rig.ui(Sub() f.f_debug.Close())
    End Sub

    <Test>
    Public Sub EcGridRereadsValues()
        Dim f As formEC = open(Of formEC)(Rig.main.btnEc)
        Assert.AreEqual("EC - 装置定数一覧表", Rig.ui(Function() f.Text))
        ' Changes the value outside the window. The grid shows it only after btnRefresh, in row 3,
        ' column 4.
        Dim ec As New DshEC(7)
        ec.set_value(250)
        Rig.click(f.btnRefresh)
        Assert.AreEqual("250", Rig.ui(Function() CStr(f.dgv.Rows(3).Cells(4).Value)))
        press(f, f.btnLog, "7", "vid =7  MaxSpoolTransmit")
        close(f, Rig.main.btnEc)
    End Sub

    <Test>
    Public Sub SvWindow()
        log_window(Of formSV)(Rig.main.btnSv, "8194", "vid =8194  ControlState")
    End Sub

    <Test>
    Public Sub DvWindow()
        log_window(Of formDV)(Rig.main.btnDv, "9002", "v value= 25.5")
    End Sub

    <Test>
    Public Sub VWindow()
        log_window(Of formV)(Rig.main.btnV, "512", "v value= EQDEMO")
    End Sub

    <Test>
    Public Sub CeSendsS6F11NonBlock()
        ' Non-blocking mode is chosen before the window opens.
        send_mode(0)
        Dim f As formCE = open(Of formCE)(Rig.main.btnCE)
        Dim n As Integer = Rig.host.received.Count
        press(f, f.btnSend, "999", "S6F12 reply st = 0")
        Dim m As HostMsg = Rig.host.wait_for(Function(x) x.s = 6 AndAlso x.f = 11, 5000, n)
        ' body(1) carries 999, the key chosen in the grid, and the first item nested in body(2) is
        ' 102.
        Assert.AreEqual(999L, CLng(m.body(1).Value()))
        Assert.AreEqual(102L, CLng(m.body(2)(0)(0).Value()))
        press(f, f.btnLog, "2", "rpid = 100  ControlReport")
        close(f, Rig.main.btnCE)
    End Sub

    <Test>
    Public Sub RpWindow()
        log_window(Of formRP)(Rig.main.btnRp, "101", "vid =8211  CarrierUsage")
    End Sub

    <Test>
    Public Sub AlSetsAndClearsBlock()
        ' Blocking mode, so the S5F2 line is in the log before press returns.
        send_mode(1)
        Dim f As formAL = open(Of formAL)(Rig.main.btnAl)
        Dim n As Integer = Rig.host.received.Count
        ' 0x86 is 134, the first item the host receives in S5F1, with 2 and the text after it.
        StringAssert.Contains("alcd = 0x86", press(f, f.btnSend, "2", "S5F2 reply st = 0"))
        Dim m As HostMsg = Rig.host.wait_for(Function(x) x.s = 5 AndAlso x.f = 1, 5000, n)
        Assert.AreEqual("134 2 Vacuum low", m.body(0).ToString() & " " & m.body(1).ToString() & " " & m.body(2).ToString())
        ' After the set, row 1, column 4 of the grid shows ON.
        Assert.AreEqual("ON", Rig.ui(Function() CStr(f.dgv.Rows(1).Cells(4).Value)))
        n = Rig.host.received.Count
        ' btnSend2 sends 0x06 (6) for the same row.
        press(f, f.btnSend2, "2", "alcd = 0x06")
        Assert.AreEqual(6L, CLng(Rig.host.wait_for(Function(x) x.s = 5 AndAlso x.f = 1, 5000, n).body(0).Value()))
        ' Restores non-blocking mode for the later tests.
        send_mode(0)
        close(f, Rig.main.btnAl)
    End Sub

    <Test>
    Public Sub TerminalMessageSendsS10F1()
        Dim f As formS10F1 = open(Of formS10F1)(Rig.main.btnTermMsg)
        Dim n As Integer = Rig.host.received.Count
        Rig.ui(Sub() f.txtText.Text = "hello host")
        press(f, f.btnSend, "", "S10F2 reply st = 0")
        Dim m As HostMsg = Rig.host.wait_for(Function(x) x.s = 10 AndAlso x.f = 1, 5000, n)
        Assert.AreEqual("hello host", m.body(1).Str())
        close(f, Rig.main.btnTermMsg)
    End Sub

    <Test>
    Public Sub SendReqSendsTheChosenPrimary()
        Dim f As formSendReq = open(Of formSendReq)(Rig.main.btnMsgSend)
        For Each k As String In {"S1F1", "S1F13", "S2F17"}
            Dim n As Integer = Rig.host.received.Count
            ' The expected log line names the secondary. For example, "S1F13" gives "S1F14 reply
            ' st = 0".
            press(f, f.btnSend, k, k.Split("F"c)(0) & "F" & (CInt(k.Split("F"c)(1)) + 1).ToString & " reply st = 0")
            ' The received message is matched by its S and F written the same way as the key.
            Assert.IsNotNull(Rig.host.wait_for(Function(x) "S" & x.s & "F" & x.f = k, 5000, n))
        Next
        close(f, Rig.main.btnMsgSend)
    End Sub

    <Test>
    Public Sub TraceWindow()
        ' Two traces are stored; the window's log is checked for trace 92 and its second id.
        store_window(Of formTRACE)(Rig.main.btnTrace, "92", "1. svid = 8235  OnlineRemoteMode", 2, 23, _
            "<L <U4 91> <A 000100> <U4 1> <U4 1> <L <U4 8192>>>", "<L <U4 92> <A 000100> <U4 1> <U4 1> <L <U4 8194> <U4 8235>>>")
    End Sub

    <Test>
    Public Sub LimitWindow()
        ' Two limit entries, 9001 and 9003, with different value formats. The log is checked for
        ' 9003.
        store_window(Of formLIMIT)(Rig.main.btnLimit, "9003", "vid            = 9003  WaferCount", 2, 45, _
            "<L <U4 1> <L <L <U4 9001> <L <L <B 1> <U4 100> <U4 10>>>> <L <U4 9003> <L <L <B 1> <U2 50> <U2 5>>>>>>")
    End Sub

    <Test>
    Public Sub PpWindow()
        ' Two programs are stored, and PP-W2's row logs its body.
        store_window(Of formPP)(Rig.main.btnPp, "PP-W2", "ppbody = BODY-W2", 7, 3, "<L <A PP-W1> <A BODY-W1>>", "<L <A PP-W2> <A BODY-W2>>")
    End Sub

    <Test>
    Public Sub FppWindow()
        ' The first program has no command codes, and the second has one code with the parameter
        ' y.
        store_window(Of formFPP)(Rig.main.btnFpp, "FPP-W2", "1. ppara = y", 7, 23, "<L <A FPP-W1> <A EQ> <A 1.0> <L>>", _
            "<L <A FPP-W2> <A EQ> <A 1.0> <L <L <U2 7> <L <U4 5> <A y>>>>>")
    End Sub

    <Test>
    Public Sub RcpWindow()
        store_window(Of formRCP)(Rig.main.btnRcp, "RCP-W2", "rcpbody    = RB-W2", 15, 13, _
            "<L <U4 1> <BOOLEAN 0> <A RCP-W1> <L> <A RB-W1>>", "<L <U4 2> <BOOLEAN 0> <A RCP-W2> <L> <A RB-W2>>")
    End Sub

    <Test>
    Public Sub CarWindow()
        ' Each carrier brings two content entries, so the window lists CAR-W1 and CAR-W2 with
        ' their wafer ids.
        store_window(Of formCAR)(Rig.main.btnCar, "CAR-W2", "substid     = W-W4", 3, 17, car("CAR-W1", "W-W1", "W-W2"), car("CAR-W2", "W-W3", "W-W4"))
    End Sub

    <Test>
    Public Sub SubstWindow()
        ' The substrate window picks W-W6, which the carrier sent here created.
        store_window(Of formSUBST)(Rig.main.btnSubst, "W-W6", "id         = W-W6", 3, 17, car("CAR-W3", "W-W5", "W-W6"))
    End Sub

    <Test>
    Public Sub CjWindow()
        store_window(Of formCJ)(Rig.main.btnCj, "CJ-W2", "objid      = CJ-W2", 14, 9, "<L <A CJ-W1> <A ControlJob> <L <L <A ObjID> <A CJ-W1>>>>", _
            "<L <A CJ-W2> <A ControlJob> <L <L <A ObjID> <A CJ-W2>>>>")
    End Sub

    <Test>
    Public Sub PrjWindow()
        ' Shared job fields after the id. Only the id differs between the two S16F11 bodies.
        Dim p As String = "<B 13> <L <L <A CAR1> <L <U1 1>>>> <L <U1 1> <A RCP1> <L>> <BOOLEAN 1> <L>>"
        store_window(Of formPRJ)(Rig.main.btnPrj, "PJ-W2", "prjid          = PJ-W2", 16, 11, "<L <U4 1> <A PJ-W1> " & p, "<L <U4 1> <A PJ-W2> " & p)
    End Sub

    <Test>
    Public Sub SpoolWindow()
        ' One spool set with two streams. The key 6 picks its row.
        store_window(Of formSPOOL)(Rig.main.btnSpool, "6", "1. func = 13", 2, 43, "<L <L <U1 6> <L <U1 11> <U1 13>>> <L <U1 5> <L>>>")
    End Sub
End Class
