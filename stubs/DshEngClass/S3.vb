' Stand-in for the engine library's stream 3 classes: carrier / pod actions (E87) with the carrier and substrate stores, port actions, reticle jobs.
Namespace DshEngClass

    Public Class DshContentMap
        Public lotid_list As New List(Of String)
        Public subst_list As New List(Of String)
        Public ReadOnly Property count As Integer
            Get
                Return lotid_list.Count
            End Get
        End Property
    End Class

    Public Class DshSlotMap
        Public slotid_list As New List(Of Integer)
        Public ReadOnly Property count As Integer
            Get
                Return slotid_list.Count
            End Get
        End Property
    End Class

    ''' <summary>One attribute of a carrier action (L,2 CATTRID CATTRDATA); attr_index tells the field that holds it.</summary>
    Public Class DshCarActionPara
        Inherits DshMsgObj
        Public attrid As String
        Public attr_index As Integer
        Public objtype, objid, location, usage As String
        Public capacity, access_status, id_status, map_status, subst_count As Integer
        Public content_map As New DshContentMap
        Public slot_map As New DshSlotMap

        Friend Sub New(ByVal name As String, ByVal v As SecsItem)
            attrid = name
            attr_index = Array.FindIndex(DshCarAction.attr_names, Function(x) String.Compare(x, name, True) = 0)
            Select Case attr_index
                Case 0 : objtype = asc(v)
                Case 1 : objid = asc(v)
                Case 2 : capacity = CInt(nbr(v))
                Case 3 : access_status = CInt(nbr(v))
                Case 4 : id_status = CInt(nbr(v))
                Case 5
                    For Each x In chk(v, SecsItem.F_L).items
                        content_map.lotid_list.Add(asc(chk(x, SecsItem.F_L, 2)(0)))
                        content_map.subst_list.Add(asc(x(1)))
                    Next
                    capacity = content_map.count
                Case 6 : location = asc(v)
                Case 7 : slot_map.slotid_list = chk(v, SecsItem.F_L).items.Select(Function(x) CInt(nbr(x))).ToList()
                Case 8 : map_status = CInt(nbr(v))
                Case 9 : subst_count = CInt(nbr(v))
                Case 10 : usage = asc(v)
            End Select
        End Sub
    End Class

    ''' <summary>S3F17: L,5 DATAID CARRIERACTION CARRIERID PTN L,n (L,2 CATTRID CATTRDATA).</summary>
    Public Class DshCarAction
        Inherits DshMsgObj
        Public Shared ReadOnly action_names As String() = {"Bind", "CancelBind", "CancelCarrier", "CancelCarrierAtPort", "CancelCarrierNotification",
            "CancelCarrierOut", "CarrierIn", "CarrierNotification", "CarrierOut", "CarrierReCreate", "CarrierRelease", "ProceedWithCarrier"}
        Public Shared ReadOnly attr_names As String() = {"ObjType", "ObjID", "Capacity", "CarrierAccessingStatus", "CarrierIDStatus", "ContentMap",
            "LocationID", "SlotMap", "SlotMapStatus", "SubstrateCount", "Usage"}
        Public dataid As Long
        Public caction As String
        Public caction_index As Integer
        Public carid As String
        Public ptn As Integer
        Public default_capacity As Integer
        Public list As New List(Of DshCarActionPara)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Function get_attr_pos(ByVal attr_index As Integer) As Integer
            Return list.FindIndex(Function(p) p.attr_index = attr_index)
        End Function

        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            chk(b, SecsItem.F_L, 5)
            dataid = nbr(b(0))
            caction = asc(b(1))
            caction_index = Array.FindIndex(action_names, Function(x) String.Compare(x, caction, True) = 0)
            carid = asc(b(2))
            ptn = CInt(nbr(b(3)))
            list = chk(b(4), SecsItem.F_L).items.Select(Function(a) New DshCarActionPara(asc(chk(a, SecsItem.F_L, 2)(0)), a(1))).ToList()
            ' The content map is laid out with the slot map and the location that came with it.
            Dim cm = get_attr_pos(5), sm = get_attr_pos(7), lc = get_attr_pos(6), cp = get_attr_pos(2)
            If cm >= 0 Then
                Dim p = list(cm)
                If sm >= 0 Then p.slot_map.slotid_list.AddRange(list(sm).slot_map.slotid_list)
                While p.slot_map.count < p.capacity
                    p.slot_map.slotid_list.Add(0)
                End While
                If lc >= 0 Then p.location = list(lc).location
            End If
            default_capacity = If(cp >= 0, list(cp).capacity, If(cm >= 0, list(cm).capacity, 0))
            Return 0
        End Function
    End Class

    <Serializable>
    Public Class DshCarSlot
        Public id As Integer
        Public state As Integer
        Public lotid As String
        Public mid As String
        Public substid As String
        Public location As String
        Public Sub New(ByVal id As Integer, ByVal lotid As String, ByVal substid As String, ByVal location As String)
            Me.id = id
            Me.lotid = lotid
            Me.substid = substid
            Me.location = location
        End Sub
    End Class

    ''' <summary>A carrier, stored in "CAR" by carid. Setting capacity lays out a new, empty slot list.</summary>
    <Serializable>
    Public Class DshCar
        Inherits DshMsgObj
        Public carid As String
        Private cap As Integer
        Public usage As String
        Public location As String
        Public map_status As Integer
        Public acc_status As Integer
        Public id_status As Integer
        Public slot_list As New List(Of DshCarSlot)

        Public Sub New()
        End Sub
        Public Sub New(ByVal carid As String)
            Me.carid = carid
        End Sub

        ''' <summary>Carrier ids stored.</summary>
        Public Shared Function get_id_list() As List(Of String)
            Return ids("CAR")
        End Function
        Public Function [get](ByVal id As String) As Integer
            Return load("CAR", id)
        End Function
        Public Function [set]() As Integer
            put("CAR", carid, Me)
            Return 0
        End Function

        Public Property capacity As Integer
            Get
                Return cap
            End Get
            Set(ByVal value As Integer)
                cap = value
                slot_list.Clear()
            End Set
        End Property
        Public ReadOnly Property slot_count As Integer
            Get
                Return slot_list.Count
            End Get
        End Property
        Public Function add(ByVal slot As DshCarSlot) As Integer
            slot_list.Add(slot)
            Return 0
        End Function
    End Class

    ''' <summary>A substrate, stored in "SUBST" by id.</summary>
    <Serializable>
    Public Class DshSubst
        Inherits DshMsgObj
        Public id As String
        Public lot_id As String

        Public Sub New()
        End Sub
        Public Sub New(ByVal sid As String)
            id = sid
        End Sub

        ''' <summary>Substrate ids stored.</summary>
        Public Shared Function get_id_list() As List(Of String)
            Return ids("SUBST")
        End Function
        Public Function [get](ByVal sid As String) As Integer
            Return load("SUBST", sid)
        End Function
        Public Function alloc_id(ByVal sid As String) As Integer
            id = sid
            Return [set]()
        End Function
        Public Function [set]() As Integer
            put("SUBST", id, Me)
            Return 0
        End Function
    End Class

    Public Class DshErrItem
        Public port As Integer
        Public errcode As Integer
        Public errtext As String
    End Class

    ''' <summary>An ack with its errors: L,2 CAACK L,n (L,2 ERRCODE ERRTEXT).</summary>
    Public Class DshCaackRsp
        Inherits DshRspBase
        Public caack As Integer
        Public list As New List(Of DshErrItem)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Public Sub add_error(ByVal code As Integer, ByVal text As String)
            list.Add(New DshErrItem With {.errcode = code, .errtext = text})
        End Sub
        Friend Overrides Function body() As SecsItem
            Return SecsItem.L(SecsItem.U1(caack), SecsItem.L(list.Select(Function(e) SecsItem.L(SecsItem.U4(e.errcode), SecsItem.A(e.errtext))).ToArray()))
        End Function
    End Class

    Public Class DshCarActionRsp
        Inherits DshCaackRsp
        Public Sub New()
        End Sub
        Public Sub New(ByVal ack As Integer)
            caack = ack
        End Sub
    End Class

    ''' <summary>The reply of S3F24, S3F26 and S3F36.</summary>
    Public Class DshPortActionRsp
        Inherits DshCaackRsp
        Public Sub New(ByVal ack As Integer)
            caack = ack
        End Sub
    End Class

    ''' <summary>The reply of S3F28: L,2 CAACK L,n (L,3 PTN ERRCODE ERRTEXT).</summary>
    Public Class DshPortAccessRsp
        Inherits DshCaackRsp
        Public Sub New(ByVal ack As Integer)
            caack = ack
        End Sub
        Public Overloads Sub add_error(ByVal port As Integer, ByVal code As Integer, ByVal text As String)
            list.Add(New DshErrItem With {.port = port, .errcode = code, .errtext = text})
        End Sub
        Friend Overrides Function body() As SecsItem
            Return SecsItem.L(SecsItem.U1(caack), SecsItem.L(list.Select(Function(e) SecsItem.L(SecsItem.U1(e.port), SecsItem.U4(e.errcode), SecsItem.A(e.errtext))).ToArray()))
        End Function
    End Class

    Public Class DshS3F18Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(3, 18)
        End Sub
    End Class
    Public Class DshS3F24Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(3, 24)
        End Sub
    End Class
    Public Class DshS3F26Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(3, 26)
        End Sub
    End Class
    Public Class DshS3F28Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(3, 28)
        End Sub
    End Class
    Public Class DshS3F36Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(3, 36)
        End Sub
    End Class

    ''' <summary>A pod action: S3F17 (L,5 DATAID ACTION PODID PTN L,n (L,2 ATTRID ATTRDATA)) on an object of ObjType "Pod".</summary>
    Public Class TPACT_INFO
        Inherits DshMsgObj
        Public dataid As Long
        Public action As String
        Public podid As String
        Public ptn As Integer
        Public list As New List(Of DshPara)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            chk(b, SecsItem.F_L, 5)
            dataid = nbr(b(0))
            action = asc(b(1))
            podid = asc(b(2))
            ptn = CInt(nbr(b(3)))
            list = paras(b(4))
            Return 0
        End Function
    End Class

    Partial Public Class eng_lib
        ''' <summary>The object that an S3F17 acts on: 1 for a pod (attribute ObjType "Pod"), else 0 (carrier).</summary>
        Public Shared Function DshGetS3F17ActionObjectIndex(ByRef smsg As DSHMSG) As Integer
            Dim a As New TPACT_INFO
            If a.decode(smsg) <> 0 Then Return 0
            Return If(a.list.Exists(Function(p) p.name = "ObjType" AndAlso String.Compare(DshLib.ptr_to_string(p.value, p.format), "Pod", True) = 0), 1, 0)
        End Function
    End Class

    ''' <summary>S3F23: L,3 PGRPACTION PORTGRPNAME L,m (L,2 PARAMNAME PARAMVAL).</summary>
    Public Class DshPortGroupAction
        Inherits DshMsgObj
        Public action As String
        Public group_name As String
        Public list As New List(Of DshPara)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            action = asc(chk(b, SecsItem.F_L, 3)(0))
            group_name = asc(b(1))
            list = paras(b(2))
            Return 0
        End Function
    End Class

    ''' <summary>S3F25: L,3 PORTACTION PTN L,m (L,2 PARAMNAME PARAMVAL).</summary>
    Public Class DshPortAction
        Inherits DshMsgObj
        Public action As String
        Public port As Integer
        Public list As New List(Of DshPara)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            action = asc(chk(b, SecsItem.F_L, 3)(0))
            port = CInt(nbr(b(1)))
            list = paras(b(2))
            Return 0
        End Function
    End Class

    ''' <summary>S3F27: L,2 ACCESSMODE L,n PTN.</summary>
    Public Class DshPortAccess
        Inherits DshMsgObj
        Public mode As Integer
        Public port_list As New List(Of Integer)
        Public ReadOnly Property count As Integer
            Get
                Return port_list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            mode = CInt(nbr(chk(b, SecsItem.F_L, 2)(0)))
            port_list = chk(b(1), SecsItem.F_L).items.Select(Function(x) CInt(nbr(x))).ToList()
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' S3F35: L,7 JOBACTION PODID INPTN OUTPTN L,n (L,2 ATTRID ATTRDATA)
    ''' L,m (L,3 RETICLEID RETREMOVEINSTR L,r (L,2 ATTRID ATTRDATA)) L,k (L,2 RETICLEID RETPLACEINSTR).
    ''' </summary>
    Public Class DshReticleJob
        Inherits DshMsgObj
        Public action As String
        Public podid As String
        Public inptn, outptn As Integer
        Public attr_list As New List(Of DshPara)
        Public remove_list As New List(Of String)
        Public place_list As New List(Of String)
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            action = asc(chk(b, SecsItem.F_L, 7)(0))
            podid = asc(b(1))
            inptn = CInt(nbr(b(2)))
            outptn = CInt(nbr(b(3)))
            attr_list = paras(b(4))
            For Each r In chk(b(5), SecsItem.F_L).items
                remove_list.Add(asc(chk(r, SecsItem.F_L, 3)(0)))
                nbr(r(1))
                paras(r(2))
            Next
            For Each r In chk(b(6), SecsItem.F_L).items
                place_list.Add(asc(chk(r, SecsItem.F_L, 2)(0)))
                nbr(r(1))
            Next
            Return 0
        End Function
    End Class

End Namespace
