''' <summary>Host messages of streams 1-10 sent by the host stand-in, and their decode-error answers.</summary>
<TestFixture>
Public Class Streams2to10Tests
    ''' <summary>
    ''' Forwards every argument as one ParamArray to SecsItem.U1.
    ''' </summary>
    Private Shared Function U(ByVal ParamArray v() As Object) As SecsItem
        Return SecsItem.U1(v)
    End Function
    ''' <summary>
    ''' A name/value pair as a two-item list, the layout that all the attribute and parameter lists
    ''' below use.
    ''' </summary>
    Private Shared Function P(ByVal name As String, ByVal v As SecsItem) As SecsItem
        Return L(A(name), v)
    End Function

    ''' <summary>Sends SxFy, checks the log lines, returns the first value of the reply's ack.</summary>
    Private Shared Function ask(ByVal s As Integer, ByVal f As Integer, ByVal body As SecsItem, ByVal ParamArray texts() As String) As Long
        Dim mark As Integer
        Dim b As SecsItem = Rig.ask(s, f, body, mark)
        For Each t As String In texts
            Assert.IsTrue(Rig.wait_log(t, mark, 5000), "log: " & t)
        Next
        ' When the reply is a list, its first item is the ack; otherwise the reply itself is
        ' taken, so both reply shapes yield one number.
        Return CLng(If(b.fmt = SecsItem.F_L, b(0), b).Value())
    End Function

    <Test>
    Public Sub S1F15_Offline()
        ' After the offline request, DshV item 8194 reads "0"; S1F17 below sets it back to "1".
        Assert.AreEqual(0, ask(1, 15, Nothing, " S1F15 : Offline Request"))
        Assert.AreEqual("0", DshV.item_of(8194UI).ToString())
    End Sub

    <Test>
    Public Sub S1F17_Online()
        Assert.AreEqual(0, ask(1, 17, Nothing, " S1F17 : Online Request"))
        Assert.AreEqual("1", DshV.item_of(8194UI).ToString())
    End Sub

    <Test>
    Public Sub S2F23_TraceSendsS6F1()
        Rig.start_engine()
        ' Host messages already received are skipped, because this count is passed to wait_for as
        ' its start position.
        Dim after As Integer = Rig.host.received.Count
        ' Trace id 7 with two ids in its list. The log must show the second id, 8235.
        Assert.AreEqual(0, ask(2, 23, L(SecsItem.U4(7), A("00000020"), SecsItem.U4(2), SecsItem.U4(1), L(SecsItem.U4(8194), SecsItem.U4(8235))),
                               "trid       = 7", "1. svid = 8235  OnlineRemoteMode"))
        ' Matches only the S6F1 whose first two items are 7 and 2, which the assert message calls
        ' the second sample.
        Dim m As HostMsg = Rig.host.wait_for(Function(x) x.s = 6 AndAlso x.f = 1 AndAlso x.body(0).ToString() = "7" AndAlso x.body(1).ToString() = "2", 5000, after)
        Assert.IsNotNull(m, "second S6F1 sample")
        ' The sample's fourth item must hold one entry per id, 2 here.
        Assert.AreEqual(2, m.body(3).Count)
        CollectionAssert.Contains(DshTrace.get_id_list(), "7")
    End Sub

    <Test>
    Public Sub S2F41_RemoteCommand()
        ' 35 values, w0 to w34, in one nested list. The log line "0-34 = w34" shows the last of
        ' them was decoded.
        Dim wafer As SecsItem = L(Enumerable.Range(0, 35).Select(Function(i) A("w" & i)).ToArray())
        Assert.AreEqual(0, ask(2, 41, L(A("PP-SELECT"), L(A("p0"), A("p1"), A("p2"), A("p3"), A("p4"), A("p5"), L(wafer))),
                               "rcmd = PP-SELECT", "0-34 = w34", "decode_s2f41() = 0"))
        ' parameters of 256 bytes and more are decoded and answered
        Assert.AreEqual(0, ask(2, 41, L(A("PP-SELECT"), L(A(New String("x"c, 256)), A(New String("y"c, 300)), A("p2"), A("p3"), A("p4"), A("p5"), L())),
                               "i-0.  = " & New String("x"c, 256), "i-1.  = " & New String("y"c, 256), "decode_s2f41() = 0"))
    End Sub

    <Test>
    Public Sub S2F43_Spool()
        ' Stream 6 with functions 11 and 13, and stream 5 with an empty list. DshSpool then lists
        ' "5".
        Assert.AreEqual(0, ask(2, 43, L(L(U(6), L(U(11), U(13))), L(U(5), L())), "stream = 6", "1. func = 13"))
        CollectionAssert.Contains(DshSpool.get_id_list(), "5")
    End Sub

    <Test>
    Public Sub S2F45_Limits()
        ' Id 8193 with two limit entries whose first items are 1 and 2, each with an upper and a
        ' lower U1.
        Dim lim As SecsItem = L(SecsItem.U4(8193), L(L(U(1), U(10), U(0)), L(U(2), U(20), U(5))))
        Assert.AreEqual(0, ask(2, 45, L(SecsItem.U4(1), L(lim)), "vid            = 8193  ControlStateEvent", "1. limit id = 2", "upperdb  = 20", "vlaack   = 0"))
        Dim d As New DshLimit
        ' get("8193") is expected to return 0, after which count reads 2, the number of limits
        ' sent.
        Assert.AreEqual(0, d.get("8193"))
        Assert.AreEqual(2, d.count)
    End Sub

    <Test>
    Public Sub S2F49_EnhancedRemoteCommand()
        ' P2's value is a list of values and P3's a list of pairs. The log counts 2 for each and
        ' names Q2 as the second nested pair.
        Dim ps As SecsItem = L(P("P1", SecsItem.U4(5)), P("P2", L(SecsItem.U4(1), SecsItem.U4(2))), P("P3", L(P("Q1", A("x")), P("Q2", U(3)))))
        Assert.AreEqual(0, ask(2, 49, L(SecsItem.U4(1), A("OBJ"), A("START"), ps),
                               "command    = START", "cpval  = 5", "multi data count = 2", "multi para count = 2", "1. cpname = Q2"))
    End Sub

    <Test>
    Public Sub S3F17_ProceedWithCarrier()
        ' Two content entries for LOT1 and two slot values. The checks below read these back from
        ' DshCar, DshSubst and DshV.
        Dim attrs As SecsItem = L(P("Capacity", U(2)), P("ContentMap", L(L(A("LOT1"), A("W-1")), L(A("LOT1"), A("W-2")))),
                                  P("SlotMap", L(U(3), U(3))), P("Usage", A("PROD")), P("LocationID", A("LP1")))
        Assert.AreEqual(0, ask(3, 17, L(SecsItem.U4(1), A("ProceedWithCarrier"), A("CAR-T1"), U(1), attrs), "CA_ProcessWithCarrier()", "check_state-1"))
        Dim c As New DshCar
        ' get is expected to return 0 for the stored carrier. slot_list is indexed from 0, so
        ' index 1 holds the second content entry, W-2.
        Assert.AreEqual(0, c.get("CAR-T1"))
        Assert.AreEqual(2, c.slot_count)
        Assert.AreEqual("W-2", c.slot_list(1).mid)
        Dim w As New DshSubst
        Assert.AreEqual(0, w.get("W-2"))
        Assert.AreEqual("LOT1", w.lot_id)
        ' Two DshV items take the lot id and the LocationID value from the attributes.
        Assert.AreEqual("LOT1", DshV.item_of(8207UI).ToString())
        Assert.AreEqual("LP1", DshV.item_of(8212UI).ToString())
    End Sub

    <Test>
    Public Sub S3F17_PodAction()
        ' With U4 2 and PodIn, the request is logged as a pod action, and the Capacity of 6 and an
        ' ack of 0 show in the log.
        Assert.AreEqual(0, ask(3, 17, L(SecsItem.U4(2), A("PodIn"), A("POD-1"), U(2), L(P("ObjType", A("Pod")), P("Capacity", U(6)))),
                               "S3F17 : Pod Action Control", "podid=POD-1", "Capacity = 6", "caack    = 0"))
    End Sub

    <Test>
    Public Sub S3F23_PortGroupAction()
        Assert.AreEqual(0, ask(3, 23, L(A("ChangeServiceStatus"), A("GRP1"), L(P("ServiceStatus", U(1)), P("Note", A("x")))),
                               "group name = GRP1", "1. para name = Note", "para val  = 1"))
    End Sub

    <Test>
    Public Sub S3F25_PortAction()
        Assert.AreEqual(0, ask(3, 25, L(A("ChangeServiceStatus"), U(2), L(P("ServiceStatus", U(1)), P("Note", A("y")))),
                               "port       = 2", "para val  = y"))
    End Sub

    <Test>
    Public Sub S3F27_ChangeAccess()
        ' Mode 1 with ports 1 and 2. The log must show the second port and no errors.
        Assert.AreEqual(0, ask(3, 27, L(U(1), L(U(1), U(2))), "mode       = 1", "1. port = 2", "err count= 0"))
    End Sub

    <Test>
    Public Sub S3F35_ReticleTransferJob()
        ' Two removal entries, one of them with a parameter pair, and one placement entry. The log
        ' joins the removal ids with a comma.
        Dim b As SecsItem = L(A("Transfer"), A("POD-2"), U(1), U(2), L(P("A1", U(1))),
                              L(L(A("R1"), U(0), L()), L(A("R2"), U(1), L(P("X", A("y"))))), L(L(A("R3"), U(1))))
        Assert.AreEqual(0, ask(3, 35, b, "podid      = POD-2", "remove     = R1,R2", "place      = R3"))
    End Sub

    <Test>
    Public Sub S7F1_LoadInquire()
        Assert.AreEqual(0, ask(7, 1, L(A("PP-I"), SecsItem.U4(100)), "ppid = PP-I", "length = 100"))
    End Sub

    <Test>
    Public Sub S7F3_ProcessProgramSend()
        Assert.AreEqual(0, ask(7, 3, L(A("PP-T1"), A("STEP1;STEP2")), "ppbody = STEP1;STEP2"))
        Dim pp As New DshPP
        ' get is expected to return 0, after which ppbody holds the text sent.
        Assert.AreEqual(0, pp.get("PP-T1"))
        Assert.AreEqual("STEP1;STEP2", pp.ppbody)
    End Sub

    <Test>
    Public Sub S7F23_FormattedProcessProgram()
        ' Two command codes as U2 items, the second with an empty parameter list.
        Dim cc As SecsItem = L(L(SecsItem.N(SecsItem.F_U2, 1), L(SecsItem.U4(5), A("x"))), L(SecsItem.N(SecsItem.F_U2, 2), L()))
        Assert.AreEqual(0, ask(7, 23, L(A("FPP-T1"), A("EQDEMO"), A("3.0"), cc), "ccode_count= 2", "1. ppara = x", "1. ccode  = 2"))
        CollectionAssert.Contains(DshFPP.get_id_list(), "FPP-T1")
    End Sub

    <Test>
    Public Sub S10F3_TerminalMessage()
        Assert.AreEqual(0, ask(10, 3, L(SecsItem.Bin(1), A("hello")), "tid   = 1", "text  = hello"))
    End Sub

    <Test>
    Public Sub S10F5_TerminalMultiMessage()
        Assert.AreEqual(0, ask(10, 5, L(SecsItem.Bin(2), L(A("line1"), A("line2"))), "count = 2", "1. line2"))
    End Sub

    <Test>
    Public Sub DecodeErrors_AnsweredAsEachHandlerSays()
        Dim bad As SecsItem = L(A("bad"))
        ' Each row holds S, F and the expected answer. S2F49 and S7F1 answer 5 to the same bad
        ' body; the others answer 1.
        Dim expect As Integer()() = {New Integer() {2, 23, 1}, New Integer() {2, 43, 1}, New Integer() {2, 45, 1}, New Integer() {2, 49, 5},
            New Integer() {3, 17, 1}, New Integer() {3, 23, 1}, New Integer() {3, 25, 1}, New Integer() {3, 27, 1}, New Integer() {3, 35, 1},
            New Integer() {7, 1, 5}, New Integer() {7, 3, 1}, New Integer() {7, 23, 1}, New Integer() {10, 3, 1}, New Integer() {10, 5, 1}}
        For Each e As Integer() In expect
            Assert.AreEqual(e(2), ask(e(0), e(1), bad), "S" & e(0) & "F" & e(1))
        Next
        ' S2F41 answers 5 and writes its own error line.
        Assert.AreEqual(5, ask(2, 41, bad, "S2F41 - decodo error 1"))
        ' A well-formed limit whose third value is text instead of a number. S2F45 answers 1 and
        ' logs a decode error.
        Assert.AreEqual(1, ask(2, 45, L(SecsItem.U4(1), L(L(SecsItem.U4(8193), L(L(U(1), U(2), A("x")))))), " !! S2F45 decode error"))
    End Sub

    <Test>
    Public Sub DecodeErrors_BadBytesAndErrorLists()
        Rig.start_engine()
        ' These bytes cannot be decoded. S3F17 still answers 1, with an error list whose first
        ' entry is code 99 and its text.
        Dim r As HostMsg = Rig.host.send_raw(3, 17, New Byte() {&H1, &H5, &H41})
        Assert.AreEqual(1, CLng(r.body(0).Value()))
        Assert.AreEqual("99 Msg Format Error", r.body(1)(0)(0).ToString() & " " & r.body(1)(0)(1).Str())
        ' An unknown carrier action is refused with ack 1 and three error entries.
        r = Rig.host.send(3, 17, L(SecsItem.U4(3), A("FlyAway"), A("CAR-X"), U(1), L()))
        Assert.AreEqual("1 3", r.body(0).ToString() & " " & r.body(1).Count, "an unknown carrier action is refused with its errors")
        r = Rig.host.send_raw(10, 3, New Byte() {&H1, &H2, &H21, &H1})
        ' For undecodable S10F3 bytes, the whole reply is the single item 1.
        Assert.AreEqual("1", r.body.ToString())
        r = Rig.host.send(3, 27, L(U(1), L(A("x"))))
        ' A text item where a port number is expected gives ack 1 and a first error pair of 0 and
        ' 99.
        Assert.AreEqual("1 0 99", r.body(0).ToString() & " " & r.body(1)(0)(0).ToString() & " " & r.body(1)(0)(1).ToString())
    End Sub
End Class
