' Shows one kind of variable list, chosen by v_index, in a DataGridView on f_dgv. show_data sets
' the window title and fetches the IDs with get_v_list. It then sets up and draws the grid, fills
' one row per ID with disp_data, resizes the form and colours column 0. refresh_dgv refills the
' rows from the IDs already fetched, so show_data must run first.
Imports System.Math
Imports DshDgvLib

Friend Class class_dgv_v
    Private caller As Form = Nothing
    Private f_dgv As Form = Nothing
    Private dgv As DataGridView = Nothing
    ''' <summary>
    ''' Used both as the index into title and as the value matched against formDgv.K_EC, K_SV, K_DV
    ''' and K_V in get_v_list.
    ''' </summary>
    Private v_index As Integer = 0          ' EC, SV, DVVAL, V

    Dim MAX_VISIBLE_ROW_COUNT As Integer = 40
    Dim CHAR_SIZE As Integer = 8
    Dim ROW_HEIGHT As Integer = 16

    Dim N_CLM As Integer = 5
    Dim header As String() = New String() { _
     "番号", "名前", "ID", "ﾌｫｰﾏｯﾄ", "  値"}
    Dim align_list As DataGridViewContentAlignment() = New DataGridViewContentAlignment() { _
      DataGridViewContentAlignment.MiddleCenter, _
      DataGridViewContentAlignment.MiddleLeft, _
      DataGridViewContentAlignment.MiddleRight, _
      DataGridViewContentAlignment.MiddleCenter, _
      DataGridViewContentAlignment.MiddleLeft _
    }
    ''' <summary>
    ''' One entry per column, in the same order as header and align_list. All three hold N_CLM
    ''' entries.
    ''' </summary>
    Dim clm_size As Integer() = New Integer() {5, 28, 6, 6, 48}

    Const CLM_NAME As Integer = 1
    Const CLM_ID As Integer = 2
    Const CLM_FMT As Integer = 3
    Const CLM_VAL As Integer = 4

    Dim id_list As UInteger() = Nothing
    Dim name_list As String() = Nothing
    Dim v_count As Integer = 0

    Dim v_class As New DshEngClass.DshV                 ' 装置変数クラスライブラリー
    Dim class_dgv As New DshDgv                        ' ＤＧＶデータクラスライブラリー

    Dim title As String() = New String(3) {"EC - 装置定数一覧表", _
      "SV - 装置状態変数一覧表", "DVVAL - 装置データ変数一覧表", "V  - 装置変数"}
    Public Sub New(ByVal caller As Form, ByVal f_dgv As Form, ByVal dgv As DataGridView, ByVal v_index As Integer)
        Me.caller = caller
        Me.f_dgv = f_dgv
        Me.dgv = dgv
        Me.v_index = v_index
    End Sub

    Public Sub show_data()
        f_dgv.Text = title(v_index)
        get_v_list()

        Dim n As Integer = v_count
        ' An empty list still gets one grid row, so disp_data has a cell to write the placeholder
        ' into.
        If v_count <= 0 Then
            n = 1
        End If
        class_dgv.InitSet(dgv, N_CLM, n, CHAR_SIZE, ROW_HEIGHT, MAX_VISIBLE_ROW_COUNT)
        class_dgv.SetHeaderColumnSize(clm_size, header)
        class_dgv.SetColumnAlignment(align_list)
        class_dgv.SetColumnHeaderBackColor(formDgv.CLM_HEADER_BACK_COLOR)
        class_dgv.SetColor(Color.White, Color.Black)
        class_dgv.Draw()

        disp_data()
        adjust_form_size()

        ' set column 0 color
        class_dgv.SetColumnColor(0, formDgv.CLM0_BACK_COLOR, Color.Black)
    End Sub

    Private Sub disp_data()
        ' Only a count of exactly zero shows the placeholder. A negative count leaves the single
        ' row blank, because the loop below runs no times.
        If v_count = 0 Then
            class_dgv.PutCellData(0, 0, "---")
        Else
            Dim v As DshEngClass.DshV = Nothing
            Dim data(N_CLM - 1) As String
            Dim i As Integer

            For i = 0 To v_count - 1
                ' A DshV is built for each ID to read its name, format and value, then
                ' disposed once its row is written.
                v = New DshEngClass.DshV(id_list(i))
                ' The first column numbers rows from 1, so the row at index 0 shows 1.
                data(0) = (i + 1).ToString
                data(CLM_NAME) = v.name
                data(CLM_ID) = v.id.ToString
                data(CLM_FMT) = DshEngClass.HSMS.get_ic_name(v.format)
                data(CLM_VAL) = DshEngClass.DshLib.ptr_to_string(v.value, v.format)
                class_dgv.PutRowData(i, data)
                v.Dispose()
            Next i
        End If
    End Sub

    Private Sub adjust_form_size()
        class_dgv.AdjustFormSize(f_dgv, 2, 0, True, False)
    End Sub

    ''' <summary>
    ''' Each case builds the list object for its kind and reads id_count. It sizes both arrays to
    ''' that count before get_id_list fills them. When v_index matches no case, v_count keeps its
    ''' earlier value, which is 0 on first use. name_list is filled, but disp_data reads each name
    ''' from a DshV instead.
    ''' </summary>
    Private Function get_v_list() As Integer
        Dim ec As DshEngClass.DshEC = Nothing
        Dim sv As DshEngClass.DshSV = Nothing
        Dim dv As DshEngClass.DshDV = Nothing
        Dim v As DshEngClass.DshV = Nothing

        Select Case v_index
            Case formDgv.K_EC
                ec = New DshEngClass.DshEC
                v_count = ec.id_count
                If v_count > 0 Then
                    ReDim id_list(v_count - 1)
                    ReDim name_list(v_count - 1)
                    ec.get_id_list(id_list, name_list, v_count)
                End If

            Case formDgv.K_SV
                sv = New DshEngClass.DshSV
                v_count = sv.id_count
                If v_count > 0 Then
                    ReDim id_list(v_count - 1)
                    ReDim name_list(v_count - 1)
                    sv.get_id_list(id_list, name_list, v_count)
                End If

            Case formDgv.K_DV
                dv = New DshEngClass.DshDV
                v_count = dv.id_count
                If v_count > 0 Then
                    ReDim id_list(v_count - 1)
                    ReDim name_list(v_count - 1)
                    dv.get_id_list(id_list, name_list, v_count)
                End If

            Case formDgv.K_V
                v = New DshEngClass.DshV
                v_count = v.id_count
                If v_count > 0 Then
                    ReDim id_list(v_count - 1)
                    ReDim name_list(v_count - 1)
                    v.get_id_list(id_list, name_list, v_count)
                End If

        End Select
        Return v_count
    End Function

    ''' <summary>
    ''' Re-reads each value for the IDs fetched by the last show_data. The ID list itself is not
    ''' fetched again, so added or removed IDs do not appear.
    ''' </summary>
    Public Sub refresh_dgv()
        class_dgv.ClearAllData()
        disp_data()
    End Sub
End Class
