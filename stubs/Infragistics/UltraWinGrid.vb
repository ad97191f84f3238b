' Stand-in for Infragistics.Win.UltraWinGrid (Infragistics NetAdvantage): UltraCombo as a multi-column drop-down
' list over a DataTable, and UltraGrid as a DataGridView over an UltraDataSource, with the bands, columns, rows and
' cells that the Windows Controls part uses.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinDataSource

Namespace Infragistics.Win.UltraWinGrid

    Public Enum UltraComboStyle
        DropDown
        DropDownList
    End Enum

    Public Enum UltraComboAction
        Dropdown
        CloseDropdown
    End Enum

    Public Class ColumnHeader
        Public Property Caption() As String
    End Class

    Public Class UltraGridColumn
        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key() As String
        Public ReadOnly Property Header() As New ColumnHeader()
        Public Property Width() As Integer = 100
    End Class

    Public Class ColumnsCollection
        Inherits KeyedCollection(Of String, UltraGridColumn)
        Friend Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub
        Protected Overrides Function GetKeyForItem(ByVal item As UltraGridColumn) As String
            Return item.Key
        End Function

        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return MyBase.Item(index)
            End Get
        End Property

        ''' <summary>A key not here yet adds the column, so sort keys can be set before the data arrives.</summary>
        Default Public Shadows ReadOnly Property Item(ByVal key As String) As UltraGridColumn
            Get
                ' Infragistics throws when a key names no column.
                If Not Contains(key) Then Add(New UltraGridColumn(key))
                Return MyBase.Item(key)
            End Get
        End Property
    End Class

    ''' <summary>Sort keys of a band; an UltraCombo re-sorts its rows when they change.</summary>
    Public Class SortedColumnsCollection
        Private ReadOnly m_Keys As New List(Of KeyValuePair(Of String, Boolean))
        Friend Owner As UltraCombo

        Public Sub Clear()
            m_Keys.Clear()
            If Owner IsNot Nothing Then Owner.RefreshRows()
        End Sub

        Public Function Add(ByVal column As UltraGridColumn, ByVal descending As Boolean) As UltraGridColumn
            m_Keys.Add(New KeyValuePair(Of String, Boolean)(column.Key, descending))
            If Owner IsNot Nothing Then Owner.RefreshRows()
            Return column
        End Function

        ''' <summary>A DataView sort string over the keys that the table has.</summary>
        Friend Function SortString(ByVal table As DataTable) As String
            Dim parts As New List(Of String)
            For Each k As KeyValuePair(Of String, Boolean) In m_Keys
                If table.Columns.Contains(k.Key) Then parts.Add("[" & k.Key & "]" & If(k.Value, " DESC", " ASC"))
            Next
            Return String.Join(",", parts)
        End Function
    End Class

    Public Class UltraGridBand
        ''' <summary>
        ''' parentIndex is ignored, so no band has a parent here; Infragistics makes the band at
        ''' that index the parent of this one, with -1 for none.
        ''' </summary>
        Public Sub New(ByVal key As String, ByVal parentIndex As Integer)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key() As String
        Public ReadOnly Property Columns() As New ColumnsCollection()
        Public ReadOnly Property SortedColumns() As New SortedColumnsCollection()
    End Class

    Public Class UltraGridLayout
        Public ReadOnly Property Bands() As New Collection(Of UltraGridBand)
        ''' <summary>Where the designer adds the bands it defines: the same list as Bands.</summary>
        Public ReadOnly Property BandsSerializer() As Collection(Of UltraGridBand)
            Get
                Return Bands
            End Get
        End Property
    End Class

    Public Class UltraGridCell
        Private ReadOnly m_Row As DataRow
        Private ReadOnly m_Column As Integer
        Friend Sub New(ByVal row As DataRow, ByVal column As Integer)
            m_Row = row
            m_Column = column
        End Sub
        Public ReadOnly Property Value() As Object
            Get
                Return m_Row(m_Column)
            End Get
        End Property
        Public ReadOnly Property Text() As String
            Get
                Return Convert.ToString(m_Row(m_Column))
            End Get
        End Property
    End Class

    Public Class CellsCollection
        Private ReadOnly m_Row As DataRow
        Friend Sub New(ByVal row As DataRow)
            m_Row = row
        End Sub
        Public ReadOnly Property Count() As Integer
            Get
                Return m_Row.Table.Columns.Count
            End Get
        End Property
        Public Function Exists(ByVal key As String) As Boolean
            Return m_Row.Table.Columns.Contains(key)
        End Function
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
            Get
                Return New UltraGridCell(m_Row, m_Row.Table.Columns(index).Ordinal)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
            Get
                If Not Exists(key) Then Throw New ArgumentException("Key not found: " & key, "key")
                Return New UltraGridCell(m_Row, m_Row.Table.Columns(key).Ordinal)
            End Get
        End Property
    End Class

    ''' <summary>A shown row over a data row. Index is its place as shown; ListIndex its place in the table.</summary>
    Public Class UltraGridRow
        Private ReadOnly m_Combo As UltraCombo
        Private ReadOnly m_GridRow As DataGridViewRow
        Private ReadOnly m_Row As DataRow

        Friend Sub New(ByVal combo As UltraCombo, ByVal gridRow As DataGridViewRow, ByVal row As DataRow, ByVal index As Integer)
            m_Combo = combo
            m_GridRow = gridRow
            m_Row = row
            Me.Index = index
            Cells = New CellsCollection(row)
        End Sub

        Public ReadOnly Property Index() As Integer

        Public ReadOnly Property ListIndex() As Integer
            Get
                Return m_Row.Table.Rows.IndexOf(m_Row)
            End Get
        End Property
        Public ReadOnly Property Cells() As CellsCollection

        Public Property Selected() As Boolean
            Get
                If m_Combo IsNot Nothing Then Return m_Combo.SelectedRow Is Me
                Return m_GridRow.Selected
            End Get
            Set(ByVal value As Boolean)
                If m_Combo Is Nothing Then
                    m_GridRow.Selected = value
                ElseIf value Then
                    m_Combo.SelectedRow = Me
                ElseIf Selected Then
                    m_Combo.SelectedRow = Nothing
                End If
            End Set
        End Property

        Public Overrides Function ToString() As String
            If m_Combo IsNot Nothing Then Return m_Combo.GetRowText(Me)
            Return MyBase.ToString()
        End Function
    End Class

    Public Class RowsCollection
        Inherits Collection(Of UltraGridRow)
        Public Function GetRowWithListIndex(ByVal listIndex As Integer) As UltraGridRow
            For Each r As UltraGridRow In Me
                If r.ListIndex = listIndex Then Return r
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' A drop-down list of the rows of a DataTable (DataSource), sorted by the first band's SortedColumns, each shown
    ''' with all its columns. Text is the DisplayMember cell (or the first) of the selected row, Value its ValueMember
    ''' cell; in DropDown style the user may also type text that matches no row.
    ''' </summary>
    Public Class UltraCombo
        Inherits ComboBox
        Implements ISupportInitialize

        Private m_DataSource As Object
        Private m_DisplayMember As String = ""
        Private m_ValueMember As String = ""
        Private m_Rows As New RowsCollection()
        Private m_Filling As Boolean

        Public Event ValueChanged As EventHandler

        Public Sub New()
            DrawMode = DrawMode.OwnerDrawFixed
            DisplayLayout.Bands.Add(New UltraGridBand("Band 0", -1))
            DisplayLayout.Bands(0).SortedColumns.Owner = Me
        End Sub

        Public ReadOnly Property DisplayLayout() As New UltraGridLayout()
        Public Property CharacterCasing() As CharacterCasing

        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return m_Rows
            End Get
        End Property

        Public Shadows Property DataSource() As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                m_DataSource = value
                RefreshRows()
            End Set
        End Property

        Public Shadows Property DisplayMember() As String
            Get
                Return m_DisplayMember
            End Get
            Set(ByVal value As String)
                m_DisplayMember = value
                RefreshRows()
            End Set
        End Property

        Public Shadows Property ValueMember() As String
            Get
                Return m_ValueMember
            End Get
            Set(ByVal value As String)
                m_ValueMember = value
            End Set
        End Property

        Public Shadows Property DropDownStyle() As UltraComboStyle
            Get
                Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDownList, UltraComboStyle.DropDownList, UltraComboStyle.DropDown)
            End Get
            Set(ByVal value As UltraComboStyle)
                MyBase.DropDownStyle = If(value = UltraComboStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        Public Property SelectedRow() As UltraGridRow
            Get
                If SelectedIndex < 0 OrElse SelectedIndex >= m_Rows.Count Then Return Nothing
                Return m_Rows(SelectedIndex)
            End Get
            Set(ByVal value As UltraGridRow)
                SelectedIndex = If(value Is Nothing, -1, m_Rows.IndexOf(value))
            End Set
        End Property

        Public ReadOnly Property ActiveRow() As UltraGridRow
            Get
                Return SelectedRow
            End Get
        End Property

        Public Property Value() As Object
            Get
                Dim row As UltraGridRow = SelectedRow
                If row Is Nothing Then Return If(DropDownStyle = UltraComboStyle.DropDown AndAlso Text <> "", Text, Nothing)
                If row.Cells.Exists(m_ValueMember) Then Return row.Cells(m_ValueMember).Value
                Return GetRowText(row)
            End Get
            Set(ByVal value As Object)
                For Each r As UltraGridRow In m_Rows
                    If value IsNot Nothing AndAlso r.Cells.Exists(m_ValueMember) AndAlso r.Cells(m_ValueMember).Text = Convert.ToString(value) Then
                        SelectedRow = r
                        Return
                    End If
                Next
                SelectedRow = Nothing
                If value Is Nothing Then MyBase.Text = ""
            End Set
        End Property

        ''' <summary>Setting selects the first row whose text matches (ignoring case); else no row stays selected.</summary>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                If m_Filling Then
                    MyBase.Text = value
                    Return
                End If
                For Each r As UltraGridRow In m_Rows
                    If String.Equals(GetRowText(r), value, StringComparison.OrdinalIgnoreCase) Then
                        SelectedRow = r
                        Return
                    End If
                Next
                SelectedRow = Nothing
                MyBase.Text = value
            End Set
        End Property

        Public Sub PerformAction(ByVal action As UltraComboAction)
            DroppedDown = (action = UltraComboAction.Dropdown)
        End Sub

        Friend Function GetRowText(ByVal row As UltraGridRow) As String
            If row.Cells.Exists(m_DisplayMember) Then Return row.Cells(m_DisplayMember).Text
            If row.Cells.Count > 0 Then Return row.Cells(0).Text
            Return ""
        End Function

        ''' <summary>Rebuilds the band's columns (keeping widths by key) and the rows from the data source.</summary>
        Friend Sub RefreshRows()
            ' Rows are a snapshot of the table's current rows, taken only when DataSource,
            ' DisplayMember or the sort keys are set. Rows added to or removed from the table
            ' later do not show until then, whereas Infragistics follows the bound list's changes.
            Dim table As DataTable = TryCast(m_DataSource, DataTable)
            Dim band As UltraGridBand = DisplayLayout.Bands(0)
            m_Rows = New RowsCollection()
            If table IsNot Nothing Then
                Dim cols As New List(Of UltraGridColumn)
                For Each dc As DataColumn In table.Columns
                    cols.Add(If(band.Columns.Contains(dc.ColumnName), band.Columns(dc.ColumnName), New UltraGridColumn(dc.ColumnName)))
                Next
                band.Columns.Clear()
                cols.ForEach(AddressOf band.Columns.Add)
                For Each rv As DataRowView In New DataView(table, "", band.SortedColumns.SortString(table), DataViewRowState.CurrentRows)
                    m_Rows.Add(New UltraGridRow(Me, Nothing, rv.Row, m_Rows.Count))
                Next
            End If
            m_Filling = True
            Try
                Items.Clear()
                For Each r As UltraGridRow In m_Rows
                    Items.Add(r)
                Next
            Finally
                m_Filling = False
            End Try
        End Sub

        Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
            Dim w As Integer = 0
            For Each c As UltraGridColumn In DisplayLayout.Bands(0).Columns
                w += c.Width
            Next
            DropDownWidth = Math.Max(Width, w)
            MyBase.OnDropDown(e)
        End Sub

        ''' <summary>Draws a row in the list as its columns side by side; the edit part shows its text.</summary>
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < m_Rows.Count Then
                Using b As New SolidBrush(e.ForeColor)
                    Dim row As UltraGridRow = m_Rows(e.Index)
                    If (e.State And DrawItemState.ComboBoxEdit) <> 0 Then
                        e.Graphics.DrawString(GetRowText(row), Font, b, e.Bounds)
                    Else
                        Dim x As Integer = e.Bounds.X
                        For Each c As UltraGridColumn In DisplayLayout.Bands(0).Columns
                            e.Graphics.DrawString(row.Cells(c.Key).Text, Font, b, New RectangleF(x, e.Bounds.Y, c.Width, e.Bounds.Height))
                            x += c.Width
                        Next
                    End If
                End Using
            End If
            e.DrawFocusRectangle()
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If Not m_Filling Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Not m_Filling AndAlso SelectedIndex < 0 Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A grid over the table of an UltraDataSource (or a DataTable), in data order until the user sorts it by a column
    ''' header; the first band's columns give the headers and widths.
    ''' </summary>
    Public Class UltraGrid
        Inherits DataGridView

        Private m_DataSource As Object

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
        End Sub

        Public ReadOnly Property DisplayLayout() As New UltraGridLayout()
        ''' <summary>
        ''' DataMember is only stored and never read; Infragistics uses it to pick which list of the
        ''' DataSource to show.
        ''' </summary>
        Public Shadows Property DataMember() As String

        Public Shadows Property DataSource() As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                m_DataSource = value
                MyBase.DataSource = If(TypeOf value Is UltraDataSource, CType(value, UltraDataSource).Table, value)
                ApplyLayout()
            End Set
        End Property

        ''' <summary>
        ''' Each read builds a new list of new row objects in the grid's shown order, so two reads
        ''' never give the same object for one row, whereas Infragistics keeps one UltraGridRow per
        ''' row. Each row here must be bound through a DataRowView.
        ''' </summary>
        Public Shadows ReadOnly Property Rows() As RowsCollection
            Get
                Dim list As New RowsCollection()
                For Each r As DataGridViewRow In MyBase.Rows
                    list.Add(New UltraGridRow(Nothing, r, CType(r.DataBoundItem, DataRowView).Row, r.Index))
                Next
                Return list
            End Get
        End Property

        Public ReadOnly Property ActiveRow() As UltraGridRow
            Get
                If CurrentRow Is Nothing Then Return Nothing
                Return New UltraGridRow(Nothing, CurrentRow, CType(CurrentRow.DataBoundItem, DataRowView).Row, CurrentRow.Index)
            End Get
        End Property

        Private Sub ApplyLayout()
            For Each c As DataGridViewColumn In Columns
                c.SortMode = DataGridViewColumnSortMode.Automatic
                If TypeOf c Is DataGridViewCheckBoxColumn Then c.ReadOnly = True
                If DisplayLayout.Bands.Count = 0 OrElse Not DisplayLayout.Bands(0).Columns.Contains(c.DataPropertyName) Then Continue For
                Dim uc As UltraGridColumn = DisplayLayout.Bands(0).Columns(c.DataPropertyName)
                c.Width = uc.Width
                If Not String.IsNullOrEmpty(uc.Header.Caption) Then c.HeaderText = uc.Header.Caption
            Next
        End Sub

        Protected Overrides Sub OnDataBindingComplete(ByVal e As DataGridViewBindingCompleteEventArgs)
            ApplyLayout()
            MyBase.OnDataBindingComplete(e)
        End Sub

        ''' <summary>A click on a check box writes the toggled value to its data row at once.</summary>
        Protected Overrides Sub OnCellMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse Not TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then Return
            Dim row As DataRow = CType(MyBase.Rows(e.RowIndex).DataBoundItem, DataRowView).Row
            Dim name As String = Columns(e.ColumnIndex).DataPropertyName
            row(name) = Not (TypeOf row(name) Is Boolean AndAlso CBool(row(name)))
        End Sub
    End Class

End Namespace
