' Stand-in for the engine library's variable, CE and report classes, written from the program's
' callers: they read and change the variables that DshEngine loaded from equip.cnf.

Namespace DshEngClass

    ''' <summary>A variable of any kind: id list, name, format and value (value points at its data bytes).</summary>
    Public Class DshV
        Implements IDisposable
        Protected kind As String = Nothing
        Public id As UInteger
        Public name As String = ""
        Public format As Integer
        Public size As Integer
        Public value As IntPtr = IntPtr.Zero

        Public Sub New()
        End Sub

        Public Sub New(ByVal id As UInteger)
            set_id(id)
        End Sub

        Protected Function defs() As List(Of DshVarDef)
            SyncLock DshStore.sync
                Return DshStore.table("V").Values.Cast(Of DshVarDef)().Where(Function(d) kind Is Nothing OrElse d.kind = kind).OrderBy(Function(d) d.id).ToList()
            End SyncLock
        End Function

        Public ReadOnly Property id_count As Integer
            Get
                Return defs().Count
            End Get
        End Property

        Public Function get_id_list(ByVal ids As UInteger(), ByVal names As String(), ByVal count As Integer) As Integer
            Dim l = defs()
            Dim n = Math.Min(count, l.Count)
            For i As Integer = 0 To n - 1
                ids(i) = l(i).id
                If names IsNot Nothing Then names(i) = l(i).name
            Next
            Return n
        End Function

        Public Shared Function find(ByVal id As UInteger) As DshVarDef
            Dim o As Object = Nothing
            SyncLock DshStore.sync
                DshStore.table("V").TryGetValue(id.ToString(), o)
            End SyncLock
            Return CType(o, DshVarDef)
        End Function

        ''' <summary>Points this object at another variable and reads it. -1 when id is not defined.</summary>
        Public Function set_id(ByVal id As UInteger) As Integer
            Me.id = id
            free_value()
            Dim d = find(id)
            If d Is Nothing OrElse (kind IsNot Nothing AndAlso d.kind <> kind) Then
                name = ""
                Return -1
            End If
            name = d.name
            format = d.value.fmt
            size = d.value.Count
            value = DshLib.alloc_value(d.value.data)
            Return 0
        End Function

        ''' <summary>Sets the value in the variable's own format. -1 when the variable is not defined.</summary>
        Public Function set_value(ByVal v As Object) As Integer
            Dim d = find(id)
            If d Is Nothing Then Return -1
            Dim it As SecsItem
            Try
                If TypeOf v Is SecsItem Then
                    it = CType(v, SecsItem)
                ElseIf d.value.fmt = SecsItem.F_A OrElse d.value.fmt = SecsItem.F_J Then
                    it = SecsItem.A(Convert.ToString(v))
                Else
                    it = SecsItem.N(d.value.fmt, v)
                End If
            Catch ex As Exception
                Return -2
            End Try
            SyncLock DshStore.sync
                d.value = it
            End SyncLock
            Return set_id(id)
        End Function

        ''' <summary>The current value as an item (for messages).</summary>
        Public Shared Function item_of(ByVal id As UInteger) As SecsItem
            Dim d = find(id)
            Return If(d Is Nothing, SecsItem.L(), d.value)
        End Function

        Private Sub free_value()
            If value <> IntPtr.Zero Then Marshal.FreeCoTaskMem(value)
            value = IntPtr.Zero
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            free_value()
        End Sub
    End Class

    Public Class DshSV
        Inherits DshV
        Public Sub New()
            kind = "SV"
        End Sub
        Public Sub New(ByVal id As UInteger)
            kind = "SV"
            set_id(id)
        End Sub
    End Class

    Public Class DshEC
        Inherits DshV
        Public Sub New()
            kind = "EC"
        End Sub
        Public Sub New(ByVal id As UInteger)
            kind = "EC"
            set_id(id)
        End Sub
    End Class

    Public Class DshDV
        Inherits DshV
        Public Sub New()
            kind = "DV"
        End Sub
        Public Sub New(ByVal id As UInteger)
            kind = "DV"
            set_id(id)
        End Sub
    End Class

    ''' <summary>A CE, report or alarm of equip.cnf by id: name and links.</summary>
    Public Class DshIdObj
        Implements IDisposable
        Public id As UInteger
        Public name As String = ""
        Public links As New List(Of UInteger)

        Protected Sub New(ByVal tbl As String, ByVal id As UInteger)
            Me.id = id
            Dim o As Object = Nothing
            SyncLock DshStore.sync
                DshStore.table(tbl).TryGetValue(id.ToString(), o)
            End SyncLock
            If o IsNot Nothing Then
                name = CType(o, DshIdDef).name
                links = New List(Of UInteger)(CType(o, DshIdDef).links)
            End If
        End Sub

        Public Shared Function ids(ByVal tbl As String) As List(Of UInteger)
            SyncLock DshStore.sync
                Return DshStore.table(tbl).Values.Cast(Of DshIdDef)().Select(Function(d) d.id).OrderBy(Function(x) x).ToList()
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DshCE
        Inherits DshIdObj
        Public Sub New(ByVal ceid As UInteger)
            MyBase.New("CE", ceid)
        End Sub

        ''' <summary>The CE with its linked reports and their variables' current values.</summary>
        Public Function content() As DshCeContent
            Dim c As New DshCeContent(id)
            For Each rpid In links
                c.rp_list.Add(New DshRpContent(rpid))
            Next
            Return c
        End Function

        ''' <summary>
        ''' Sends the CE as S6F11 with its linked reports and their variables' values, as
        ''' DshEngine.send_msg does (block or not). content receives what was sent.
        ''' </summary>
        Public Function send(ByVal block As Boolean, ByRef content As DshCeContent, ByVal callback As Action(Of Integer, SecsItem)) As Integer
            Dim eng = DshEngine.cur
            If eng Is Nothing Then Return -1
            content = Me.content()
            Dim rps As New List(Of SecsItem)
            For Each rc In content.rp_list
                Dim vs As New List(Of SecsItem)
                For Each v In rc.v_list
                    vs.Add(DshV.item_of(v.vid))
                Next
                rps.Add(SecsItem.L(SecsItem.U4(rc.rpid), SecsItem.L(vs.ToArray())))
            Next
            Dim dataid = CUInt(Threading.Interlocked.Increment(eng.last_dataid))
            Dim body = SecsItem.L(SecsItem.U4(dataid), SecsItem.U4(id), SecsItem.L(rps.ToArray()))
            Return eng.send_msg(6, 11, body, True, block, Nothing, callback)
        End Function
    End Class

    Public Class DshReport
        Inherits DshIdObj
        Public Sub New(ByVal rpid As UInteger)
            MyBase.New("RP", rpid)
        End Sub
    End Class

    ''' <summary>One variable's value in a report; a list value has its elements in v_L_list.</summary>
    Public Class DshV_Value
        Public vid As UInteger
        Public format As Integer
        Public size As Integer
        Public count As Integer
        Public value As IntPtr = IntPtr.Zero
        Public v_L_list As New DshV_ValueList

        Public Sub New(ByVal vid As UInteger, ByVal it As SecsItem)
            Me.vid = vid
            format = it.fmt
            If it.fmt = SecsItem.F_L Then
                count = it.items.Count
                For Each x In it.items
                    v_L_list.list.Add(New DshV_Value(vid, x))
                Next
            Else
                size = it.Count
                count = it.Count
                value = DshLib.alloc_value(it.data)
            End If
        End Sub
    End Class

    Public Class DshV_ValueList
        Public list As New List(Of DshV_Value)
    End Class

    ''' <summary>A report with the current values of its variables.</summary>
    Public Class DshRpContent
        Public rpid As UInteger
        Public v_list As New List(Of DshV_Value)

        Public Sub New(ByVal rpid As UInteger)
            Me.rpid = rpid
            For Each vid In New DshReport(rpid).links
                v_list.Add(New DshV_Value(vid, DshV.item_of(vid)))
            Next
        End Sub

        Public ReadOnly Property count As Integer
            Get
                Return v_list.Count
            End Get
        End Property
    End Class

    ''' <summary>What an S6F11 of ceid carried.</summary>
    Public Class DshCeContent
        Public ceid As UInteger
        Public rp_list As New List(Of DshRpContent)

        Public Sub New(ByVal ceid As UInteger)
            Me.ceid = ceid
        End Sub

        Public ReadOnly Property count As Integer
            Get
                Return rp_list.Count
            End Get
        End Property
    End Class

End Namespace
