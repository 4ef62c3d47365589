' Stand-in for the engine library's stream 1-2 classes (replies, trace, spool, limits, remote commands) and the bases of the stream 2-10 classes.
Imports System.Reflection
Imports System.Threading

Namespace DshEngClass

    ''' <summary>Item checks of the decoders and the reply of a host primary, for every stream.</summary>
    Friend Module secs_items
        ''' <summary>it, or a FormatException when it is not of format fmt (-1: any but a list) with n items (-1: any).</summary>
        Function chk(ByVal it As SecsItem, ByVal fmt As Integer, Optional ByVal n As Integer = -1) As SecsItem
            If it Is Nothing OrElse (fmt >= 0 AndAlso it.fmt <> fmt) OrElse (fmt < 0 AndAlso it.fmt = SecsItem.F_L) OrElse (n >= 0 AndAlso it.Count <> n) Then Throw New FormatException("wrong structure")
            Return it
        End Function
        Function asc(ByVal it As SecsItem) As String
            Return chk(it, SecsItem.F_A).Str()
        End Function
        Function nbr(ByVal it As SecsItem) As Long
            If chk(it, -1).fmt = SecsItem.F_A OrElse it.Count = 0 Then Throw New FormatException("number expected")
            Return CLng(it.Value())
        End Function
        Function reply(ByVal trid As UInteger, ByVal s As Integer, ByVal f As Integer, ByVal body As SecsItem) As Integer
            If DshEngine.cur Is Nothing Then Return -1
            Return DshEngine.cur.reply(trid, s, f, body)
        End Function
    End Module

    ''' <summary>Base of the stream 2-10 classes: decode reads a message body (SEMI structure), store access.</summary>
    <Serializable>
    Public Class DshMsgObj
        Implements IDisposable

        ''' <summary>0, or -1 when the body is missing, has bad bytes or another structure.</summary>
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Return parse(SecsItem.FromMsg(smsg))
            Catch ex As FormatException
                Return -1
            Catch ex As OverflowException
                Return -1
            End Try
        End Function

        Protected Friend Overridable Function parse(ByVal b As SecsItem) As Integer
            Return -1
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>L,n (L,2 NAME VALUE) as parameters.</summary>
        Friend Shared Function paras(ByVal it As SecsItem) As List(Of DshPara)
            Return chk(it, SecsItem.F_L).items.Select(Function(p) New DshPara(asc(chk(p, SecsItem.F_L, 2)(0)), p(1))).ToList()
        End Function

        ''' <summary>The ids held in a store table.</summary>
        Friend Shared Function ids(ByVal tbl As String) As List(Of String)
            SyncLock DshStore.sync
                Return DshStore.table(tbl).Keys.OrderBy(Function(k) k.PadLeft(20)).ToList()
            End SyncLock
        End Function
        Friend Shared Function find(ByVal tbl As String, ByVal id As String) As Object
            Dim o As Object = Nothing
            SyncLock DshStore.sync
                DshStore.table(tbl).TryGetValue(If(id, ""), o)
            End SyncLock
            Return o
        End Function
        ''' <summary>Stores v under id (a copy of it for a class of this file); Nothing removes id.</summary>
        Friend Shared Sub put(ByVal tbl As String, ByVal id As String, ByVal v As Object)
            If TypeOf v Is DshMsgObj Then v = copy(v)
            SyncLock DshStore.sync
                If v Is Nothing Then DshStore.table(tbl).Remove(If(id, "")) Else DshStore.table(tbl)(If(id, "")) = v
            End SyncLock
        End Sub
        Friend Shared Function copy(ByVal o As Object) As Object
            Dim ms As New IO.MemoryStream
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            bf.Serialize(ms, o)
            ms.Position = 0
            Return bf.Deserialize(ms)
        End Function
        ''' <summary>Parses the body stored under id in table tbl into this object's fields: 0, or -1 when none is stored.</summary>
        Protected Function parse_stored(ByVal tbl As String, ByVal id As String) As Integer
            Dim o = find(tbl, id)
            Return If(o Is Nothing, -1, parse(CType(o, SecsItem)))
        End Function
        ''' <summary>Loads the stored object id of table tbl into this object's fields: 0, or -1 when none is stored.</summary>
        Protected Function load(ByVal tbl As String, ByVal id As String) As Integer
            Dim o = find(tbl, id)
            If o Is Nothing Then Return -1
            o = copy(o)
            For Each f In Me.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                f.SetValue(Me, f.GetValue(o))
            Next
            Return 0
        End Function
    End Class

    ''' <summary>A named value: value points at its data bytes (format, size in elements).</summary>
    Public Class DshPara
        Public name As String
        Public value As IntPtr
        Public format As Integer
        Public size As Integer
        Public Sub New(ByVal name As String, ByVal it As SecsItem)
            Me.name = name
            format = it.fmt
            size = it.Count
            value = DshLib.alloc_value(it.data)
        End Sub
    End Class

    ''' <summary>A reply body built from what the handler put in.</summary>
    Public MustInherit Class DshRspBase
        Inherits DshMsgObj
        Friend MustOverride Function body() As SecsItem
    End Class

    ''' <summary>Sends the reply SxFy of a host primary: one binary ack, or a DshRspBase.</summary>
    Public Class DshResponse
        Implements IDisposable
        Private ReadOnly s, f As Integer
        Protected Sub New(ByVal s As Integer, ByVal f As Integer)
            Me.s = s
            Me.f = f
        End Sub
        Public Function response(ByVal trid As UInteger, ByVal ack As Integer) As Integer
            Return reply(trid, s, f, SecsItem.Bin(ack))
        End Function
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshRspBase) As Integer
            Return reply(trid, s, f, rsp.body())
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DshS1F16Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(1, 16)
        End Sub
    End Class
    Public Class DshS1F18Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(1, 18)
        End Sub
    End Class
    Public Class DshS2F24Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(2, 24)
        End Sub
    End Class
    Public Class DshS2F42Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(2, 42)
        End Sub
    End Class
    Public Class DshS2F44Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(2, 44)
        End Sub
    End Class
    Public Class DshS2F46Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(2, 46)
        End Sub
    End Class
    Public Class DshS2F50Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(2, 50)
        End Sub
    End Class

    ''' <summary>
    ''' A trace (S2F23: L,5 TRID DSPER TOTSMP REPGSZ L,n SVID), stored in "TRACE" by TRID. Once
    ''' enabled it sends S6F1 (L,4 TRID SMPLN STIME L,n SV) every DSPER, TOTSMP times.
    ''' </summary>
    Public Class DshTrace
        Inherits DshMsgObj
        Public trid As String
        Public dsper As String
        Public totsmp As Integer
        Public repgsz As Integer
        Public svid_list As New List(Of UInteger)
        Private src As SecsItem
        Private Shared ReadOnly gens As New Dictionary(Of String, Integer)

        Public ReadOnly Property count As Integer
            Get
                Return svid_list.Count
            End Get
        End Property

        ''' <summary>TRIDs of the stored traces.</summary>
        Public Shared Function get_id_list() As List(Of String)
            Return ids("TRACE")
        End Function
        Public Function [get](ByVal id As String) As Integer
            Return parse_stored("TRACE", id)
        End Function

        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            chk(b, SecsItem.F_L, 5)
            trid = chk(b(0), -1).ToString()
            dsper = asc(b(1))
            If (dsper.Length <> 6 AndAlso dsper.Length <> 8) OrElse Not dsper.All(AddressOf Char.IsDigit) Then Throw New FormatException("DSPER")
            totsmp = CInt(nbr(b(2)))
            repgsz = CInt(nbr(b(3)))
            svid_list = chk(b(4), SecsItem.F_L).items.Select(Function(x) CUInt(nbr(x))).ToList()
            src = b
            Return 0
        End Function

        ''' <summary>Stores the trace (TOTSMP 0 removes it).</summary>
        Public Function [set]() As Integer
            put("TRACE", trid, If(totsmp = 0, Nothing, src))
            Return 0
        End Function

        ''' <summary>Starts sampling; a later trace of the same TRID ends this one.</summary>
        Public Function enable() As Integer
            Dim gen As Integer
            SyncLock gens
                gens.TryGetValue(trid, gen)
                gen += 1
                gens(trid) = gen
            End SyncLock
            Dim ms As Integer = ((CInt(dsper.Substring(0, 2)) * 60 + CInt(dsper.Substring(2, 2))) * 60 + CInt(dsper.Substring(4, 2))) * 1000
            If dsper.Length = 8 Then ms += CInt(dsper.Substring(6, 2)) * 10
            Dim id_item = src(0)
            Dim th As New Thread(Sub()
                                     For n As Integer = 1 To totsmp
                                         Thread.Sleep(ms)
                                         SyncLock gens
                                             If gens(trid) <> gen Then Exit Sub
                                         End SyncLock
                                         Dim eng = DshEngine.cur
                                         If eng Is Nothing Then Exit Sub
                                         Dim vs = svid_list.Select(Function(v) DshV.item_of(v)).ToArray()
                                         Dim body = SecsItem.L(id_item, SecsItem.U4(n), SecsItem.A(Now.ToString("yyyyMMddHHmmssff")), SecsItem.L(vs))
                                         eng.send_msg(6, 1, body, True, False, Nothing, Nothing)
                                     Next
                                 End Sub)
            th.IsBackground = True
            th.Start()
            Return 0
        End Function
    End Class

    ''' <summary>The reply of S2F42 / S2F50: L,2 HCACK L,n (L,2 CPNAME CPACK).</summary>
    Public Class DshRCmdRsp
        Inherits DshRspBase
        Public hcack As Integer
        Private acks As New List(Of SecsItem)
        Public Sub New(ByVal ack As Integer)
            hcack = ack
        End Sub
        Public Sub add_ack(ByVal name As String, ByVal cpack As Integer)
            acks.Add(SecsItem.L(SecsItem.A(name), SecsItem.Bin(cpack)))
        End Sub
        Friend Overrides Function body() As SecsItem
            Return SecsItem.L(SecsItem.Bin(hcack), SecsItem.L(acks.ToArray()))
        End Function
    End Class

    ''' <summary>One stream and its functions.</summary>
    Public Class DshSpoolSF
        Public stream As Integer
        Public func_list As New List(Of Integer)
        Public ReadOnly Property count As Integer
            Get
                Return func_list.Count
            End Get
        End Property
    End Class

    ''' <summary>S2F43: L,m (L,2 STRID L,n FCNID).</summary>
    Public Class DshSpoolList
        Inherits DshMsgObj
        Public list As New List(Of DshSpoolSF)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            For Each x In chk(b, SecsItem.F_L).items
                chk(x, SecsItem.F_L, 2)
                list.Add(New DshSpoolSF With {.stream = CInt(nbr(x(0))), .func_list = chk(x(1), SecsItem.F_L).items.Select(Function(y) CInt(nbr(y))).ToList()})
            Next
            Return 0
        End Function
    End Class

    ''' <summary>The spooled streams ("SPOOL": stream -> functions; none = every function), all loaded at New.</summary>
    Public Class DshSpool
        Inherits DshMsgObj
        Public list As New List(Of DshSpoolSF)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>Streams that are spooled.</summary>
        Public Shared Function get_id_list() As List(Of String)
            Return ids("SPOOL")
        End Function

        Public Sub New()
            For Each s In get_id_list()
                list.Add(New DshSpoolSF With {.stream = CInt(s), .func_list = New List(Of Integer)(CType(find("SPOOL", s), List(Of Integer)))})
            Next
        End Sub
        Private Function unit(ByVal s As Integer) As DshSpoolSF
            Dim u = list.Find(Function(x) x.stream = s)
            If u Is Nothing Then
                u = New DshSpoolSF With {.stream = s}
                list.Add(u)
            End If
            Return u
        End Function
        Public Sub clear_stream(ByVal s As Integer)
            unit(s).func_list.Clear()
        End Sub
        Public Sub add_func(ByVal s As Integer, ByVal f As Integer)
            unit(s).func_list.Add(f)
        End Sub
        Public Function [set](ByVal s As Integer) As Integer
            put("SPOOL", s.ToString(), New List(Of Integer)(unit(s).func_list))
            Return 0
        End Function
    End Class

    ''' <summary>One stream of the S2F44 reply: L,3 STRID STRACK L,n FCNID.</summary>
    Public Class DshSpoolRspUnit
        Public strack As Integer
        Public stream As Integer
        Public func_list As New List(Of Integer)
        ''' <summary>Each set adds a function (read, it gives 0: func += f adds f).</summary>
        Public Property func As Integer
            Get
                Return 0
            End Get
            Set(ByVal value As Integer)
                func_list.Add(value)
            End Set
        End Property
    End Class

    ''' <summary>The reply of S2F44: L,2 RSPACK L,m (L,3 STRID STRACK L,n FCNID).</summary>
    Public Class DshSpoolRsp
        Inherits DshRspBase
        Public rspack As Integer
        Public list As New List(Of DshSpoolRspUnit)
        Public Sub New(ByVal ack As Integer)
            rspack = ack
        End Sub
        Public Sub add(ByVal u As DshSpoolRspUnit)
            list.Add(u)
        End Sub
        Friend Overrides Function body() As SecsItem
            Return SecsItem.L(SecsItem.Bin(rspack), SecsItem.L(list.Select(Function(u) SecsItem.L(SecsItem.U1(u.stream), SecsItem.Bin(u.strack),
                SecsItem.L(u.func_list.Select(Function(f) SecsItem.U1(f)).ToArray()))).ToArray()))
        End Function
    End Class

    ''' <summary>The limits of one VID (L,2 VID L,n (L,3 LIMITID UPPERDB LOWERDB)), stored in "LIMIT" by VID.</summary>
    Public Class DshLimit
        Inherits DshMsgObj
        Public vid As UInteger
        Public name As String
        Public format As Integer
        Public id_list As New List(Of Integer)
        Public upper_db As New List(Of IntPtr)
        Public lower_db As New List(Of IntPtr)
        Friend src As SecsItem
        Public ReadOnly Property count As Integer
            Get
                Return id_list.Count
            End Get
        End Property

        ''' <summary>VIDs that have limits.</summary>
        Public Shared Function get_id_list() As List(Of String)
            Return ids("LIMIT")
        End Function
        Public Function [get](ByVal id As String) As Integer
            Return parse_stored("LIMIT", id)
        End Function

        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            vid = CUInt(nbr(chk(b, SecsItem.F_L, 2)(0)))
            id_list = New List(Of Integer)
            upper_db = New List(Of IntPtr)
            lower_db = New List(Of IntPtr)
            Dim d = DshV.find(vid)
            name = If(d Is Nothing, "", d.name)
            For Each x In chk(b(1), SecsItem.F_L).items
                chk(x, SecsItem.F_L, 3)
                id_list.Add(CInt(nbr(x(0))))
                format = chk(x(1), -1).fmt
                upper_db.Add(DshLib.alloc_value(x(1).data))
                lower_db.Add(DshLib.alloc_value(chk(x(2), format).data))
            Next
            src = b
            Return 0
        End Function
    End Class

    ''' <summary>S2F45: L,2 DATAID L,m (limits of one VID).</summary>
    Public Class DshLimitList
        Inherits DshMsgObj
        Public dataid As Long
        Public list As New List(Of DshLimit)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            dataid = nbr(chk(b, SecsItem.F_L, 2)(0))
            For Each x In chk(b(1), SecsItem.F_L).items
                Dim l As New DshLimit
                l.parse(x)
                list.Add(l)
            Next
            Return 0
        End Function
        ''' <summary>Stores the limits by VID (a VID with none loses its limits).</summary>
        Public Function [set]() As Integer
            For Each l In list
                put("LIMIT", l.vid.ToString(), If(l.count = 0, Nothing, l.src))
            Next
            Return 0
        End Function
    End Class

    ''' <summary>One VID of the S2F46 reply: L,3 VID LVACK L,n (L,2 LIMITID LIMITACK).</summary>
    Public Class DshLimitRsp
        Public vid As UInteger
        Public lvack As Integer
        Public limit_id As New List(Of Integer)
        Public limitack As New List(Of Integer)
        Public ReadOnly Property count As Integer
            Get
                Return limit_id.Count
            End Get
        End Property
        Public Sub add(ByVal id As Integer, ByVal ack As Integer)
            limit_id.Add(id)
            limitack.Add(ack)
        End Sub
    End Class

    ''' <summary>The reply of S2F46: L,2 VLAACK L,m (one DshLimitRsp per VID).</summary>
    Public Class DshLimitRspList
        Inherits DshRspBase
        Public vlaack As Integer
        Public list As New List(Of DshLimitRsp)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Public Sub New(ByVal ack As Integer)
            vlaack = ack
        End Sub
        Public Function add(ByVal vid As UInteger, ByVal lvack As Integer) As DshLimitRsp
            Dim u As New DshLimitRsp With {.vid = vid, .lvack = lvack}
            list.Add(u)
            Return u
        End Function
        Friend Overrides Function body() As SecsItem
            Return SecsItem.L(SecsItem.Bin(vlaack), SecsItem.L(list.Select(Function(u) SecsItem.L(SecsItem.U4(u.vid), SecsItem.Bin(u.lvack),
                SecsItem.L(Enumerable.Range(0, u.count).Select(Function(j) SecsItem.L(SecsItem.U1(u.limit_id(j)), SecsItem.Bin(u.limitack(j)))).ToArray()))).ToArray()))
        End Function
    End Class

    ''' <summary>
    ''' One CPNAME of S2F49 (L,2 CPNAME CEPVAL): a value (multi_flag 0, para_list(0)), a list of
    ''' L,2 CPNAME CEPVAL (multi_flag 1, para_list), or a list of values (DshERCmd.sub_list).
    ''' </summary>
    Public Class DshERCPara
        Public cp_name As String
        Public multi_flag As Integer
        Public para_list As New List(Of DshPara)
        Public count As Integer
    End Class

    Public Class DshERCData
        Public data_list As New List(Of DshPara)
        Public ReadOnly Property count As Integer
            Get
                Return data_list.Count
            End Get
        End Property
    End Class

    ''' <summary>S2F49: L,4 DATAID OBJSPEC RCMD L,n (L,2 CPNAME CEPVAL).</summary>
    Public Class DshERCmd
        Inherits DshMsgObj
        Public dataid As Long
        Public objspec As String
        Public cmd As String
        Public list As New List(Of DshERCPara)
        Public sub_list As New List(Of DshERCData)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            chk(b, SecsItem.F_L, 4)
            dataid = nbr(b(0))
            objspec = asc(b(1))
            cmd = asc(b(2))
            For Each x In chk(b(3), SecsItem.F_L).items
                Dim p As New DshERCPara With {.cp_name = asc(chk(x, SecsItem.F_L, 2)(0))}
                Dim v = x(1)
                Dim sd As DshERCData = Nothing
                If v.fmt <> SecsItem.F_L Then
                    p.para_list.Add(New DshPara(p.cp_name, v))
                ElseIf v.Count > 0 AndAlso v.items.All(Function(y) y.fmt = SecsItem.F_L) Then
                    p.multi_flag = 1
                    p.para_list = paras(v)
                Else
                    p.para_list.Add(New DshPara(p.cp_name, v))
                    If v.Count > 0 Then sd = New DshERCData With {.data_list = v.items.Select(Function(y) New DshPara(p.cp_name, chk(y, -1))).ToList()}
                End If
                p.count = If(v.fmt = SecsItem.F_L, v.Count, 1)
                list.Add(p)
                sub_list.Add(sd)
            Next
            Return 0
        End Function
    End Class

End Namespace
