' Stand-in for C1.Win.C1FlexGrid (ComponentOne FlexGrid for WinForms): an unbound grid built on a DataGridView, with
' the rows, columns, editing (text or combo list), sorting and events that the Windows Controls part uses. Row 0 is
' the fixed header row (the DataGridView's column headers), so grid row r is DataGridView row r - 1.
Imports System.Collections

Namespace C1.Win.C1FlexGrid

    Public Enum SelectionModeEnum
        Cell
        Row
        ListBox
    End Enum

    Public Enum FocusRectEnum
        None
        Inset
    End Enum

    Public Enum KeyActionEnum
        None
        MoveDown
        MoveAcrossOut
    End Enum

    Public Enum HighLightEnum
        Never
        Always
    End Enum

    Public Enum AutoSearchEnum
        None
        FromCursor
    End Enum

    Public Enum SortFlags
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    Public Structure CellRange
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer
    End Structure

    Public Class RangeEventArgs
        Inherits EventArgs
        Public Sub New(ByVal oldRange As CellRange, ByVal newRange As CellRange)
            Me.OldRange = oldRange
            Me.NewRange = newRange
        End Sub
        Public ReadOnly Property OldRange() As CellRange
        Public ReadOnly Property NewRange() As CellRange
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
        Public ReadOnly Property Row() As Integer
        Public ReadOnly Property Col() As Integer
        Public Property Cancel() As Boolean
    End Class

    Public Class SortColEventArgs
        Inherits EventArgs
        Public Sub New(ByVal col As Integer, ByVal order As SortFlags)
            Me.Col = col
            Me.Order = order
        End Sub
        Public ReadOnly Property Col() As Integer
        Public ReadOnly Property Order() As SortFlags
        Public Property Cancel() As Boolean
    End Class

    Public Class HitTestInfo
        Friend Sub New(ByVal row As Integer, ByVal column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub
        Public ReadOnly Property Row() As Integer
        Public ReadOnly Property Column() As Integer
    End Class

    ''' <summary>Cell style definitions, kept as given.</summary>
    Public Class CellStyleCollection
        Public Sub New(ByVal definition As String)
            Me.Definition = definition
        End Sub
        Public ReadOnly Property Definition() As String
    End Class

    ''' <summary>A grid column. Values put in its cells are converted to DataType where they can be.</summary>
    Public Class Column
        Private ReadOnly m_Grid As C1FlexGrid
        Private m_DataType As Type
        Friend ReadOnly GridColumn As New DataGridViewColumn(New DataGridViewTextBoxCell())

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_Grid = grid
            GridColumn.SortMode = DataGridViewColumnSortMode.Programmatic
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return m_Grid.Cols.IndexOf(Me)
            End Get
        End Property

        Public Property Name() As String
            Get
                Return GridColumn.Name
            End Get
            Set(ByVal value As String)
                GridColumn.Name = value
            End Set
        End Property

        Public Property Caption() As String
            Get
                Return GridColumn.HeaderText
            End Get
            Set(ByVal value As String)
                GridColumn.HeaderText = value
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return GridColumn.Width
            End Get
            Set(ByVal value As Integer)
                GridColumn.Width = value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return GridColumn.Visible
            End Get
            Set(ByVal value As Boolean)
                GridColumn.Visible = value
            End Set
        End Property

        Public Property Format() As String
            Get
                Return GridColumn.DefaultCellStyle.Format
            End Get
            Set(ByVal value As String)
                GridColumn.DefaultCellStyle.Format = value
            End Set
        End Property

        ''' <summary>Boolean columns show check boxes.</summary>
        Public Property DataType() As Type
            Get
                Return m_DataType
            End Get
            Set(ByVal value As Type)
                m_DataType = value
                GridColumn.ValueType = value
                GridColumn.CellTemplate = If(value Is GetType(Boolean), CType(New DataGridViewCheckBoxCell(), DataGridViewCell), New DataGridViewTextBoxCell())
            End Set
        End Property

        Public Property UserData() As Object
        Public Property AllowSorting() As Boolean = True
        Public Property AllowEditing() As Boolean = True
        ''' <summary>Choices for editing, separated by "|"; a leading "|" lets the user type or leave it empty.</summary>
        Public Property ComboList() As String = ""

        Friend Function ToDataType(ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            If m_DataType Is Nothing OrElse m_DataType.IsInstanceOfType(value) Then Return value
            Try
                Return Convert.ChangeType(value, m_DataType)
            Catch ex As Exception
                Return value
            End Try
        End Function
    End Class

    Public Class ColumnCollection
        Inherits List(Of Column)
        Private ReadOnly m_Grid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_Grid = grid
        End Sub

        ''' <summary>The first Fixed columns are the grey row-header columns.</summary>
        Public Property Fixed() As Integer
        Public Property DefaultSize() As Integer = 85

        Public Shadows Property Count() As Integer
            Get
                Return MyBase.Count
            End Get
            Set(ByVal value As Integer)
                Do While MyBase.Count < value
                    Add()
                Loop
                If MyBase.Count > value Then RemoveRange(value, MyBase.Count - value)
            End Set
        End Property

        Public Shadows Function Add() As Column
            Dim c As New Column(m_Grid)
            c.Width = DefaultSize
            ' Fixed starts at 0 and affects only columns added after it is set, unlike C1FlexGrid,
            ' which has one fixed column by default and makes existing columns fixed as soon as
            ' Fixed changes.
            If MyBase.Count < Fixed Then
                c.GridColumn.Frozen = True
                c.GridColumn.DefaultCellStyle.BackColor = SystemColors.Control
            End If
            MyBase.Add(c)
            m_Grid.Columns.Add(c.GridColumn)
            Return c
        End Function

        Public Shadows Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
            For i As Integer = index + count - 1 To index Step -1
                m_Grid.Columns.Remove(Me(i).GridColumn)
            Next
            MyBase.RemoveRange(index, count)
        End Sub
    End Class

    Public Class Row
        Private ReadOnly m_Grid As C1FlexGrid
        Private ReadOnly m_GridRow As DataGridViewRow

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal gridRow As DataGridViewRow)
            m_Grid = grid
            m_GridRow = gridRow
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return m_GridRow.Index + 1
            End Get
        End Property

        Default Public Property Item(ByVal col As Integer) As Object
            Get
                Return m_Grid(Index, col)
            End Get
            Set(ByVal value As Object)
                m_Grid(Index, col) = value
            End Set
        End Property
    End Class

    ''' <summary>The rows, row 0 (the header) counted in.</summary>
    Public Class RowCollection
        Private ReadOnly m_Grid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_Grid = grid
        End Sub

        Private ReadOnly Property GridRows() As DataGridViewRowCollection
            Get
                Return CType(m_Grid, DataGridView).Rows
            End Get
        End Property

        Public Property Count() As Integer
            Get
                Return GridRows.Count + 1
            End Get
            Set(ByVal value As Integer)
                Do While GridRows.Count > Math.Max(value - 1, 0)
                    GridRows.RemoveAt(GridRows.Count - 1)
                Loop
                Do While GridRows.Count < value - 1
                    GridRows.Add()
                Loop
            End Set
        End Property

        Public Property DefaultSize() As Integer
            Get
                Return m_Grid.RowTemplate.Height
            End Get
            Set(ByVal value As Integer)
                ' At least the font's height and the cell's margins: a cell too low for its text shows none (Mono).
                m_Grid.RowTemplate.Height = Math.Max(value, m_Grid.Font.Height + 5)
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return New Row(m_Grid, GridRows(index - 1))
            End Get
        End Property

        Public Function Add() As Row
            Return New Row(m_Grid, GridRows(GridRows.Add()))
        End Function

        Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
            For i As Integer = 1 To count
                GridRows.RemoveAt(index - 1)
            Next
        End Sub

        ''' <summary>Moves a row's values to another row, the rows between shifting by one; the cursor goes with it.</summary>
        Public Sub Move(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            If oldIndex = newIndex Then Return
            Dim wasCurrent As Boolean = (m_Grid.Row = oldIndex)
            Dim values As New List(Of Object)
            For Each c As DataGridViewCell In GridRows(oldIndex - 1).Cells
                values.Add(c.Value)
            Next
            Dim stp As Integer = Math.Sign(newIndex - oldIndex)
            For r As Integer = oldIndex To newIndex - stp Step stp
                For c As Integer = 0 To values.Count - 1
                    GridRows(r - 1).Cells(c).Value = GridRows(r - 1 + stp).Cells(c).Value
                Next
            Next
            For c As Integer = 0 To values.Count - 1
                GridRows(newIndex - 1).Cells(c).Value = values(c)
            Next
            If wasCurrent Then m_Grid.Row = newIndex
        End Sub

        ''' <summary>The rows that have selected cells, in order.</summary>
        Public ReadOnly Property Selected() As List(Of Row)
            Get
                Dim list As New List(Of Row)
                For Each r As DataGridViewRow In GridRows
                    For Each c As DataGridViewCell In r.Cells
                        If c.Selected Then
                            list.Add(New Row(m_Grid, r))
                            Exit For
                        End If
                    Next
                Next
                Return list
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The grid. The user edits a cell (when AllowEditing and its column allow) with F2, by typing, or through
    ''' StartEditing: in a text box, or a drop-down of the column's ComboList; a Boolean cell toggles. Enter or leaving
    ''' the editor ends the edit, Escape cancels it. A click on a column header sorts by it (when its AllowSorting).
    ''' </summary>
    Public Class C1FlexGrid
        Inherits DataGridView

        Private m_ColumnInfo As String = ""
        Private m_SelectionMode As SelectionModeEnum
        Private m_KeyActionTab As KeyActionEnum
        Private m_HighLight As HighLightEnum = HighLightEnum.Always
        Private m_Editor As Control
        Private m_EditRow, m_EditCol As Integer
        Private m_Last As CellRange
        Private m_SortCol As Integer = -1
        Private m_SortOrder As SortFlags

        Public Event BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event BeforeDeleteRow(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs)
        Public Event AfterRowColChange(ByVal sender As Object, ByVal e As RangeEventArgs)
        Public Event AfterSelChange(ByVal sender As Object, ByVal e As RangeEventArgs)

        Public Sub New()
            Cols = New ColumnCollection(Me)
            Rows = New RowCollection(Me)
            [ReadOnly] = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowHeadersVisible = False
            SelectionMode = SelectionModeEnum.Cell
        End Sub

        Public ReadOnly Property Cols() As ColumnCollection
        Public Shadows ReadOnly Property Rows() As RowCollection
        Public Property AllowEditing() As Boolean = True
        Public Property ClipSeparators() As String = vbTab & vbCr
        ''' <summary>
        ''' AutoSearch, ExtendLastCol, FocusRect and KeyActionEnter are only stored and change
        ''' nothing in this stub; in C1FlexGrid they search rows as the user types, stretch the last
        ''' column to the grid's width, set the look of the focus rectangle and choose what Enter
        ''' does.
        ''' </summary>
        Public Property AutoSearch() As AutoSearchEnum
        Public Property ExtendLastCol() As Boolean
        Public Property FocusRect() As FocusRectEnum
        Public Property KeyActionEnter() As KeyActionEnum
        ''' <summary>
        ''' Setting False does not suspend painting here, unlike C1FlexGrid, where the grid stops
        ''' redrawing until Redraw is True again.
        ''' </summary>
        Public Property Redraw() As Boolean = True
        ''' <summary>
        ''' Stored only: no style reaches any cell in this stub, unlike C1FlexGrid, whose Styles
        ''' change how cells are drawn.
        ''' </summary>
        Public Property Styles() As CellStyleCollection
        Public Property StyleInfo() As String

        ''' <summary>"count,fixed,…,width,Columns:": the number of columns, how many are fixed, and their default width.</summary>
        Public Property ColumnInfo() As String
            Get
                Return m_ColumnInfo
            End Get
            Set(ByVal value As String)
                m_ColumnInfo = value
                Dim parts As String() = value.Split(","c)
                Cols.DefaultSize = CInt(parts(5))
                Cols.Fixed = CInt(parts(1))
                Cols.Count = CInt(parts(0))
            End Set
        End Property

        Public Shadows Property SelectionMode() As SelectionModeEnum
            Get
                Return m_SelectionMode
            End Get
            Set(ByVal value As SelectionModeEnum)
                m_SelectionMode = value
                MyBase.SelectionMode = If(value = SelectionModeEnum.Cell, DataGridViewSelectionMode.CellSelect, DataGridViewSelectionMode.FullRowSelect)
                MultiSelect = (value = SelectionModeEnum.ListBox)
            End Set
        End Property

        ''' <summary>None lets Tab leave the grid; otherwise Tab moves across the cells.</summary>
        Public Property KeyActionTab() As KeyActionEnum
            Get
                Return m_KeyActionTab
            End Get
            Set(ByVal value As KeyActionEnum)
                m_KeyActionTab = value
                StandardTab = (value = KeyActionEnum.None)
            End Set
        End Property

        ''' <summary>Never shows selected cells in the normal colours.</summary>
        Public Property HighLight() As HighLightEnum
            Get
                Return m_HighLight
            End Get
            Set(ByVal value As HighLightEnum)
                m_HighLight = value
                DefaultCellStyle.SelectionBackColor = If(value = HighLightEnum.Never, SystemColors.Window, SystemColors.Highlight)
                DefaultCellStyle.SelectionForeColor = If(value = HighLightEnum.Never, SystemColors.WindowText, SystemColors.HighlightText)
            End Set
        End Property

        ''' <summary>A cell's value; row 0 holds the column captions.</summary>
        Default Public Shadows Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                If row = 0 Then Return Cols(col).Caption
                Return MyBase.Rows(row - 1).Cells(col).Value
            End Get
            Set(ByVal value As Object)
                If row = 0 Then
                    Cols(col).Caption = Convert.ToString(value)
                Else
                    MyBase.Rows(row - 1).Cells(col).Value = Cols(col).ToDataType(value)
                End If
            End Set
        End Property

        Default Public Shadows Property Item(ByVal row As Integer, ByVal colName As String) As Object
            Get
                Return Me(row, Cols.FindIndex(Function(c) c.Name = colName))
            End Get
            Set(ByVal value As Object)
                Me(row, Cols.FindIndex(Function(c) c.Name = colName)) = value
            End Set
        End Property

        Public Function GetData(ByVal row As Integer, ByVal col As Integer) As Object
            Return Me(row, col)
        End Function

        ''' <summary>Adds a row filled from the text, split at the first ClipSeparators character, from column 0 on.</summary>
        Public Sub AddItem(ByVal item As String)
            Dim r As Row = Rows.Add()
            Dim values As String() = item.Split(ClipSeparators(0))
            For c As Integer = 0 To Math.Min(values.Length, Cols.Count) - 1
                r(c) = values(c)
            Next
        End Sub

        Public Sub RemoveItem(ByVal row As Integer)
            MyBase.Rows.RemoveAt(row - 1)
        End Sub

        ''' <summary>Empties every cell and caption; the rows and columns stay.</summary>
        Public Shadows Sub Clear()
            For Each r As DataGridViewRow In MyBase.Rows
                For Each c As DataGridViewCell In r.Cells
                    c.Value = Nothing
                Next
            Next
            Cols.ForEach(Sub(c) c.Caption = "")
        End Sub

        ''' <summary>Sizes each data column (not the fixed ones) to its widest caption or value.</summary>
        Public Sub AutoSizeCols()
            For i As Integer = Cols.Fixed To Cols.Count - 1
                AutoResizeColumn(i, DataGridViewAutoSizeColumnMode.AllCells)
            Next
        End Sub

        ''' <summary>The cursor row (1 and up), or -1. Setting it selects that row (its cell in the cursor column).</summary>
        Public Property Row() As Integer
            Get
                Return If(CurrentCell Is Nothing, -1, CurrentCell.RowIndex + 1)
            End Get
            Set(ByVal value As Integer)
                [Select](value, If(CurrentCell Is Nothing, -1, CurrentCell.ColumnIndex))
            End Set
        End Property

        Public Property Col() As Integer
            Get
                Return If(CurrentCell Is Nothing, -1, CurrentCell.ColumnIndex)
            End Get
            Set(ByVal value As Integer)
                [Select](Row, value)
            End Set
        End Property

        ''' <summary>Moves the cursor to a cell and selects it (its row, outside Cell mode); col -1 takes the first visible data column.</summary>
        Public Shadows Sub [Select](ByVal row As Integer, ByVal col As Integer)
            If row < 1 OrElse row >= Rows.Count Then Return
            If col < 0 OrElse Not Columns(col).Visible Then col = FirstVisibleCol()
            If col < 0 Then Return
            CurrentCell = MyBase.Rows(row - 1).Cells(col)
            ClearSelection()
            If m_SelectionMode = SelectionModeEnum.Cell Then CurrentCell.Selected = True Else MyBase.Rows(row - 1).Selected = True
        End Sub

        Private Function FirstVisibleCol() As Integer
            For i As Integer = Cols.Fixed To Cols.Count - 1
                If Cols(i).Visible Then Return i
            Next
            Return Cols.FindIndex(Function(c) c.Visible)
        End Function

        Public Property TopRow() As Integer
            Get
                Return FirstDisplayedScrollingRowIndex + 1
            End Get
            Set(ByVal value As Integer)
                If value >= 1 AndAlso value < Rows.Count Then FirstDisplayedScrollingRowIndex = value - 1
            End Set
        End Property

        Public ReadOnly Property BottomRow() As Integer
            Get
                Return TopRow + Math.Max(DisplayedRowCount(False), 1) - 1
            End Get
        End Property

        ''' <summary>The row under the mouse: 0 on the header, -1 outside the rows.</summary>
        Public ReadOnly Property MouseRow() As Integer
            Get
                Dim p As Point = PointToClient(Control.MousePosition)
                Return HitTest(p.X, p.Y).Row
            End Get
        End Property

        Public Shadows Function HitTest(ByVal x As Integer, ByVal y As Integer) As Global.C1.Win.C1FlexGrid.HitTestInfo
            Dim h As DataGridView.HitTestInfo = MyBase.HitTest(x, y)
            Dim r As Integer = If(h.Type = DataGridViewHitTestType.ColumnHeader, 0, If(h.RowIndex >= 0, h.RowIndex + 1, -1))
            Return New Global.C1.Win.C1FlexGrid.HitTestInfo(r, h.ColumnIndex)
        End Function

        Public Sub StartEditing()
            Dim r As Integer = Row, c As Integer = Col
            If m_Editor IsNot Nothing OrElse r < 1 OrElse c < Cols.Fixed OrElse Not AllowEditing OrElse Not Cols(c).AllowEditing Then Return
            Dim e As New RowColEventArgs(r, c)
            RaiseEvent BeforeEdit(Me, e)
            If e.Cancel Then Return
            If Cols(c).DataType Is GetType(Boolean) Then
                Me(r, c) = Not (TypeOf Me(r, c) Is Boolean AndAlso CBool(Me(r, c)))
                RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
                Return
            End If
            Dim editor As Control
            If Cols(c).ComboList <> "" Then
                Dim cb As New ComboBox()
                cb.DropDownStyle = If(Cols(c).ComboList.StartsWith("|"), ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
                cb.Items.AddRange(Cols(c).ComboList.Split("|"c))
                editor = cb
            Else
                editor = New TextBox()
            End If
            editor.Text = Convert.ToString(Me(r, c))
            editor.Bounds = GetCellDisplayRectangle(c, r - 1, False)
            m_Editor = editor
            m_EditRow = r
            m_EditCol = c
            ' Its own binding context: one taken from the form would rebind the grid (Mono), which moves the cursor.
            editor.BindingContext = New BindingContext()
            Controls.Add(editor)
            ' Focused once the event that started the edit is over: a mouse click's own handling focuses the grid last.
            BeginInvoke(New MethodInvoker(Sub() If Not editor.IsDisposed Then editor.Focus()))
            AddHandler editor.Leave, Sub() EndEditing(False)
            AddHandler editor.KeyDown, AddressOf Editor_KeyDown
        End Sub

        ''' <summary>
        ''' Closes an open editor without taking its text. The sub-type grid calls it only once in-place editing is switched
        ''' off, when an edit it was told of would be queued for no row and later written into another; Enter, a change of
        ''' cell and leaving the editor still end an edit with its text.
        ''' </summary>
        Public Sub FinishEditing()
            ' C1FlexGrid's FinishEditing() commits the pending edit; this one discards it.
            EndEditing(True)
        End Sub

        Private Sub EndEditing(ByVal cancel As Boolean)
            Dim editor As Control = m_Editor
            If editor Is Nothing Then Return
            m_Editor = Nothing
            If Not cancel Then Me(m_EditRow, m_EditCol) = If(editor.Text = "", Nothing, editor.Text)
            editor.Dispose()
            Focus()
            If Not cancel Then RaiseEvent AfterEdit(Me, New RowColEventArgs(m_EditRow, m_EditCol))
        End Sub

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                EndEditing(e.KeyCode = Keys.Escape)
            End If
        End Sub

        ''' <summary>Enter ends an open edit in every row: the grid's own Enter, which moves down, never reaches the editor.</summary>
        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            If keyData = Keys.Enter Then EndEditing(False)
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If Not e.Handled AndAlso e.KeyCode = Keys.F2 Then StartEditing()
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) Then Return
            StartEditing()
            If TypeOf m_Editor Is TextBox Then
                m_Editor.Text = e.KeyChar
                CType(m_Editor, TextBox).SelectionStart = 1
                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            EndEditing(False)
            Dim now As New CellRange With {.r1 = Row, .c1 = Col, .r2 = Row, .c2 = Col}
            If now.r1 = m_Last.r1 AndAlso now.c1 = m_Last.c1 Then Return
            Dim old As CellRange = m_Last
            m_Last = now
            RaiseEvent AfterRowColChange(Me, New RangeEventArgs(old, now))
        End Sub

        Protected Overrides Sub OnSelectionChanged(ByVal e As EventArgs)
            MyBase.OnSelectionChanged(e)
            ' Passes the cursor cell as both the old and the new range whatever is selected,
            ' unlike C1FlexGrid, whose arguments give the selection before and after the change.
            RaiseEvent AfterSelChange(Me, New RangeEventArgs(m_Last, m_Last))
        End Sub

        Protected Overrides Sub OnUserDeletingRow(ByVal e As DataGridViewRowCancelEventArgs)
            Dim args As New RowColEventArgs(e.Row.Index + 1, Col)
            RaiseEvent BeforeDeleteRow(Me, args)
            e.Cancel = args.Cancel
            MyBase.OnUserDeletingRow(e)
        End Sub

        ''' <summary>Sorts by the clicked column, ascending first, then descending, unless BeforeSort cancels.</summary>
        Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            If e.Button <> MouseButtons.Left OrElse e.ColumnIndex < Cols.Fixed OrElse Not Cols(e.ColumnIndex).AllowSorting Then Return
            EndEditing(False)
            Dim order As SortFlags = If(m_SortCol = e.ColumnIndex AndAlso m_SortOrder = SortFlags.Ascending, SortFlags.Descending, SortFlags.Ascending)
            Dim args As New SortColEventArgs(e.ColumnIndex, order)
            RaiseEvent BeforeSort(Me, args)
            If args.Cancel Then Return
            m_SortCol = e.ColumnIndex
            m_SortOrder = order
            Sort(New CellComparer(e.ColumnIndex, order = SortFlags.Descending))
        End Sub

        ''' <summary>Orders rows by their values in one column: empty cells first, then by value (as text if the types differ); rows with equal values keep their order.</summary>
        Private Class CellComparer
            Implements IComparer
            Private ReadOnly m_Col As Integer
            Private ReadOnly m_Descending As Boolean

            Public Sub New(ByVal col As Integer, ByVal descending As Boolean)
                m_Col = col
                m_Descending = descending
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim a As Object = CType(x, DataGridViewRow).Cells(m_Col).Value
                Dim b As Object = CType(y, DataGridViewRow).Cells(m_Col).Value
                Dim result As Integer
                If a Is Nothing OrElse b Is Nothing Then
                    result = If(a Is Nothing, 0, 1) - If(b Is Nothing, 0, 1)
                ElseIf a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then
                    result = CType(a, IComparable).CompareTo(b)
                Else
                    result = String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase)
                End If
                If result = 0 Then Return CType(x, DataGridViewRow).Index - CType(y, DataGridViewRow).Index
                Return If(m_Descending, -result, result)
            End Function
        End Class
    End Class

End Namespace
