''' <summary>Control jobs, recipes and process jobs sent by the host stand-in.</summary>
<TestFixture>
Public Class Streams14to16Tests
    ''' <summary>
    ''' Converts the item's value with CLng, so acks of any integer format compare against the
    ''' integer literals in the asserts below.
    ''' </summary>
    Private Shared Function n(ByVal it As SecsItem) As Long
        Return CLng(it.Value())
    End Function

    ''' <summary>
    ''' Passes each text, the mark and a 5000 ms limit to Rig.wait_log, and fails the test on the
    ''' first text for which that returns False, naming that text.
    ''' </summary>
    Private Shared Sub logged(ByVal mark As Integer, ByVal ParamArray texts() As String)
        For Each t As String In texts
            Assert.IsTrue(Rig.wait_log(t, mark, 5000), "log: " & t)
        Next
    End Sub

    ''' <summary>
    ''' Process-job body without a leading value: the id, Bin 13, a list with CAR1 and its U1 1 and
    ''' 2, a list of U1 1, RCP1 and an empty list, True, and a list holding U4 3006. S16F15 takes it
    ''' as is inside its job list.
    ''' </summary>
    Private Shared Function prj(ByVal id As String) As SecsItem
        Return L(A(id), SecsItem.Bin(13), L(L(A("CAR1"), L(SecsItem.U1(1), SecsItem.U1(2)))), L(SecsItem.U1(1), A("RCP1"), L()), SecsItem.Bool(True), L(SecsItem.U4(3006)))
    End Function

    ''' <summary>
    ''' S16F11 wants U4 1 ahead of the job fields, so it is inserted at index 0, which moves the id
    ''' to position 1.
    ''' </summary>
    Private Shared Function prj_create(ByVal id As String) As SecsItem
        Dim b As SecsItem = prj(id)
        b.items.Insert(0, SecsItem.U4(1))
        Return b
    End Function

    ''' <summary>
    ''' The recipe goes in as U4 1, False, the id, two name/value pairs (Temp as U4 300, Time as the
    ''' text 60) and the body text. S15F17 reads that body back.
    ''' </summary>
    Private Shared Function rcp(ByVal id As String, ByVal body As String) As SecsItem
        Return L(SecsItem.U4(1), SecsItem.Bool(False), A(id), L(L(A("Temp"), SecsItem.U4(300)), L(A("Time"), A("60"))), A(body))
    End Function

    <Test>
    Public Sub S14F9_CreatesControlJob()
        ' mark is handed to Rig.ask and then used as the log position from which logged searches.
        Dim mark As Integer
        ' Pairs nest up to four lists deep. The log lines asserted below take one value from each
        ' nested part: 350 from the U2 and CAR2 from the second pair of MtrlOutSpec.
        Dim attrs As SecsItem = L(L(A("ObjID"), A("CJ-T1")), L(A("CarrierInputSpec"), L(A("CAR1"))),
            L(A("PauseEvent"), L(SecsItem.U4(3001), SecsItem.U4(3006))), L(A("StartMethod"), SecsItem.Bool(True)),
            L(A("ProcessingCtrlSpec"), L(L(A("PJ-1"), L(L(A("Temp"), SecsItem.N(SecsItem.F_U2, 350))), L(L(SecsItem.U1(1), A("OUT")))))),
            L(A("MtrlOutSpec"), L(L(L(A("CAR1"), L(SecsItem.U1(1), SecsItem.U1(2))), L(A("CAR2"), L(SecsItem.U1(3)))))))
        Dim r As SecsItem = Rig.ask(14, 9, L(A("EQ:CJ-T1"), A("ControlJob"), attrs), mark)
        Assert.AreEqual("EQ:CJ-T1", r(0).Str())
        ' r(0) echoes the object spec that was sent, and the first item of r(2) must be 0.
        Assert.AreEqual(0, n(r(2)(0)))
        logged(mark, "objid      = CJ-T1", "0. 3001  CarrierArrived", "1. 3006  ProcessStarted", "start method = True",
               "0. name  = Temp", "value = 350", "src carid = CAR1", "dst carid = CAR2")
        ' DshCj is read right after the reply, so CJ-T1 must already be stored when S14F10 comes
        ' back.
        CollectionAssert.Contains(DshCj.ids(), "CJ-T1")
    End Sub

    <Test>
    Public Sub S14F11_DeletesControlJob()
        ' Creates CJ-T2 without a mark. Before the delete, only its presence in DshCj is checked.
        Rig.ask(14, 9, L(A("CJ-T2"), A("ControlJob"), L(L(A("ObjID"), A("CJ-T2")))))
        CollectionAssert.Contains(DshCj.ids(), "CJ-T2")
        Dim mark As Integer
        Dim r As SecsItem = Rig.ask(14, 11, L(A("CJ-T2"), L()), mark)
        Assert.AreEqual(0, n(r(1)(0)))
        logged(mark, "S14F11 : Delete Object Request(Cj)", "objid      = CJ-T2")
        ' Besides the 0 answer, the delete must remove the id from DshCj.
        CollectionAssert.DoesNotContain(DshCj.ids(), "CJ-T2")
    End Sub

    <Test>
    Public Sub S14F19_GenericService()
        Dim mark As Integer
        ' P1 carries a U4 and P2 carries text, so the decoder meets two value formats in one list.
        Dim r As SecsItem = Rig.ask(14, 19, L(SecsItem.U4(1), A("OP1"), A("EQ"), A("Svc1"), L(L(A("P1"), SecsItem.U4(5)), L(A("P2"), A("x")))), mark)
        ' Only the count of the reply's first list is checked, 2, one per parameter sent.
        Assert.AreEqual(2, r(0).Count)
        Assert.AreEqual(0, n(r(1)(0)))
        logged(mark, "svcname = Svc1", "1. spname = P2", "spval  = 5")
    End Sub

    <Test>
    Public Sub S15F3_RecipeNamespaceAction()
        Dim mark As Integer
        ' U1 1 is the command. The reply must hold 0 and an empty second list.
        Dim r As SecsItem = Rig.ask(15, 3, L(A("NS1"), SecsItem.U1(1)), mark)
        Assert.AreEqual(0, n(r(0)))
        Assert.AreEqual(0, r(1).Count)
        logged(mark, "rmnsspec = NS1", "rmnscmd  = 1")
    End Sub

    <Test>
    Public Sub S15F5_RenamesRecipe()
        ' Stores RCP-T2 first so that the rename has a source.
        Rig.ask(15, 13, rcp("RCP-T2", "B2"))
        Dim mark As Integer
        Dim r As SecsItem = Rig.ask(15, 5, L(A("RCP-T2"), A("RCP-T3")), mark)
        Assert.AreEqual(0, n(r(0)))
        logged(mark, "rmnewns  = RCP-T3")
        CollectionAssert.Contains(DshRecipe.ids(), "RCP-T3")
        CollectionAssert.DoesNotContain(DshRecipe.ids(), "RCP-T2")
        ' RCP-T2 no longer exists after the first rename, so renaming it again must answer 1.
        Assert.AreEqual(1, n(Rig.ask(15, 5, L(A("RCP-T2"), A("RCP-T4")))(0)), "no such recipe")
    End Sub

    <Test>
    Public Sub S15F13_StoresRecipe()
        Dim mark As Integer
        Dim r As SecsItem = Rig.ask(15, 13, rcp("RCP-T1", "BODY-1"), mark)
        Assert.AreEqual(0, n(r(0)))
        logged(mark, "rcpid      = RCP-T1", "0. Temp = 300", "rcpbody    = BODY-1")
        CollectionAssert.Contains(DshRecipe.ids(), "RCP-T1")
    End Sub

    <Test>
    Public Sub S15F17_ReturnsStoredBody()
        ' Stores BODY-5 so that S15F17 has a body to return in r(0).
        Rig.ask(15, 13, rcp("RCP-T5", "BODY-5"))
        Dim mark As Integer
        Dim r As SecsItem = Rig.ask(15, 17, L(A("RCP-T5"), SecsItem.Bin(2)), mark)
        Assert.AreEqual("BODY-5", r(0).Str())
        Assert.AreEqual(0, n(r(1)(0)))
        logged(mark, "rcpid      = RCP-T5")
    End Sub

    <Test>
    Public Sub S16F5_ProcessJobCommand()
        Dim mark As Integer
        Dim r As SecsItem = Rig.ask(16, 5, L(SecsItem.U4(1), A("PJ-T1"), A("START"), L(L(A("P1"), SecsItem.U4(7)), L(A("P2"), A("v")))), mark)
        ' r(0) echoes the job id, and the first item of r(1) is expected to be 1 for this command.
        Assert.AreEqual("PJ-T1", r(0).Str())
        Assert.AreEqual(1, n(r(1)(0)))
        logged(mark, "command  = START", "1. cpname = P2", "cpval  = 7")
    End Sub

    <Test>
    Public Sub S16F11_CreatesProcessJob()
        Dim mark As Integer
        Dim r As SecsItem = Rig.ask(16, 11, prj_create("PJ-T2"), mark)
        Assert.AreEqual("PJ-T2", r(0).Str())
        ' The ack item is 1, the list after it is empty, and the job is still added to DshPrj.
        Assert.AreEqual(1, n(r(1)(0)))
        Assert.AreEqual(0, r(1)(1).Count)
        logged(mark, "prjid          = PJ-T2", "0. CAR1", "rcpid          = RCP1", "0. 3006")
        CollectionAssert.Contains(DshPrj.ids(), "PJ-T2")
    End Sub

    <Test>
    Public Sub S16F15_MultiCreate()
        Dim mark As Integer
        ' Two jobs in one message. The reply's first list holds one id per job in the order sent,
        ' so index 1 is PJ-M2.
        Dim r As SecsItem = Rig.ask(16, 15, L(SecsItem.U4(1), L(prj("PJ-M1"), prj("PJ-M2"))), mark)
        Assert.AreEqual(2, r(0).Count)
        Assert.AreEqual("PJ-M2", r(0)(1).Str())
        Assert.AreEqual(1, n(r(1)(0)))
        logged(mark, "prj count = 2", "prjid          = PJ-M2")
    End Sub

    <Test>
    Public Sub S16F17_DequeuesProcessJobs()
        ' Both jobs are created first, so the dequeue finds them.
        Rig.ask(16, 11, prj_create("PJ-D1"))
        Rig.ask(16, 11, prj_create("PJ-D2"))
        Dim mark As Integer
        Dim r As SecsItem = Rig.ask(16, 17, L(A("PJ-D1"), A("PJ-D2")), mark)
        Assert.AreEqual(2, r(0).Count)
        Assert.AreEqual(1, n(r(1)(0)))
        logged(mark, "prj_count = 2", "1. prjid   = PJ-D2")
        ' Only the removal of PJ-D1 is asserted.
        CollectionAssert.DoesNotContain(DshPrj.ids(), "PJ-D1")
    End Sub

    <Test>
    Public Sub S16F27_ControlJobCommand()
        Dim mark As Integer
        ' Command U1 1 on CJ-T1 with the single pair P1 = 9.
        Dim r As SecsItem = Rig.ask(16, 27, L(A("CJ-T1"), SecsItem.U1(1), L(A("P1"), SecsItem.U4(9))), mark)
        Assert.AreEqual(1, n(r(0)))
        Assert.AreEqual(0, r(1).Count)
        logged(mark, "cjid    = CJ-T1", "cpname = P1", "cpval  = 9")
    End Sub

    ''' <summary>A truncated body and a body of the wrong structure: every handler answers with code 5.</summary>
    <Test>
    Public Sub DecodeErrorsAnswerCode5()
        ' S, F, then the path to the ack or error code in the reply.
        Dim cases As String() = {"14 9 2 0", "14 11 1 0", "14 19 1 0", "15 3 0", "15 5 0", "15 13 0", "15 17 1 0",
            "16 5 1 1 0 0", "16 11 1 1 0 0", "16 15 1 1 0 0", "16 17 1 1 0 0", "16 27 1 0"}
        ' send_raw goes through Rig.host directly, so the engine is started here rather than by
        ' Rig.ask.
        Rig.start_engine()
        ' One mark for all the cases, so the log check after the loop covers every message sent.
        Dim mark As Integer = Rig.log_mark()
        For Each c As String In cases
            ' Splits a case into integers. For example, "16 5 1 1 0 0" gives S16F5 and the path 1,
            ' 1, 0, 0, which is walked into the reply below.
            Dim x As Integer() = c.Split(" "c).Select(Function(t) CInt(t)).ToArray()
            ' Two bodies per message: three raw bytes, and a well-formed list holding one U4 that
            ' no handler here accepts.
            For Each body As Byte() In {New Byte() {1, 2, &H41}, L(SecsItem.U4(1)).Encode()}
                Dim r As HostMsg = Rig.host.send_raw(x(0), x(1), body)
                Assert.IsNotNull(r, "reply to " & c)
                Dim it As SecsItem = r.body
                ' Descends through the reply by each index in turn. For "15 3 0" it reads body(0),
                ' and for "14 9 2 0" it reads body(2)(0).
                For Each k As Integer In x.Skip(2)
                    it = it(k)
                Next
                Assert.AreEqual(5, n(it), c)
            Next
        Next
        ' Only three handlers' error lines are checked, and all of them are searched from the one
        ' mark taken before the loop.
        logged(mark, "!! S14F9 decode error", "!! S14F19 decode error", "!! S16F27 decode error")
    End Sub
End Class
