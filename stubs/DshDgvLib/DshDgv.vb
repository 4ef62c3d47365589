' Stand-in for the grid helper library DshDgvLib: lays out a DataGridView in columns of characters and fills it.
Namespace DshDgvLib
    Public Class DshDgv
        Private dgv As DataGridView
        Private n_clm, n_row, char_size, row_height, max_rows As Integer

        ''' <summary>n_clm columns and n_row rows; columns are sized in characters of char_size pixels.</summary>
        Public Sub InitSet(ByVal dgv As DataGridView, ByVal n_clm As Integer, ByVal n_row As Integer, ByVal char_size As Integer, ByVal row_height As Integer, ByVal max_rows As Integer)
            Me.dgv = dgv
            Me.n_clm = n_clm
            Me.n_row = n_row
            Me.char_size = char_size
            Me.row_height = row_height
            Me.max_rows = max_rows
            dgv.Rows.Clear()
            dgv.Columns.Clear()
            dgv.ColumnCount = n_clm
            dgv.AllowUserToAddRows = False
            dgv.AllowUserToDeleteRows = False
            dgv.AllowUserToResizeRows = False
            dgv.ReadOnly = True
            dgv.RowHeadersVisible = False
            dgv.MultiSelect = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv.ScrollBars = ScrollBars.Vertical
        End Sub

        Public Sub SetHeaderColumnSize(ByVal sizes As Integer(), ByVal header As String())
            For i As Integer = 0 To n_clm - 1
                dgv.Columns(i).HeaderText = header(i)
                dgv.Columns(i).Width = sizes(i) * char_size
                dgv.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End Sub

        Public Sub SetColumnAlignment(ByVal align As DataGridViewContentAlignment())
            For i As Integer = 0 To n_clm - 1
                dgv.Columns(i).DefaultCellStyle.Alignment = align(i)
            Next
        End Sub

        Public Sub SetColumnHeaderBackColor(ByVal c As Color)
            dgv.EnableHeadersVisualStyles = False
            dgv.ColumnHeadersDefaultCellStyle.BackColor = c
        End Sub

        Public Sub SetColor(ByVal back As Color, ByVal fore As Color)
            dgv.DefaultCellStyle.BackColor = back
            dgv.DefaultCellStyle.ForeColor = fore
        End Sub

        ''' <summary>Makes the rows and sizes the grid to its columns and at most max_rows visible rows.</summary>
        Public Sub Draw()
            ' Rows never get lower than the grid's font needs, or their text is not drawn.
            row_height = Math.Max(row_height, dgv.RowTemplate.Height)
            dgv.RowTemplate.Height = row_height
            dgv.Rows.Add(n_row)
            Dim w As Integer = 3
            For i As Integer = 0 To n_clm - 1
                w += dgv.Columns(i).Width
            Next
            If n_row > max_rows Then w += SystemInformation.VerticalScrollBarWidth
            dgv.Size = New Size(w, dgv.ColumnHeadersHeight + Math.Min(n_row, max_rows) * row_height + 3)
        End Sub

        Public Sub PutCellData(ByVal row As Integer, ByVal clm As Integer, ByVal s As String)
            dgv.Rows(row).Cells(clm).Value = s
        End Sub

        Public Sub PutRowData(ByVal row As Integer, ByVal data As String())
            For i As Integer = 0 To n_clm - 1
                PutCellData(row, i, data(i))
            Next
        End Sub

        ''' <summary>
        ''' form_to_grid: the form's client area ends dx / dy pixels right of / below the grid.
        ''' grid_to_form: the grid fills the form's client area up to those margins instead.
        ''' </summary>
        Public Sub AdjustFormSize(ByVal f As Form, ByVal dx As Integer, ByVal dy As Integer, ByVal form_to_grid As Boolean, ByVal grid_to_form As Boolean)
            If form_to_grid Then f.ClientSize = New Size(dgv.Right + dx, dgv.Bottom + dy)
            If grid_to_form Then dgv.Size = New Size(f.ClientSize.Width - dx - dgv.Left, f.ClientSize.Height - dy - dgv.Top)
        End Sub

        Public Sub SetColumnColor(ByVal clm As Integer, ByVal back As Color, ByVal fore As Color)
            dgv.Columns(clm).DefaultCellStyle.BackColor = back
            dgv.Columns(clm).DefaultCellStyle.ForeColor = fore
        End Sub

        Public Sub ClearAllData()
            For Each r As DataGridViewRow In dgv.Rows
                For Each c As DataGridViewCell In r.Cells
                    c.Value = Nothing
                Next
            Next
        End Sub
    End Class
End Namespace
