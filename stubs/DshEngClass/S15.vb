' Stand-in for the engine library's recipe management classes (S15F3 / F5 / F13 / F17, SEMI E42),
' with the recipe store ("RCP").
Namespace DshEngClass

    ''' <summary>S15F3: L,2 &lt;RMNSSPEC&gt; &lt;RMNSCMD&gt;</summary>
    Public Class DshRecipeNameAction
        Inherits DshDisp
        Public rmnsspec As String = ""
        Public rmnscmd As Long
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Dim b = chk(SecsItem.FromMsg(smsg), SecsItem.F_L, 2)
                rmnsspec = asc(b(0))
                rmnscmd = nbr(b(1))
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function
    End Class

    ''' <summary>S15F5: L,2 &lt;RMNSSPEC&gt; &lt;RMNEWNS&gt;: the stored recipe rmnsspec is renamed rmnewns.</summary>
    Public Class DshRecipeRename
        Inherits DshDisp
        Public rmnsspec As String = ""
        Public rmnewns As String = ""
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Dim b = chk(SecsItem.FromMsg(smsg), SecsItem.F_L, 2)
                rmnsspec = asc(b(0))
                rmnewns = asc(b(1))
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function

        ''' <summary>0, or -1 when there is no such recipe or the new name is empty or taken.</summary>
        Public Function do_rename() As Integer
            SyncLock DshStore.sync
                Dim t = DshStore.table("RCP")
                If Not t.ContainsKey(rmnsspec) OrElse rmnewns = "" OrElse t.ContainsKey(rmnewns) Then Return -1
                Dim r = CType(t(rmnsspec), DshJobRec)
                r.body.items(2) = SecsItem.A(rmnewns)
                t.Remove(rmnsspec)
                t(rmnewns) = r
            End SyncLock
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' S15F13: L,5 &lt;DATAID&gt; &lt;RCPUPDT&gt; &lt;RCPSPEC&gt; L,m &lt;L,2 RCPATTRID RCPATTRDATA&gt;
    ''' &lt;RCPBODY&gt;. Stored in table "RCP" by rcpid.
    ''' </summary>
    Public Class DshRecipe
        Inherits DshDisp
        Public dataid As Long
        Public rcpupdt As Boolean
        Public rcpid As String = ""
        Public attr_name, attr_value As String()
        Public attr_count As Integer
        Public rcpbody As String = ""
        Private body As SecsItem

        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                parse(SecsItem.FromMsg(smsg))
                Return 0
            Catch ex As FormatException
                Return -1
            End Try
        End Function

        Private Sub parse(ByVal b As SecsItem)
            chk(b, SecsItem.F_L, 5)
            dataid = nbr(b(0))
            rcpupdt = nbr(b(1)) <> 0
            rcpid = asc(b(2))
            attr_name = arr(b(3), Function(x) asc(chk(x, SecsItem.F_L, 2)(0)))
            attr_value = arr(b(3), Function(x) x(1).ToString())
            attr_count = attr_name.Length
            If b(4).fmt = SecsItem.F_L Then Throw New FormatException("RCPBODY")
            rcpbody = b(4).ToString()
            body = b
        End Sub

        ''' <summary>Stores (creates or replaces) the recipe. -1 when it has no id.</summary>
        Public Function [set]() As Integer
            If rcpid = "" Then Return -1
            store_put("RCP", rcpid, body, 0)
            Return 0
        End Function

        ''' <summary>The ids of the stored recipes.</summary>
        Public Shared Function ids() As List(Of String)
            Return store_ids("RCP")
        End Function

        ''' <summary>Loads the stored recipe id into the fields. 0, or -1 when there is none.</summary>
        Public Function load(ByVal id As String) As Integer
            Dim r = store_get("RCP", id)
            If r Is Nothing Then Return -1
            parse(r.body)
            Return 0
        End Function
    End Class

    ''' <summary>S15F17: L,2 &lt;RCPSPEC&gt; &lt;RCPSECCODE&gt;; rcpbody is the stored body ("" when none).</summary>
    Public Class DshRecipeRetrieve
        Inherits DshDisp
        Public rcpid As String = ""
        Public rcpseccode As Long
        Public rcpbody As String = ""
        Public Function decode(ByRef smsg As DSHMSG) As Integer
            Try
                Dim b = chk(SecsItem.FromMsg(smsg), SecsItem.F_L, 2)
                rcpid = asc(b(0))
                rcpseccode = nbr(b(1))
            Catch ex As FormatException
                Return -1
            End Try
            Dim r As New DshRecipe
            If r.load(rcpid) = 0 Then rcpbody = r.rcpbody
            Return 0
        End Function
    End Class

    Public Class DshS15Rsp
        Inherits DshErrRsp
        Public rmack As Integer
        Public Sub New(ByVal rmack As Integer)
            Me.rmack = rmack
        End Sub
    End Class

    ''' <summary>The S15F18 data: the recipe body (sent as ASCII; kind is 1) and the RMACK.</summary>
    Public Class DshRcpS15F18Rsp
        Inherits DshErrRsp
        Public rmack As Integer
        Public rcpbody As String = ""
        Public Sub set_init_info(ByVal kind As Integer, ByVal body As String, ByVal rmack As Integer)
            rcpbody = body
            Me.rmack = rmack
        End Sub
        Public Sub add_err(ByVal code As Integer, ByVal text As String)
            add_error(code, text)
        End Sub
    End Class

    ''' <summary>S15F4: L,2 &lt;RMACK&gt; L,p &lt;L,2 ERRCODE ERRTEXT&gt;</summary>
    Public Class DshS15F4Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS15Rsp) As Integer
            Return reply(trid, 15, 4, rsp.status(SecsItem.U1(rsp.rmack)))
        End Function
    End Class

    ''' <summary>S15F6: as S15F4.</summary>
    Public Class DshS15F6Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS15Rsp) As Integer
            Return reply(trid, 15, 6, rsp.status(SecsItem.U1(rsp.rmack)))
        End Function
    End Class

    ''' <summary>S15F14: as S15F4.</summary>
    Public Class DshS15F14Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshS15Rsp) As Integer
            Return reply(trid, 15, 14, rsp.status(SecsItem.U1(rsp.rmack)))
        End Function
    End Class

    ''' <summary>S15F18: L,2 &lt;RCPBODY&gt; L,2 &lt;RMACK&gt; L,p &lt;errors&gt;</summary>
    Public Class DshS15F18Response
        Inherits DshDisp
        Public Function response(ByVal trid As UInteger, ByVal rsp As DshRcpS15F18Rsp) As Integer
            Return reply(trid, 15, 18, SecsItem.L(SecsItem.A(rsp.rcpbody), rsp.status(SecsItem.U1(rsp.rmack))))
        End Function
    End Class

End Namespace
