' Stand-in for the engine library's control job classes (S14F9 / S14F11, SEMI E39 / E94) and the
' helpers that the stream 14-16 classes share: item checks, error lists, the job stores.
Namespace DshEngClass

    ''' <summary>Item checks and store access of the stream 14-16 classes.</summary>
    Friend Module s14to16_lib
        Function arr(Of T)(ByVal it As SecsItem, ByVal mk As Func(Of SecsItem, T)) As T()
            Return chk(it, SecsItem.F_L).items.Select(mk).ToArray()
        End Function
        Function store_ids(ByVal tbl As String) As List(Of String)
            SyncLock DshStore.sync
                Return DshStore.table(tbl).Keys.OrderBy(Function(k) k).ToList()
            End SyncLock
        End Function
        Function store_get(ByVal tbl As String, ByVal id As String, Optional ByVal remove As Boolean = False) As DshJobRec
            Dim o As Object = Nothing
            SyncLock DshStore.sync
                If DshStore.table(tbl).TryGetValue(If(id, ""), o) AndAlso remove Then DshStore.table(tbl).Remove(id)
            End SyncLock
            Return CType(o, DshJobRec)
        End Function
        Sub store_put(ByVal tbl As String, ByVal id As String, ByVal body As SecsItem, ByVal state As Integer)
            SyncLock DshStore.sync
                DshStore.table(tbl)(id) = New DshJobRec With {.body = body, .state = state}
            End SyncLock
        End Sub
    End Module

    ''' <summary>A stored control job ("CJ"), process job ("PRJ") or recipe ("RCP"): the request body it came with, and its state.</summary>
    <Serializable>
    Public Class DshJobRec
        Public body As SecsItem
        Public state As Integer
    End Class

    ''' <summary>Base of the classes the program disposes after use.</summary>
    Public Class DshDisp
        Public Sub Dispose()
        End Sub
    End Class

    Public Class DshErr
        Public errcode As Integer
        Public errtext As String
    End Class

    ''' <summary>An ack with its error list (L,2 &lt;ack&gt; L,n &lt;L,2 ERRCODE ERRTEXT&gt;).</summary>
    Public Class DshErrRsp
        Inherits DshDisp
        Public list As New List(Of DshErr)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Public Sub add_error(ByVal code As Integer, ByVal text As String)
            list.Add(New DshErr With {.errcode = code, .errtext = text})
        End Sub
        Friend Function status(ByVal ack As SecsItem) As SecsItem
            Return SecsItem.L(ack, SecsItem.L(list.Select(Function(e) SecsItem.L(SecsItem.N(SecsItem.F_U2, e.errcode), SecsItem.A(e.errtext))).ToArray()))
        End Function
    End Class

    ''' <summary>The E94 attributes of a control job; NONE for an attribute with no index.</summary>
    Public Enum DSH_CJ_ATTR_X
        NONE = -1
        OBJID           ' ObjID (A)
        RCP_PARA        ' CarrierInputSpec (L,n A)
        FPP_PARA        ' CurrentPRJob (L,n A)
        PROCESS_PLAN    ' DataCollectionPlan (A)
        MTRL_OUT_STATUS ' MtrlOutByStatus
        MTRL_OUT_SPEC   ' MtrlOutSpec
        PAUSE_EVENT     ' PauseEvent (L,n CEID)
        PROC_CONTROL_SPEC ' ProcessingCtrlSpec
        ORDER_MGMT_MODE ' ProcessingOrderMgmt (U1)
        START_METHOD    ' StartMethod (BOOLEAN)
        PRJSTATELIST    ' PRJobStatusList
    End Enum

    Public Class DshTextList
        Public text_list As String()
        Public count As Integer
        Public Sub New(ByVal v As SecsItem)
            text_list = arr(Of String)(v, AddressOf asc)
            count = text_list.Length
        End Sub
    End Class

    ''' <summary>L,2 &lt;CARRIERID&gt; L,n &lt;SLOTID&gt;</summary>
    Public Class DshCarSlotSpec
        Public carid As String
        Public slotid_list As Long()
        Public slot_count As Integer
        Public Sub New(ByVal v As SecsItem)
            carid = asc(chk(v, SecsItem.F_L, 2)(0))
            slotid_list = arr(Of Long)(v(1), AddressOf nbr)
            slot_count = slotid_list.Length
        End Sub
    End Class

    ''' <summary>L,2 &lt;status&gt; &lt;carrier and slots&gt;</summary>
    Public Class DshMaterialOutStatus
        Public status As Long
        Public car_slot As DshCarSlotSpec
        Public Sub New(ByVal v As SecsItem)
            status = nbr(chk(v, SecsItem.F_L, 2)(0))
            car_slot = New DshCarSlotSpec(v(1))
        End Sub
    End Class

    ''' <summary>L,2 &lt;source carrier and slots&gt; &lt;destination carrier and slots&gt;</summary>
    Public Class DshMaterialOutSpec
        Public src_car_slot, dst_car_slot As DshCarSlotSpec
        Public Sub New(ByVal v As SecsItem)
            src_car_slot = New DshCarSlotSpec(chk(v, SecsItem.F_L, 2)(0))
            dst_car_slot = New DshCarSlotSpec(v(1))
        End Sub
    End Class

    Public Class DshPauseEvent
        Public ceid_list As Long()
        Public count As Integer
        Public Sub New(ByVal v As SecsItem)
            ceid_list = arr(Of Long)(v, AddressOf nbr)
            count = ceid_list.Length
        End Sub
    End Class

    ''' <summary>A name and a value of any format (value points at its data bytes).</summary>
    Public Class DshObjPara
        Public name As String
        Public value As IntPtr
        Public format, size As Integer
        Public Sub New(ByVal v As SecsItem)
            name = asc(chk(v, SecsItem.F_L, 2)(0))
            format = v(1).fmt
            size = v(1).Count
            value = DshLib.alloc_value(v(1).data)
        End Sub
    End Class

    ''' <summary>An output rule: L,2 &lt;material status&gt; &lt;value&gt;.</summary>
    Public Class DshStatusPara
        Public status As Long
        Public value As IntPtr
        Public format As Integer
        Public Sub New(ByVal v As SecsItem)
            status = nbr(chk(v, SecsItem.F_L, 2)(0))
            format = v(1).fmt
            value = DshLib.alloc_value(v(1).data)
        End Sub
    End Class

    Public Class DshCtrlRuleList
        Public control_list As DshObjPara()
        Public count As Integer
    End Class

    Public Class DshOutRuleList
        Public output_list As DshStatusPara()
        Public count As Integer
    End Class

    ''' <summary>L,3 &lt;PRJOBID&gt; L,m &lt;control rule&gt; L,k &lt;output rule&gt;</summary>
    Public Class DshProcControlSpec
        Public prjobid As String
        Public control_rule_list As New DshCtrlRuleList
        Public output_rule_list As New DshOutRuleList
        Public Sub New(ByVal v As SecsItem)
            prjobid = asc(chk(v, SecsItem.F_L, 3)(0))
            control_rule_list.control_list = arr(v(1), Function(x) New DshObjPara(x))
            control_rule_list.count = control_rule_list.control_list.Length
            output_rule_list.output_list = arr(v(2), Function(x) New DshStatusPara(x))
            output_rule_list.count = output_rule_list.output_list.Length
        End Sub
    End Class

    ''' <summary>L,n &lt;L,2 PRJOBID state&gt;</summary>
    Public Class DshPrjStateList
        Public prj_list As String()
        Public state_list As Long()
        Public count As Integer
        Public Sub New(ByVal v As SecsItem)
            prj_list = arr(v, Function(x) asc(chk(x, SecsItem.F_L, 2)(0)))
            state_list = arr(v, Function(x) nbr(x(1)))
            count = prj_list.Length
        End Sub
    End Class

    ''' <summary>One attribute of a control job, decoded by its attr_index.</summary>
    Public Class DshCjAttr
        Private Shared ReadOnly names As String() = {"ObjID", "CarrierInputSpec", "CurrentPRJob", "DataCollectionPlan", "MtrlOutByStatus",
            "MtrlOutSpec", "PauseEvent", "ProcessingCtrlSpec", "ProcessingOrderMgmt", "StartMethod", "PRJobStatusList"}
        Public attrid As String
        Public attr_index As DSH_CJ_ATTR_X
        Public str_data As String = ""
        Public num_data As Long
        Public text_list As DshTextList
        Public status_count, spec_count, proc_count As Integer
        Public mtrl_out_status As DshMaterialOutStatus()
        Public mtrl_out_spec As DshMaterialOutSpec()
        Public pause_event As DshPauseEvent
        Public proc_control_spec As DshProcControlSpec()
        Public prj_state_list As DshPrjStateList

        Public Sub New(ByVal a As SecsItem)
            attrid = asc(chk(a, SecsItem.F_L, 2)(0))
            Dim v = a(1)
            attr_index = CType(Array.IndexOf(names, attrid), DSH_CJ_ATTR_X)
            Select Case attr_index
                Case DSH_CJ_ATTR_X.OBJID, DSH_CJ_ATTR_X.PROCESS_PLAN : str_data = asc(v)
                Case DSH_CJ_ATTR_X.RCP_PARA, DSH_CJ_ATTR_X.FPP_PARA : text_list = New DshTextList(v)
                Case DSH_CJ_ATTR_X.MTRL_OUT_STATUS
                    mtrl_out_status = arr(v, Function(x) New DshMaterialOutStatus(x))
                    status_count = mtrl_out_status.Length
                Case DSH_CJ_ATTR_X.MTRL_OUT_SPEC
                    mtrl_out_spec = arr(v, Function(x) New DshMaterialOutSpec(x))
                    spec_count = mtrl_out_spec.Length
                Case DSH_CJ_ATTR_X.PAUSE_EVENT : pause_event = New DshPauseEvent(v)
                Case DSH_CJ_ATTR_X.PROC_CONTROL_SPEC
                    proc_control_spec = arr(v, Function(x) New DshProcControlSpec(x))
                    proc_count = proc_control_spec.Length
                Case DSH_CJ_ATTR_X.ORDER_MGMT_MODE, DSH_CJ_ATTR_X.START_METHOD : num_data = nbr(v)
                Case DSH_CJ_ATTR_X.PRJSTATELIST : prj_state_list = New DshPrjStateList(v)
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' A control job: S14F9 (L,3 &lt;OBJSPEC&gt; &lt;OBJTYPE&gt; L,a &lt;L,2 ATTRID ATTRDATA&gt;) or S14F11
    ''' (L,2 &lt;OBJSPEC&gt; L,a ...). cjid is the ObjID attribute, else the last part of OBJSPEC.
    ''' Stored in table "CJ" by cjid; state 0 is QUEUED (E94).
    ''' </summary>
    Public Class DshCj
        Inherits DshDisp
        Public objspec As String = ""
        Public objtype As String = ""
        Public cjid As String = ""
        Public state As Integer
        Public attr_list As New List(Of DshCjAttr)
        Friend attrs As SecsItem = SecsItem.L()
        Public ReadOnly Property attr_count As Integer
            Get
                Return attr_list.Count
            End Get
        End Property

        ''' <summary>0, or -1 for a body that is not an S14F9 / S14F11 request.</summary>
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                parse(SecsItem.FromMsg(smsg), smsg.function = 11)
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function

        Private Sub parse(ByVal b As SecsItem, ByVal f11 As Boolean)
            chk(b, SecsItem.F_L, If(f11, 2, 3))
            objspec = asc(b(0))
            If Not f11 Then objtype = asc(b(1))
            cjid = objspec.Substring(objspec.LastIndexOf(":"c) + 1)
            Dim l = arr(b(b.Count - 1), Function(x) New DshCjAttr(x))
            attrs = b(b.Count - 1)
            attr_list = l.ToList()
            For Each a In l
                If a.attr_index = DSH_CJ_ATTR_X.OBJID Then cjid = a.str_data
            Next
        End Sub

        ''' <summary>Stores the job as QUEUED. -1 when it has no id.</summary>
        Public Function [set]() As Integer
            If cjid = "" Then Return -1
            state = 0
            store_put("CJ", cjid, SecsItem.L(SecsItem.A(objspec), SecsItem.A(objtype), attrs), state)
            Return 0
        End Function

        ''' <summary>0, or -1 when no job has that id.</summary>
        Public Function delete(ByVal id As String) As Integer
            Return If(store_get("CJ", id, True) Is Nothing, -1, 0)
        End Function

        ''' <summary>The ids of the stored control jobs.</summary>
        Public Shared Function ids() As List(Of String)
            Return store_ids("CJ")
        End Function

        ''' <summary>Loads the stored job id into the fields. 0, or -1 when there is none.</summary>
        Public Function load(ByVal id As String) As Integer
            Dim r = store_get("CJ", id)
            If r Is Nothing Then Return -1
            parse(r.body, False)
            state = r.state
            Return 0
        End Function
    End Class

    Public Class DshS14Rsp
        Inherits DshErrRsp
        Public objack As Integer
        Friend objspec As String = ""
        Friend attrs As SecsItem = SecsItem.L()
        Public Sub init_set(ByVal cj As DshCj, ByVal ack As Integer)
            objspec = cj.objspec
            attrs = cj.attrs
            objack = ack
        End Sub
    End Class

    ''' <summary>S14F10: L,3 &lt;OBJSPEC&gt; L,b &lt;attributes&gt; L,2 &lt;OBJACK&gt; L,p &lt;errors&gt;</summary>
    Public Class DshS14F10Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS14Rsp) As Integer
            Return reply(trid, 14, 10, SecsItem.L(SecsItem.A(rsp.objspec), rsp.attrs, rsp.status(SecsItem.U1(rsp.objack))))
        End Function
    End Class

    ''' <summary>S14F12: L,2 L,a &lt;attributes&gt; L,2 &lt;OBJACK&gt; L,p &lt;errors&gt;</summary>
    Public Class DshS14F12Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS14Rsp) As Integer
            Return reply(trid, 14, 12, SecsItem.L(rsp.attrs, rsp.status(SecsItem.U1(rsp.objack))))
        End Function
    End Class

End Namespace
