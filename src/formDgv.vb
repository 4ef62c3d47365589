Imports DshEngClass
Imports DshDgvLib

''' <summary>
''' The one grid window of grbOperation. kind chooses what it shows (the constants below, in the
''' order of titles); each window type that formMain opens is a formDgv of one kind (formWindows.vb).
''' Closing it gives formMain's button back.
''' </summary>
Public Class formDgv
    ''' <summary>
    ''' Background of the column headers of the grids that show_data builds. CLM0_BACK_COLOR below
    ''' colours column 0, the 番号 column of row numbers.
    ''' </summary>
    Public Shared ReadOnly CLM_HEADER_BACK_COLOR As Color = Color.LightSteelBlue
    Public Shared ReadOnly CLM0_BACK_COLOR As Color = Color.LightYellow

    ''' <summary>
    ''' Each kind is an index into titles, class_names and headers, and into the button array in
    ''' formDgv_FormClosed, so all four must keep the same order. K_EC to K_V form a range that
    ''' show_data, selected_key, list_rows and log_entry treat as the value kinds.
    ''' </summary>
    Public Const K_EC As Integer = 0, K_SV As Integer = 1, K_DV As Integer = 2, K_V As Integer = 3
    Public Const K_TRACE As Integer = 4, K_LIMIT As Integer = 5, K_CE As Integer = 6, K_RP As Integer = 7
    Public Const K_AL As Integer = 8, K_PP As Integer = 9, K_FPP As Integer = 10, K_RCP As Integer = 11
    Public Const K_S10F1 As Integer = 12, K_SENDREQ As Integer = 13, K_CAR As Integer = 14, K_SUBST As Integer = 15
    Public Const K_CJ As Integer = 16, K_PRJ As Integer = 17, K_SPOOL As Integer = 18

    ''' <summary>
    ''' Window title of each kind, indexed by the K_ constants.
    ''' </summary>
    Public Shared ReadOnly titles As String() = {"EC", "SV", "DV", "V", "SVﾄﾚｰｽ情報", "変数ﾘﾐｯﾄ情報", "CEｲﾍﾞﾝﾄ情報", _
        "RPﾚﾎﾟｰﾄ情報", "ALｱﾗｰﾑ情報", "PP情報(S7F3)", "FPP情報", "RCPﾚｼﾋﾟ情報", "端末Msg(S10F1)", "1次Msg送信", _
        "CARｷｬﾘｱ情報", "Substrate情報", "CJ情報", "PRJ情報", "ｽﾌﾟｰﾙ情報"}
    ''' <summary>The engine class whose objects each kind shows ("" where it shows none); formDebug offers these.</summary>
    Public Shared ReadOnly class_names As String() = {"DshEC", "DshSV", "DshDV", "DshV", "DshTrace", "DshLimit", "DshCE", _
        "DshReport", "DshAlarm", "DshPP", "DshFPP", "DshRecipe", "", "", "DshCar", "DshSubst", "DshCj", "DshPrj", "DshSpool"}
    ''' <summary>Columns after 番号; the first is the key of the row.</summary>
    Private Shared ReadOnly headers As String()() = { _
        New String() {"ID", "名前", "ﾌｫｰﾏｯﾄ", "値"}, New String() {"ID", "名前", "ﾌｫｰﾏｯﾄ", "値"}, _
        New String() {"ID", "名前", "ﾌｫｰﾏｯﾄ", "値"}, New String() {"ID", "名前", "ﾌｫｰﾏｯﾄ", "値"}, _
        New String() {"TRID", "DSPER", "TOTSMP", "SVID"}, New String() {"VID", "名前", "LIMITID"}, _
        New String() {"CEID", "名前", "RPID"}, New String() {"RPID", "名前", "VID"}, _
        New String() {"ALID", "名前", "ALCD", "状態"}, New String() {"PPID", "PPBODY"}, _
        New String() {"PPID", "MDLN", "SOFTREV", "CCODE数"}, New String() {"RCPID", "RCPBODY"}, New String() {}, _
        New String() {"Msg", "名前"}, New String() {"CARID", "SLOT数", "LOCATION"}, New String() {"SUBSTID", "LOTID"}, _
        New String() {"CJID", "状態"}, New String() {"PRJID", "状態", "RCPID"}, New String() {"STREAM", "FUNCTION"}}

    ''' <summary>
    ''' Set once by the constructor. It picks the grid layout, which send buttons appear, and which
    ''' formMain button is enabled again on close.
    ''' </summary>
    Private kind As Integer
    ''' <summary>
    ''' Set only for the value kinds K_EC to K_V. btnRefresh_Click checks whether it is Nothing to
    ''' choose its refresh path.
    ''' </summary>
    Private dgv_v As class_dgv_v = Nothing
    ''' <summary>
    ''' Draws the grid for every other kind. It is reused on each refresh, and InitSet clears its
    ''' rows and columns before the grid is drawn again.
    ''' </summary>
    Private class_dgv As New DshDgv

    ''' <summary>
    ''' kind is stored after InitializeComponent and first read in Load, so the layout is chosen
    ''' there and not while the controls are built.
    ''' </summary>
    Public Sub New(ByVal kind As Integer)
        InitializeComponent()
        Me.kind = kind
    End Sub

    Private Sub formDgv_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Only four kinds get a send button. For K_AL a second button appears, and btnSend_Click
        ' tells the two apart by sender: btnSend passes 1 and btnSend2 passes 0.
        btnSend.Visible = (kind = K_CE OrElse kind = K_AL OrElse kind = K_S10F1 OrElse kind = K_SENDREQ)
        btnSend.Text = If(kind = K_CE, "S6F11送信", If(kind = K_AL, "ｾｯﾄ(S5F1)", "送信"))
        btnSend2.Visible = (kind = K_AL)
        ' The terminal-message window has no engine data to reload.
        btnRefresh.Visible = (kind <> K_S10F1)
        ' K_S10F1 is a text entry, not a grid. The grid is hidden and the window shrinks to fit
        ' the text box.
        If kind = K_S10F1 Then
            dgv.Visible = False
            txtText.Visible = True
            Me.Text = titles(kind)
            Me.ClientSize = New Size(408, 56)
        Else
            show_data()
        End If
    End Sub

    ''' <summary>
    ''' Value kinds are drawn by class_dgv_v. Every other kind is rebuilt from list_rows on each
    ''' call, and the selected row is kept when it still exists.
    ''' </summary>
    Private Sub show_data()
        If kind <= K_V Then
            dgv_v = New class_dgv_v(formMain.fm, Me, dgv, kind)
            dgv_v.show_data()
        Else
            Me.Text = titles(kind)
            ' Read before InitSet clears the grid, so a refresh can put the cursor back on the
            ' same row.
            Dim sel As Integer = If(dgv.CurrentRow Is Nothing, 0, dgv.CurrentRow.Index)
            Dim rows As List(Of String()) = list_rows(kind)
            ' 番号 is put in front, so column i of the grid shows element i-1 of a row.
            Dim hd As String() = New String() {"番号"}.Concat(headers(kind)).ToArray()
            Dim sizes(hd.Length - 1) As Integer
            Dim align(hd.Length - 1) As DataGridViewContentAlignment
            For i As Integer = 0 To hd.Length - 1
                Dim c As Integer = i - 1
                ' Width is in characters: the larger of twice the header length and the longest
                ' cell, plus 2, capped at 48. Column 0 counts 3 per row, and with no rows
                ' DefaultIfEmpty gives 0. Example: header 名前 (2 chars) gives 4, and a longest name
                ' of 10 gives max(4,10)+2 = 12. 番号 with rows gives max(4,3)+2 = 6.
                sizes(i) = Math.Min(48, Math.Max(hd(i).Length * 2, rows.Select(Function(r) If(c < 0, 3, Len(r(c)))).DefaultIfEmpty(0).Max()) + 2)
                align(i) = If(i = 0, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft)
            Next
            ' Makes at least one row, so an empty list can still show ---. Characters are 8 pixels
            ' wide and rows 16 pixels high, with at most 40 rows visible before a scroll bar
            ' appears.
            class_dgv.InitSet(dgv, hd.Length, Math.Max(rows.Count, 1), 8, 16, 40)
            class_dgv.SetHeaderColumnSize(sizes, hd)
            class_dgv.SetColumnAlignment(align)
            class_dgv.SetColumnHeaderBackColor(CLM_HEADER_BACK_COLOR)
            class_dgv.SetColor(Color.White, Color.Black)
            class_dgv.Draw()
            If rows.Count = 0 Then class_dgv.PutCellData(0, 0, "---")
            For i As Integer = 0 To rows.Count - 1
                ' The row number is 1-based and goes in front of the row's own columns.
                class_dgv.PutRowData(i, New String() {(i + 1).ToString}.Concat(rows(i)).ToArray())
            Next
            ' The form fits itself around the grid with a 4 pixel margin, and the grid keeps its
            ' own size.
            class_dgv.AdjustFormSize(Me, 4, 4, True, False)
            class_dgv.SetColumnColor(0, CLM0_BACK_COLOR, Color.Black)
            ' sel is checked against the new row count because the list may have shrunk. With an
            ' empty list, 0 < 0 fails and no cell is selected.
            If sel < rows.Count Then dgv.CurrentCell = dgv.Rows(sel).Cells(0)
        End If
        ' On both paths the client width never drops below 360 pixels, and the height is left as
        ' it is.
        Me.ClientSize = New Size(Math.Max(Me.ClientSize.Width, 360), Me.ClientSize.Height)
    End Sub

    ''' <summary>The key of the chosen row (ID column), or Nothing.</summary>
    Private Function selected_key() As String
        If dgv.CurrentRow Is Nothing Then Return Nothing
        ' For the value kinds the key is read from column 2 of the class_dgv_v grid. For all other
        ' kinds it comes from column 1, the first column after 番号.
        Return CStr(dgv.CurrentRow.Cells(If(kind <= K_V, 2, 1)).Value)
    End Function

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefresh.Click
        ' Value grids refresh in place through dgv_v, and the other grid kinds are rebuilt. The
        ' K_S10F1 window has nothing to refresh.
        If dgv_v IsNot Nothing Then
            dgv_v.refresh_dgv()
        ElseIf kind <> K_S10F1 Then
            show_data()
        End If
    End Sub

    Private Sub btnLog_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLog.Click
        Dim key As String = selected_key()
        ' The text window logs its typed text instead of a row.
        If kind = K_S10F1 Then
            formMain.fm.OutLog("  S10F1 text = " & txtText.Text)
        ElseIf key IsNot Nothing Then
            log_entry(kind, key)
        End If
    End Sub

    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click, btnSend2.Click
        Dim key As String = selected_key()
        ' Send mode 1 makes the send wait for the reply (ﾌﾞﾛｯｸﾓｰﾄﾞ).
        Dim block As Boolean = formMain.fm.get_msg_send_mode() = 1
        Dim ei As Integer
        Dim rep As SecsItem = Nothing
        ' Nothing is sent without a current engine. Every kind except K_S10F1 also needs a
        ' selected row.
        If DshEngine.cur Is Nothing OrElse (key Is Nothing AndAlso kind <> K_S10F1) Then Exit Sub
        Select Case kind
            Case K_CE
                Dim content As DshCeContent = Nothing
                ' The send may fill content, and content is logged only when it is left set. The
                ' S6F12 reply is logged by reply_logger whenever it arrives.
                ei = New DshCE(CUInt(key)).send(block, content, reply_logger("S6F12"))
                formMain.fm.OutLog("  S6F11 send ei = " & ei.ToString)
                If content IsNot Nothing Then disp_ce_info.disp_DshCeContent(content)
            Case K_AL
                Dim al As New DshAlarm(CUInt(key))
                ' The alarm is built from the key. Afterwards show_data redraws the list so that
                ' the 状態 column shows the alarm's on_off after the send.
                ei = al.send(If(sender Is btnSend, 1, 0), block, reply_logger("S5F2"))
                formMain.fm.OutLog("  S5F1 send ei = " & ei.ToString)
                disp_alarm.disp_S5F1(al)
                show_data()
            Case K_S10F1
                ' The S10F1 body is a list holding a binary 0 and the typed text.
                ei = DshEngine.cur.send_msg(10, 1, SecsItem.L(SecsItem.Bin(0), SecsItem.A(txtText.Text)), True, block, rep, reply_logger("S10F2"))
                formMain.fm.OutLog("  S10F1 send ei = " & ei.ToString & " text = " & txtText.Text)
            Case K_SENDREQ
                Dim body As SecsItem = Nothing
                ' Only S1F13 gets a body, built by the engine. S1F1 and S2F17 are sent with
                ' Nothing.
                If key = "S1F13" Then body = DshEngine.cur.s1f13_body()
                ' Stream and function are parsed from the key. For example, "S2F17" becomes
                ' "2F17", which splits into {"2","17"}, and the logged reply name is S2F18.
                Dim sf As String() = key.Substring(1).Split("F"c)
                ei = DshEngine.cur.send_msg(CInt(sf(0)), CInt(sf(1)), body, True, block, rep, reply_logger("S" & sf(0) & "F" & (CInt(sf(1)) + 1).ToString))
                formMain.fm.OutLog("  " & key & " send ei = " & ei.ToString)
        End Select
    End Sub

    ''' <summary>
    ''' Logs the host's reply (block or not), after the send's own lines. The line is posted to
    ''' formMain's thread: the engine's receiving thread must not wait on a window thread that may
    ''' itself be waiting for a reply (ﾌﾞﾛｯｸﾓｰﾄﾞ).
    ''' </summary>
    Private Shared Function reply_logger(ByVal name As String) As Action(Of Integer, SecsItem)
        ' name is captured separately for each call. A Nothing reply logs st alone; otherwise the
        ' reply's SML follows on a new line.
        Return Sub(st As Integer, rep As SecsItem) formMain.fm.BeginInvoke(New Action(Sub() formMain.fm.OutLog("  " & name & " reply st = " & st.ToString & If(rep Is Nothing, "", vbLf & rep.ToSml()))))
    End Function

    ''' <summary>The rows of a kind as the engine holds them now; the first column is the key.</summary>
    Public Shared Function list_rows(ByVal kind As Integer) As List(Of String())
        Dim rows As New List(Of String())
        Select Case kind
            ' Value kinds pick their class by kind, take its id count and id list, then read each
            ' id through a plain DshV.
            Case K_EC To K_V
                ' Indexing this array by kind works only because K_EC to K_V are 0 to 3, in this
                ' same order.
                Dim v As DshV = New DshV() {New DshEC, New DshSV, New DshDV, New DshV}(kind)
                Dim n As Integer = v.id_count
                ' Dim ids(n) makes n+1 elements, and only the first n are read.
                Dim ids(n) As UInteger
                v.get_id_list(ids, Nothing, n)
                For i As Integer = 0 To n - 1
                    Dim x As New DshV(ids(i))
                    rows.Add(New String() {ids(i).ToString, x.name, HSMS.get_ic_name(x.format), DshLib.ptr_to_string(x.value, x.format)})
                    x.Dispose()
                Next
            Case K_CE
                ' CE and AL rows come from formMain's id lists, which also supply the names.
                Dim l As DshIdList = formMain.fm.ceid_list
                For i As Integer = 0 To l.count - 1
                    rows.Add(New String() {l.id_list(i).ToString, l.name_list(i), String.Join(" ", New DshCE(l.id_list(i)).links)})
                Next
            Case K_RP
                For Each id As UInteger In DshIdObj.ids("RP")
                    Dim rp As New DshReport(id)
                    rows.Add(New String() {id.ToString, rp.name, String.Join(" ", rp.links)})
                Next
            Case K_AL
                Dim l As DshIdList = formMain.fm.alid_list
                For i As Integer = 0 To l.count - 1
                    Dim al As New DshAlarm(l.id_list(i))
                    ' ALCD is shown as two hex digits, e.g. 5 as 0x05. on_off 1 shows ON and any
                    ' other value shows OFF.
                    rows.Add(New String() {l.id_list(i).ToString, l.name_list(i), "0x" & al.alcd.ToString("x2"), If(al.on_off = 1, "ON", "OFF")})
                Next
            Case K_TRACE
                For Each id As String In DshTrace.get_id_list()
                    ' The stored kinds are loaded one at a time through load_obj, using the ids
                    ' that their class lists.
                    Dim o As DshTrace = CType(load_obj(kind, id), DshTrace)
                    rows.Add(New String() {id, o.dsper, o.totsmp.ToString, String.Join(" ", o.svid_list)})
                Next
            Case K_LIMIT
                For Each id As String In DshLimit.get_id_list()
                    Dim o As DshLimit = CType(load_obj(kind, id), DshLimit)
                    rows.Add(New String() {id, o.name, String.Join(" ", o.id_list)})
                Next
            Case K_PP
                For Each id As String In DshPP.get_id_list()
                    rows.Add(New String() {id, CType(load_obj(kind, id), DshPP).ppbody})
                Next
            Case K_FPP
                For Each id As String In DshFPP.get_id_list()
                    Dim o As DshFPP = CType(load_obj(kind, id), DshFPP)
                    rows.Add(New String() {id, o.mdln, o.softrev, o.ccode_count.ToString})
                Next
            Case K_RCP
                For Each id As String In DshRecipe.ids()
                    rows.Add(New String() {id, CType(load_obj(kind, id), DshRecipe).rcpbody})
                Next
            Case K_CAR
                For Each id As String In DshCar.get_id_list()
                    Dim o As DshCar = CType(load_obj(kind, id), DshCar)
                    rows.Add(New String() {id, o.slot_count.ToString, o.location})
                Next
            Case K_SUBST
                For Each id As String In DshSubst.get_id_list()
                    rows.Add(New String() {id, CType(load_obj(kind, id), DshSubst).lot_id})
                Next
            Case K_CJ
                For Each id As String In DshCj.ids()
                    rows.Add(New String() {id, CType(load_obj(kind, id), DshCj).state.ToString})
                Next
            Case K_PRJ
                For Each id As String In DshPrj.ids()
                    Dim o As DshPrj = CType(load_obj(kind, id), DshPrj)
                    rows.Add(New String() {id, o.state.ToString, o.rcpid})
                Next
            Case K_SPOOL
                ' One row per stream of a single DshSpool. The key column is the stream number,
                ' which log_entry ignores for this kind.
                For Each u As DshSpoolSF In New DshSpool().list
                    rows.Add(New String() {u.stream.ToString, String.Join(" ", u.func_list)})
                Next
            ' A fixed list. The key is the message name that btnSend_Click parses into stream and
            ' function.
            Case K_SENDREQ
                rows.Add(New String() {"S1F1", "Are You There"})
                rows.Add(New String() {"S1F13", "Establish Communications Request"})
                rows.Add(New String() {"S2F17", "Date and Time Request"})
        End Select
        Return rows
    End Function

    ''' <summary>Logs one entry of a kind with the disp_* helper of its class.</summary>
    Public Shared Sub log_entry(ByVal kind As Integer, ByVal key As String)
        ' Keys arrive as strings. Numeric kinds convert them with CUInt; the stored kinds pass
        ' them to load_obj unchanged.
        Select Case kind
            Case K_EC To K_V
                disp_ce_info.disp_DshV_Value(New DshV_Value(CUInt(key), DshV.item_of(CUInt(key))), 0, 0)
            Case K_CE
                disp_ce_info.disp_DshCeContent(New DshCE(CUInt(key)).content())
            Case K_RP
                disp_ce_info.disp_DshRpContent(New DshRpContent(CUInt(key)))
            Case K_AL
                disp_alarm.disp_S5F1(New DshAlarm(CUInt(key)))
            Case K_TRACE
                disp_trace_info.disp_DshTrace(CType(load_obj(kind, key), DshTrace))
            Case K_LIMIT
                disp_limit_info.disp_DshLimit(CType(load_obj(kind, key), DshLimit))
            Case K_PP
                disp_pp_info.disp_DshPP(CType(load_obj(kind, key), DshPP))
            Case K_FPP
                disp_fpp_info.disp_DshFPP(CType(load_obj(kind, key), DshFPP))
            Case K_RCP
                disp_rcp_info.disp_DshRecipe(CType(load_obj(kind, key), DshRecipe))
            Case K_CAR
                disp_car_info.disp_DshCar(CType(load_obj(kind, key), DshCar))
            Case K_SUBST
                ' DshSubst has no disp_ helper call here, so its two fields are logged directly.
                Dim o As DshSubst = CType(load_obj(kind, key), DshSubst)
                formMain.fm.OutLog("----- DshSubst Class Information -----")
                formMain.fm.OutLog("    id         = " & o.id)
                formMain.fm.OutLog("    lot_id     = " & o.lot_id)
            Case K_CJ
                disp_cj_info.disp_DshCj(CType(load_obj(kind, key), DshCj))
            Case K_PRJ
                disp_prj_info.disp_DshPrj(CType(load_obj(kind, key), DshPrj))
            Case K_SPOOL
                ' The key is not used: the whole spool is logged at once, which is why formDebug
                ' stops after the first row.
                disp_spool.disp_DshSpool(New DshSpool)
        End Select
    End Sub

    ''' <summary>The stored object id of a store kind, loaded from what the engine holds.</summary>
    Private Shared Function load_obj(ByVal kind As Integer, ByVal id As String) As Object
        ' Trace, limit, PP, FPP, car and subst objects load with get; recipe, CJ and PRJ objects
        ' load with load. Any kind not listed falls into Case Else and yields a DshPrj, so only
        ' the stored kinds may be passed.
        Select Case kind
            Case K_TRACE
                Dim o As New DshTrace
                o.get(id)
                Return o
            Case K_LIMIT
                Dim o As New DshLimit
                o.get(id)
                Return o
            Case K_PP
                Dim o As New DshPP
                o.get(id)
                Return o
            Case K_FPP
                Dim o As New DshFPP
                o.get(id)
                Return o
            Case K_RCP
                Dim o As New DshRecipe
                o.load(id)
                Return o
            Case K_CAR
                Dim o As New DshCar
                o.get(id)
                Return o
            Case K_SUBST
                Dim o As New DshSubst
                o.get(id)
                Return o
            Case K_CJ
                Dim o As New DshCj
                o.load(id)
                Return o
            Case Else
                Dim o As New DshPrj
                o.load(id)
                Return o
        End Select
    End Function

    Private Sub formDgv_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Dim m As formMain = formMain.fm
        ' Buttons are in K_ order, so btns(kind) is the button that opened this window.
        Dim btns As Button() = {m.btnEc, m.btnSv, m.btnDv, m.btnV, m.btnTrace, m.btnLimit, m.btnCE, m.btnRp, m.btnAl, m.btnPp, _
            m.btnFpp, m.btnRcp, m.btnTermMsg, m.btnMsgSend, m.btnCar, m.btnSubst, m.btnCj, m.btnPrj, m.btnSpool}
        btns(kind).Enabled = True
    End Sub
End Class
