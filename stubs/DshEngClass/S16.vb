' Stand-in for the engine library's process job and control job command classes (S16F5 / F11 /
' F15 / F17 / F27, SEMI E40 / E94), with the process job store ("PRJ").
Namespace DshEngClass

    ''' <summary>S16F5: L,4 &lt;DATAID&gt; &lt;PRJOBID&gt; &lt;PRCMDNAME&gt; L,n &lt;L,2 CPNAME CPVAL&gt;</summary>
    Public Class DshPrjCmd
        Inherits DshDisp
        Public dataid As Long
        Public prjid As String = ""
        Public cmd As String = ""
        Public list As DshObjPara() = {}
        Public count As Integer
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Dim b = chk(SecsItem.FromMsg(smsg), SecsItem.F_L, 4)
                dataid = nbr(b(0))
                prjid = asc(b(1))
                cmd = asc(b(2))
                list = arr(b(3), Function(x) New DshObjPara(x))
                count = list.Length
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function
    End Class

    ''' <summary>
    ''' A process job: S16F11 (L,7 &lt;DATAID&gt; and the six items below) or one job of S16F15
    ''' (L,6 &lt;PRJOBID&gt; &lt;MF&gt; L,n &lt;L,2 CARRIERID L,j SLOTID | MID&gt; L,3 &lt;PRRECIPEMETHOD&gt;
    ''' &lt;RCPSPEC&gt; L,m &lt;L,2 RCPPARNM RCPPARVAL&gt; &lt;PRPROCESSSTART&gt; L,q &lt;PRPAUSEEVENT&gt;).
    ''' Stored in table "PRJ" by prjid; state 0 is QUEUED (E40).
    ''' </summary>
    Public Class DshPrj
        Inherits DshDisp
        Public dataid As Long
        Public prjid As String = ""
        Public state As Integer
        Public mf As Long
        Public carid_list As New List(Of String)
        Public mid_list As New List(Of String)
        Public carid_count, mid_count, ceid_count As Integer
        Public prrecipemethod As Long
        Public rcpid As String = ""
        Public prprocessstart As Boolean
        Public pause_ceid_list As Long() = {}
        Private body As SecsItem

        Public Sub New()
        End Sub

        Friend Sub New(ByVal v As SecsItem)
            parse(v)
        End Sub

        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Dim b = chk(SecsItem.FromMsg(smsg), SecsItem.F_L, 7)
                dataid = nbr(b(0))
                parse(SecsItem.L(b.items.Skip(1).ToArray()))
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function

        Private Sub parse(ByVal b As SecsItem)
            chk(b, SecsItem.F_L, 6)
            prjid = asc(b(0))
            mf = nbr(b(1))
            carid_list.Clear()
            mid_list.Clear()
            For Each m In chk(b(2), SecsItem.F_L).items
                If m.fmt = SecsItem.F_L Then carid_list.Add(New DshCarSlotSpec(m).carid) Else mid_list.Add(asc(m))
            Next
            carid_count = carid_list.Count
            mid_count = mid_list.Count
            chk(b(3), SecsItem.F_L, 3)
            prrecipemethod = nbr(b(3)(0))
            rcpid = asc(b(3)(1))
            chk(b(3)(2), SecsItem.F_L)
            prprocessstart = nbr(b(4)) <> 0
            pause_ceid_list = arr(Of Long)(b(5), AddressOf nbr)
            ceid_count = pause_ceid_list.Length
            body = b
        End Sub

        ''' <summary>Stores the job as QUEUED. -1 when it has no id.</summary>
        Public Function [set]() As Integer
            If prjid = "" Then Return -1
            state = 0
            store_put("PRJ", prjid, body, state)
            Return 0
        End Function

        ''' <summary>0, or -1 when no job has that id.</summary>
        Public Function delete(ByVal id As String) As Integer
            Return If(store_get("PRJ", id, True) Is Nothing, -1, 0)
        End Function

        ''' <summary>Fills up to count stored job ids and their states (as text); gives the number filled.</summary>
        Public Function get_id_list(ByVal id_list As String(), ByVal state_list As String(), ByVal count As Integer) As Integer
            Dim l = store_ids("PRJ")
            Dim n = Math.Min(count, l.Count)
            For i As Integer = 0 To n - 1
                id_list(i) = l(i)
                If state_list IsNot Nothing Then state_list(i) = store_get("PRJ", l(i)).state.ToString()
            Next
            Return n
        End Function

        ''' <summary>The ids of the stored process jobs.</summary>
        Public Shared Function ids() As List(Of String)
            Return store_ids("PRJ")
        End Function

        ''' <summary>Loads the stored job id into the fields. 0, or -1 when there is none.</summary>
        Public Function load(ByVal id As String) As Integer
            Dim r = store_get("PRJ", id)
            If r Is Nothing Then Return -1
            parse(r.body)
            state = r.state
            Return 0
        End Function
    End Class

    ''' <summary>S16F15: L,2 &lt;DATAID&gt; L,n &lt;process job (L,6, as DshPrj)&gt;</summary>
    Public Class DshMultiPrj
        Inherits DshDisp
        Public dataid As Long
        Public list As DshPrj() = {}
        Public count As Integer
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Dim b = chk(SecsItem.FromMsg(smsg), SecsItem.F_L, 2)
                dataid = nbr(b(0))
                list = arr(b(1), Function(x) New DshPrj(x))
                count = list.Length
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function
    End Class

    ''' <summary>S16F17: L,n &lt;PRJOBID&gt;</summary>
    Public Class DshPrjIdList
        Inherits DshDisp
        Public list As String() = {}
        Public count As Integer
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                list = arr(Of String)(SecsItem.FromMsg(smsg), AddressOf asc)
                count = list.Length
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function
    End Class

    ''' <summary>S16F27: L,3 &lt;CTLJOBID&gt; &lt;CTLJOBCMD&gt; L,2 &lt;CPNAME&gt; &lt;CPVAL&gt; (or L,0: para_flag False)</summary>
    Public Class DshCjCmd
        Inherits DshDisp
        Public cjid As String = ""
        Public cmd As Long
        Public para_flag As Boolean
        Public obj_para As DshObjPara
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Dim b = chk(SecsItem.FromMsg(smsg), SecsItem.F_L, 3)
                cjid = asc(b(0))
                cmd = nbr(b(1))
                para_flag = chk(b(2), SecsItem.F_L).Count > 0
                If para_flag Then obj_para = New DshObjPara(b(2))
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function
    End Class

    Public Class DshS16Rsp
        Inherits DshErrRsp
        Public prjid As String
        Public acka As Integer
        Public Sub New(ByVal prjid As String, ByVal acka As Integer)
            Me.prjid = prjid
            Me.acka = acka
        End Sub
    End Class

    Public Class DshS16MultiPrjRsp
        Inherits DshErrRsp
        Public acka As Integer
        Public prj_list As New List(Of String)
        Public Sub New(ByVal acka As Integer)
            Me.acka = acka
        End Sub
        ''' <summary>Reads ""; each value set (prjid += id) adds a process job id to prj_list.</summary>
        Public Property prjid As String
            Get
                Return ""
            End Get
            Set(ByVal v As String)
                prj_list.Add(v)
            End Set
        End Property
        Public ReadOnly Property prj_count As Integer
            Get
                Return prj_list.Count
            End Get
        End Property
        Public ReadOnly Property err_count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Public ReadOnly Property err_list As List(Of DshErr)
            Get
                Return list
            End Get
        End Property
        Friend Function body() As SecsItem
            Return SecsItem.L(SecsItem.L(prj_list.Select(Function(p) SecsItem.A(p)).ToArray()), status(SecsItem.Bool(acka <> 0)))
        End Function
    End Class

    Public Class DshS16F27Rsp
        Inherits DshDisp
        Public acka, errcode As Integer
        Public err_flag As Boolean
        Public errtext As String = ""
        Public Sub New(ByVal acka As Integer, Optional ByVal errcode As Integer = 0, Optional ByVal errtext As String = Nothing)
            Me.acka = acka
            err_flag = errtext IsNot Nothing
            Me.errcode = errcode
            Me.errtext = If(errtext, "")
        End Sub
    End Class

    ''' <summary>S16F6: L,2 &lt;PRJOBID&gt; L,2 &lt;ACKA&gt; L,n &lt;L,2 ERRCODE ERRTEXT&gt;</summary>
    Public Class DshS16F6Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS16Rsp) As Integer
            Return reply(trid, 16, 6, SecsItem.L(SecsItem.A(rsp.prjid), rsp.status(SecsItem.Bool(rsp.acka <> 0))))
        End Function
    End Class

    ''' <summary>S16F12: as S16F6.</summary>
    Public Class DshS16F12Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS16Rsp) As Integer
            Return reply(trid, 16, 12, SecsItem.L(SecsItem.A(rsp.prjid), rsp.status(SecsItem.Bool(rsp.acka <> 0))))
        End Function
    End Class

    ''' <summary>S16F16: L,2 L,m &lt;PRJOBID&gt; L,2 &lt;ACKA&gt; L,n &lt;errors&gt;</summary>
    Public Class DshS16F16Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS16MultiPrjRsp) As Integer
            Return reply(trid, 16, 16, rsp.body())
        End Function
    End Class

    ''' <summary>S16F18: as S16F16.</summary>
    Public Class DshS16F18Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS16MultiPrjRsp) As Integer
            Return reply(trid, 16, 18, rsp.body())
        End Function
    End Class

    ''' <summary>S16F28: L,2 &lt;ACKA&gt; L,2 &lt;ERRCODE&gt; &lt;ERRTEXT&gt; (L,0 without error)</summary>
    Public Class DshS16F28Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS16F27Rsp) As Integer
            Dim er = If(rsp.err_flag, SecsItem.L(SecsItem.N(SecsItem.F_U2, rsp.errcode), SecsItem.A(rsp.errtext)), SecsItem.L())
            Return reply(trid, 16, 28, SecsItem.L(SecsItem.Bool(rsp.acka <> 0), er))
        End Function
    End Class

End Namespace
