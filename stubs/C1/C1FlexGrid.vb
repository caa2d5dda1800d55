' Stand-in for the ComponentOne FlexGrid controls: a C1FlexGridClassic (the VB6-style grid) is a
' WinForms DataGridView. Row 0 is the fixed header row (the DataGridView's column headers), so
' grid row r is DataGridView row r - FixedRows; each row's RowData travels with it in its Tag.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid
    Public Enum FocusRectEnum
        None = 0
        Light = 1
    End Enum

    <Flags>
    Public Enum ClearFlags
        Content = 1
        UserData = 4
        All = Content Or UserData
    End Enum

    Public Class ColumnCollection
        Private ReadOnly m_grid As Classic.C1FlexGridClassic

        Friend Sub New(ByVal grid As Classic.C1FlexGridClassic)
            m_grid = grid
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return New Column(m_grid, index)
            End Get
        End Property
    End Class

    ''' <summary>One grid column; its state lives in the DataGridView column.</summary>
    Public Class Column
        Private ReadOnly m_grid As Classic.C1FlexGridClassic
        Private ReadOnly m_column As DataGridViewColumn

        Friend Sub New(ByVal grid As Classic.C1FlexGridClassic, ByVal index As Integer)
            m_grid = grid
            m_column = grid.Columns(index)
        End Sub

        Public Property Name As String
            Get
                Return m_column.Name
            End Get
            Set(ByVal value As String)
                m_column.Name = value
            End Set
        End Property

        ' The text of the column's cell in the fixed header row.
        Public Property Caption As String
            Get
                Return m_column.HeaderText
            End Get
            Set(ByVal value As String)
                m_column.HeaderText = value
            End Set
        End Property

        ' Cells of the column hold values of this type; the values already there are converted.
        Public Property DataType As Type
            Get
                Return m_column.ValueType
            End Get
            Set(ByVal value As Type)
                m_column.ValueType = value
                For Each row As DataGridViewRow In m_grid.DataRows
                    Dim cell As DataGridViewCell = row.Cells(m_column.Index)
                    cell.Value = m_grid.ToCellValue(Classic.C1FlexGridClassic.CellText(cell.Value), m_column.Index)
                Next
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_column.Visible
            End Get
            Set(ByVal value As Boolean)
                m_column.Visible = value
                m_grid.ApplyLayout()
            End Set
        End Property

        ' A zero width leaves nothing of the column to see, so it hides the column.
        Public Property Width As Integer
            Get
                Return m_column.Width
            End Get
            Set(ByVal value As Integer)
                If value <= 0 Then
                    Visible = False
                Else
                    m_column.Width = Math.Max(value, m_column.MinimumWidth)
                End If
            End Set
        End Property
    End Class
End Namespace

Namespace C1.Win.C1FlexGrid.Classic
    Public Enum SelModeSettings
        Free = 0
        ListBox = 3
    End Enum

    Public Enum ExplorerBarSettings
        None = 0
        SortShow = 5
    End Enum

    Public Class C1FlexGridClassic
        Inherits DataGridView

        Private m_fixedRows As Integer = 1
        Private m_fixedCols As Integer = 1
        Private m_headerRowData As Object
        ' The cursor row when it is a fixed row (the DataGridView then has no current cell), else -1.
        Private m_fixedCursorRow As Integer = -1
        Private m_cursorCol As Integer
        Private m_selectionMode As SelModeSettings = SelModeSettings.Free
        Private m_explorerBar As ExplorerBarSettings = ExplorerBarSettings.None
        Private m_extendLastCol As Boolean
        Private m_focusRect As FocusRectEnum = FocusRectEnum.Light
        Private m_gridColorFixed As Color = SystemColors.ControlDark
        Private m_inLayout As Boolean

        Public Sub New()
            MyBase.AllowUserToAddRows = False
            MyBase.AllowUserToDeleteRows = False
            MyBase.AllowUserToResizeRows = False
            MyBase.ReadOnly = True
            MyBase.RowHeadersVisible = False
            MyBase.MultiSelect = True
            MyBase.SelectionMode = DataGridViewSelectionMode.CellSelect
            AddHandler VerticalScrollBar.VisibleChanged, AddressOf VerticalScrollBarVisibleChanged
            ' The Classic grid starts with 50 rows and 10 columns.
            Cols = 10
            Rows = 50
        End Sub

        Friend ReadOnly Property DataRows As DataGridViewRowCollection
            Get
                Return MyBase.Rows
            End Get
        End Property

#Region "Layout"
        ' Rows, the fixed rows included.
        Public Shadows Property Rows As Integer
            Get
                Return MyBase.Rows.Count + m_fixedRows
            End Get
            Set(ByVal value As Integer)
                If value < m_fixedRows Then Throw New ArgumentOutOfRangeException(NameOf(Rows))
                Dim dataRows As Integer = value - m_fixedRows
                If MyBase.Rows.Count < dataRows Then
                    MyBase.Rows.Add(dataRows - MyBase.Rows.Count)
                End If
                While MyBase.Rows.Count > dataRows
                    MyBase.Rows.RemoveAt(MyBase.Rows.Count - 1)
                End While
                If m_fixedCursorRow >= value Then m_fixedCursorRow = -1
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return Columns.Count
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(Cols))
                While Columns.Count < value
                    Columns.Add(New DataGridViewTextBoxColumn)
                End While
                While Columns.Count > value
                    Columns.RemoveAt(Columns.Count - 1)
                End While
                ApplyColumns()
            End Set
        End Property

        ' 0 or 1: whether row 0 is the header row or a data row.
        Public Property FixedRows As Integer
            Get
                Return m_fixedRows
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value > 1 Then Throw New ArgumentOutOfRangeException(NameOf(FixedRows))
                If value = m_fixedRows Then Return
                If value = 0 Then
                    ' The header row becomes the first data row.
                    Dim values(Columns.Count - 1) As Object
                    For c As Integer = 0 To Columns.Count - 1
                        values(c) = ToCellValue(Columns(c).HeaderText, c)
                    Next
                    MyBase.Rows.Insert(0, values)
                    MyBase.Rows(0).Tag = m_headerRowData
                    m_headerRowData = Nothing
                Else
                    ' The first data row becomes the header row.
                    If MyBase.Rows.Count = 0 Then MyBase.Rows.Add()
                    For c As Integer = 0 To Columns.Count - 1
                        Columns(c).HeaderText = CellText(MyBase.Rows(0).Cells(c).Value)
                    Next
                    m_headerRowData = MyBase.Rows(0).Tag
                    MyBase.Rows.RemoveAt(0)
                End If
                m_fixedRows = value
                MyBase.ColumnHeadersVisible = value = 1
            End Set
        End Property

        ' The first FixedCols columns stay in place when the grid scrolls and look like headers.
        Public Property FixedCols As Integer
            Get
                Return m_fixedCols
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(FixedCols))
                m_fixedCols = value
                ApplyColumns()
            End Set
        End Property

        ' The last visible column takes up the width that the columns leave.
        Public Property ExtendLastCol As Boolean
            Get
                Return m_extendLastCol
            End Get
            Set(ByVal value As Boolean)
                m_extendLastCol = value
                ApplyLayout()
            End Set
        End Property

        ' SortShow: a click on a column header sorts by that column and shows the sort direction.
        Public Property ExplorerBar As ExplorerBarSettings
            Get
                Return m_explorerBar
            End Get
            Set(ByVal value As ExplorerBarSettings)
                m_explorerBar = value
                ApplyColumns()
            End Set
        End Property

        ' Free selects cells, ListBox whole rows (Ctrl+click adds or removes a row).
        Public Shadows Property SelectionMode As SelModeSettings
            Get
                Return m_selectionMode
            End Get
            Set(ByVal value As SelModeSettings)
                m_selectionMode = value
                MyBase.SelectionMode = If(value = SelModeSettings.ListBox, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            End Set
        End Property

        ' None: no focus rectangle on the cursor cell.
        Public Property FocusRect As FocusRectEnum
            Get
                Return m_focusRect
            End Get
            Set(ByVal value As FocusRectEnum)
                m_focusRect = value
                Invalidate()
            End Set
        End Property

        ' The colour of the lines between fixed cells.
        Public Property GridColorFixed As Color
            Get
                Return m_gridColorFixed
            End Get
            Set(ByVal value As Color)
                m_gridColorFixed = value
                Invalidate()
            End Set
        End Property

        ' The designer's saved column layout; the code sets the columns itself, so it is only kept.
        Public Property ColumnInfo As String = ""

        ' Outline (tree) settings. This grid has no outline nodes, so they are only kept.
        Public Property OutlineCol As Integer = -1
        Public Property NodeOpenPicture As Image
        Public Property NodeClosedPicture As Image
        Public Property TreeColor As Color = Color.DarkGray

        Public ReadOnly Property ColumnCollection As ColumnCollection
            Get
                Return New ColumnCollection(Me)
            End Get
        End Property

        Private Sub ApplyColumns()
            For c As Integer = Columns.Count - 1 To 0 Step -1
                Dim column As DataGridViewColumn = Columns(c)
                Dim isFixed As Boolean = c < m_fixedCols
                column.SortMode = If(m_explorerBar = ExplorerBarSettings.SortShow, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
                column.Frozen = isFixed
                column.DefaultCellStyle.BackColor = If(isFixed, SystemColors.Control, Color.Empty)
                column.DefaultCellStyle.SelectionBackColor = If(isFixed, SystemColors.Control, Color.Empty)
                column.DefaultCellStyle.SelectionForeColor = If(isFixed, SystemColors.ControlText, Color.Empty)
            Next
            ApplyLayout()
        End Sub

        ' The first or last visible column, or Nothing (Mono's Columns.GetFirstColumn and
        ' GetLastColumn always return Nothing).
        Private Function VisibleColumn(ByVal first As Boolean) As DataGridViewColumn
            Dim found As DataGridViewColumn = Nothing
            For Each column As DataGridViewColumn In Columns
                If column.Visible Then
                    found = column
                    If first Then Exit For
                End If
            Next
            Return found
        End Function

        ' With ExtendLastCol the last visible column gets the width that the other columns leave.
        ' (Computed here rather than with AutoSizeMode.Fill, which Mono's DataGridView ignores.)
        Friend Sub ApplyLayout()
            If m_inLayout OrElse Not m_extendLastCol Then Return
            Dim last As DataGridViewColumn = VisibleColumn(False)
            If last Is Nothing Then Return
            Dim available As Integer = ClientSize.Width
            If VerticalScrollBar.Visible Then available -= VerticalScrollBar.Width
            For Each column As DataGridViewColumn In Columns
                If column.Visible AndAlso column IsNot last Then available -= column.Width
            Next
            m_inLayout = True
            Try
                last.Width = Math.Max(last.MinimumWidth, available)
            Finally
                m_inLayout = False
            End Try
        End Sub

        Protected Overrides Sub OnClientSizeChanged(ByVal e As EventArgs)
            MyBase.OnClientSizeChanged(e)
            ApplyLayout()
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            ApplyLayout()
        End Sub

        Private Sub VerticalScrollBarVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
            ApplyLayout()
        End Sub
#End Region

#Region "Cells"
        Friend Shared Function CellText(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Return Convert.ToString(value)
        End Function

        ' Text as a value of the column's DataType; text that does not convert is an error, as in
        ' the real grid.
        Friend Function ToCellValue(ByVal text As String, ByVal col As Integer) As Object
            Dim valueType As Type = Columns(col).ValueType
            If valueType Is Nothing OrElse valueType Is GetType(String) OrElse valueType Is GetType(Object) Then Return text
            If String.IsNullOrEmpty(text) Then Return Nothing
            Return Convert.ChangeType(text, valueType)
        End Function

        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                If row < m_fixedRows Then Return Columns(col).HeaderText
                Return CellText(MyBase.Rows(row - m_fixedRows).Cells(col).Value)
            End Get
            Set(ByVal value As String)
                If row < m_fixedRows Then
                    Columns(col).HeaderText = value
                Else
                    MyBase.Rows(row - m_fixedRows).Cells(col).Value = ToCellValue(value, col)
                End If
            End Set
        End Property

        Public Property RowData(ByVal row As Integer) As Object
            Get
                If row < m_fixedRows Then Return m_headerRowData
                Return MyBase.Rows(row - m_fixedRows).Tag
            End Get
            Set(ByVal value As Object)
                If row < m_fixedRows Then
                    m_headerRowData = value
                Else
                    MyBase.Rows(row - m_fixedRows).Tag = value
                End If
            End Set
        End Property

        ' Adds a row at the end; the item's tab-separated fields fill its cells from column 0.
        Public Sub AddItem(ByVal item As String)
            Dim fields As String() = item.Split(ControlChars.Tab)
            Dim values(Columns.Count - 1) As Object
            For c As Integer = 0 To Math.Min(fields.Length, Columns.Count) - 1
                values(c) = ToCellValue(fields(c), c)
            Next
            MyBase.Rows.Add(values)
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags)
            If (flags And ClearFlags.Content) <> 0 Then
                For Each column As DataGridViewColumn In Columns
                    column.HeaderText = ""
                Next
                For Each row As DataGridViewRow In MyBase.Rows
                    For Each cell As DataGridViewCell In row.Cells
                        cell.Value = Nothing
                    Next
                Next
            End If
            If (flags And ClearFlags.UserData) <> 0 Then
                m_headerRowData = Nothing
                For Each row As DataGridViewRow In MyBase.Rows
                    row.Tag = Nothing
                Next
            End If
        End Sub
#End Region

#Region "Cursor and selection"
        ' The cursor row, or -1 when there is none.
        Public Property Row As Integer
            Get
                If CurrentCell IsNot Nothing Then Return CurrentCell.RowIndex + m_fixedRows
                Return m_fixedCursorRow
            End Get
            Set(ByVal value As Integer)
                [Select](value, Col)
            End Set
        End Property

        ' The cursor column (a hidden one too: the DataGridView's current cell is then in the first
        ' visible column).
        Public Property Col As Integer
            Get
                Return m_cursorCol
            End Get
            Set(ByVal value As Integer)
                [Select](Row, value)
            End Set
        End Property

        ' Moves the cursor to the cell and makes it (in ListBox mode its row) the whole selection.
        Public Overloads Sub [Select](ByVal row As Integer, ByVal col As Integer)
            If row < -1 OrElse row >= Rows Then Throw New ArgumentOutOfRangeException(NameOf(row))
            If col < 0 OrElse col >= Columns.Count Then Throw New ArgumentOutOfRangeException(NameOf(col))
            If row < m_fixedRows Then
                CurrentCell = Nothing
                ClearSelection()
                m_fixedCursorRow = row
                m_cursorCol = col
                Return
            End If
            Dim gridRow As DataGridViewRow = MyBase.Rows(row - m_fixedRows)
            Dim shownCol As Integer = col
            If Not Columns(shownCol).Visible Then
                Dim first As DataGridViewColumn = VisibleColumn(True)
                If first Is Nothing Then Throw New InvalidOperationException("The grid has no visible column.")
                shownCol = first.Index
            End If
            CurrentCell = gridRow.Cells(shownCol)
            m_fixedCursorRow = -1
            m_cursorCol = col
            ClearSelection()
            If MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
                gridRow.Selected = True
            Else
                gridRow.Cells(shownCol).Selected = True
            End If
        End Sub

        ' The selected data rows, top to bottom, as DataGridView row indexes.
        Private Function SelectedRowIndexes() As List(Of Integer)
            Dim indexes As New SortedSet(Of Integer)
            If MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
                For Each r As DataGridViewRow In MyBase.SelectedRows
                    indexes.Add(r.Index)
                Next
            Else
                For Each cell As DataGridViewCell In SelectedCells
                    indexes.Add(cell.RowIndex)
                Next
            End If
            Return New List(Of Integer)(indexes)
        End Function

        ' How many rows are selected.
        Public Shadows ReadOnly Property SelectedRows As Integer
            Get
                Return SelectedRowIndexes().Count
            End Get
        End Property

        ' The grid row of the index-th selected row (0 = the topmost).
        Public ReadOnly Property SelectedRow(ByVal index As Integer) As Integer
            Get
                Return SelectedRowIndexes()(index) + m_fixedRows
            End Get
        End Property

        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            If CurrentCell IsNot Nothing Then
                m_fixedCursorRow = -1
                m_cursorCol = CurrentCell.ColumnIndex
            End If
            MyBase.OnCurrentCellChanged(e)
        End Sub

        ' Mono's DataGridView acts on a key even when a KeyDown handler (a command's shortcut) has
        ' handled it.
        Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
            If e.Handled Then Return True
            Return MyBase.ProcessDataGridViewKey(e)
        End Function

        ' A right-click on a row outside the selection selects it first, so that a context menu
        ' acts on the row under the mouse.
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Right Then
                Dim hit As HitTestInfo = HitTest(e.X, e.Y)
                If hit.Type = DataGridViewHitTestType.Cell AndAlso Not MyBase.Rows(hit.RowIndex).Cells(hit.ColumnIndex).Selected Then
                    [Select](hit.RowIndex + m_fixedRows, hit.ColumnIndex)
                End If
                ' Mono's DataGridView would select the clicked row alone, losing a multiple selection.
                Return
            End If
            MyBase.OnMouseDown(e)
        End Sub
#End Region

#Region "Painting"
        Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            If e.Handled OrElse e.ColumnIndex < 0 Then Return
            Dim isFixed As Boolean = e.RowIndex = -1 OrElse e.ColumnIndex < m_fixedCols
            Dim parts As DataGridViewPaintParts = e.PaintParts
            If m_focusRect = FocusRectEnum.None Then parts = parts And Not DataGridViewPaintParts.Focus
            If Not isFixed AndAlso parts = e.PaintParts Then Return
            e.Paint(e.ClipBounds, parts)
            ' Fixed cells get their right and bottom lines drawn over in GridColorFixed.
            If isFixed AndAlso (parts And DataGridViewPaintParts.Border) <> 0 Then
                Dim b As Rectangle = e.CellBounds
                Using pen As New Pen(m_gridColorFixed)
                    e.Graphics.DrawLine(pen, b.Right - 1, b.Top, b.Right - 1, b.Bottom - 1)
                    e.Graphics.DrawLine(pen, b.Left, b.Bottom - 1, b.Right - 1, b.Bottom - 1)
                End Using
            End If
            e.Handled = True
        End Sub
#End Region
    End Class
End Namespace
