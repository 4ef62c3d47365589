' Stand-in for the engine library's stream 7 and 10 classes: process programs (stored in "PP" / "FPP") and terminal messages.
Namespace DshEngClass

    ''' <summary>S7F1: L,2 PPID LENGTH.</summary>
    Public Class DshPPI
        Inherits DshMsgObj
        Public id As String
        Public length As Long
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            id = asc(chk(b, SecsItem.F_L, 2)(0))
            length = nbr(b(1))
            Return 0
        End Function
    End Class

    ''' <summary>A process program (S7F3: L,2 PPID PPBODY), stored in "PP" by PPID.</summary>
    Public Class DshPP
        Inherits DshMsgObj
        Public ppid As String
        Public ppbody As String
        Private src As SecsItem

        ''' <summary>PPIDs stored.</summary>
        Public Shared Function get_id_list() As List(Of String)
            Return ids("PP")
        End Function
        Public Function [get](ByVal id As String) As Integer
            Return parse_stored("PP", id)
        End Function
        Public Function [set]() As Integer
            put("PP", ppid, src)
            Return 0
        End Function
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            ppid = asc(chk(b, SecsItem.F_L, 2)(0))
            ppbody = chk(b(1), -1).ToString()
            src = b
            Return 0
        End Function
    End Class

    Public Class DshFppCcode
        Public ccode As IntPtr
        Public ccode_format As Integer
        Public ccode_size As Integer
        Public para_list As New List(Of DshPara)
        Public ReadOnly Property para_count As Integer
            Get
                Return para_list.Count
            End Get
        End Property
    End Class

    ''' <summary>A formatted process program (S7F23: L,4 PPID MDLN SOFTREV L,c (L,2 CCODE L,p PPARM)), stored in "FPP" by PPID.</summary>
    Public Class DshFPP
        Inherits DshMsgObj
        Public fppid As String
        Public name As String
        Public mdln As String
        Public softrev As String
        Public state As Integer
        Public ccode_list As New List(Of DshFppCcode)
        Private src As SecsItem
        Public ReadOnly Property ccode_count As Integer
            Get
                Return ccode_list.Count
            End Get
        End Property

        ''' <summary>PPIDs of the stored formatted programs.</summary>
        Public Shared Function get_id_list() As List(Of String)
            Return ids("FPP")
        End Function
        Public Function [get](ByVal id As String) As Integer
            Return parse_stored("FPP", id)
        End Function
        Public Function [set]() As Integer
            put("FPP", fppid, src)
            Return 0
        End Function
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            fppid = asc(chk(b, SecsItem.F_L, 4)(0))
            name = fppid
            mdln = asc(b(1))
            softrev = asc(b(2))
            ccode_list = New List(Of DshFppCcode)
            For Each c In chk(b(3), SecsItem.F_L).items
                Dim cc = chk(chk(c, SecsItem.F_L, 2)(0), -1)
                ccode_list.Add(New DshFppCcode With {.ccode = DshLib.alloc_value(cc.data), .ccode_format = cc.fmt, .ccode_size = cc.Count,
                    .para_list = chk(c(1), SecsItem.F_L).items.Select(Function(p) New DshPara("", chk(p, -1))).ToList()})
            Next
            src = b
            Return 0
        End Function
    End Class

    Public Structure TPP_INFO
        Public ppid As IntPtr
        Public ppbody As IntPtr
    End Structure

    Public Structure TERR_INFO
        Public errcode As Integer
        Public errtext As IntPtr
    End Structure

    Public Class DshStrList
        Public list As New List(Of String)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
    End Class

    Public Class DshS7F2Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(7, 2)
        End Sub
    End Class
    Public Class DshS7F4Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(7, 4)
        End Sub
    End Class
    Public Class DshS7F24Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(7, 24)
        End Sub
    End Class

    ''' <summary>S10F3: L,2 TID TEXT.</summary>
    Public Class DshTermMsg
        Inherits DshMsgObj
        Public tid As Integer
        Public text As String
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            tid = CInt(nbr(chk(b, SecsItem.F_L, 2)(0)))
            text = asc(b(1))
            Return 0
        End Function
    End Class

    ''' <summary>S10F5: L,2 TID L,n TEXT.</summary>
    Public Class DshTermMultiMsg
        Inherits DshMsgObj
        Public tid As Integer
        Public list As New List(Of String)
        Public ReadOnly Property count As Integer
            Get
                Return list.Count
            End Get
        End Property
        Protected Friend Overrides Function parse(ByVal b As SecsItem) As Integer
            tid = CInt(nbr(chk(b, SecsItem.F_L, 2)(0)))
            list = chk(b(1), SecsItem.F_L).items.Select(AddressOf asc).ToList()
            Return 0
        End Function
    End Class

    Public Class DshS10F4Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(10, 4)
        End Sub
    End Class
    Public Class DshS10F6Response
        Inherits DshResponse
        Public Sub New()
            MyBase.New(10, 6)
        End Sub
    End Class

End Namespace
