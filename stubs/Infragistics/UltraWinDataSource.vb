' Stand-in for Infragistics.Win.UltraWinDataSource (Infragistics NetAdvantage): an in-memory data source of one band,
' kept in a DataTable that an UltraGrid shows.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinDataSource

    Public Class UltraDataColumn
        Friend ReadOnly Column As DataColumn

        Public Sub New(ByVal key As String)
            Column = New DataColumn(key, GetType(String))
        End Sub

        Public ReadOnly Property Key() As String
            Get
                Return Column.ColumnName
            End Get
        End Property

        Public Property DataType() As Type
            Get
                Return Column.DataType
            End Get
            Set(ByVal value As Type)
                Column.DataType = value
            End Set
        End Property
    End Class

    Public Class UltraDataColumnsCollection
        Private ReadOnly m_Table As DataTable
        Friend Sub New(ByVal table As DataTable)
            m_Table = table
        End Sub
        Public Sub AddRange(ByVal columns As Object())
            For Each c As UltraDataColumn In columns
                m_Table.Columns.Add(c.Column)
            Next
        End Sub
    End Class

    Public Class UltraDataBand
        Friend Sub New(ByVal table As DataTable)
            Columns = New UltraDataColumnsCollection(table)
        End Sub
        Public ReadOnly Property Columns() As UltraDataColumnsCollection
    End Class

    Public Class UltraDataRow
        Private ReadOnly m_Row As DataRow
        Friend Sub New(ByVal row As DataRow)
            m_Row = row
        End Sub
        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return m_Row(index)
            End Get
            Set(ByVal value As Object)
                m_Row(index) = If(value, DBNull.Value)
            End Set
        End Property
        Default Public Property Item(ByVal key As String) As Object
            Get
                Return m_Row(key)
            End Get
            Set(ByVal value As Object)
                m_Row(key) = If(value, DBNull.Value)
            End Set
        End Property
    End Class

    Public Class UltraDataRowsCollection
        Private ReadOnly m_Table As DataTable
        Friend Sub New(ByVal table As DataTable)
            m_Table = table
        End Sub
        Public ReadOnly Property Count() As Integer
            Get
                Return m_Table.Rows.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraDataRow
            Get
                ' Each call wraps the DataRow in a new UltraDataRow, so two reads of the same
                ' index give different objects, unlike Infragistics, which keeps one row object
                ' per row.
                Return New UltraDataRow(m_Table.Rows(index))
            End Get
        End Property
        Public Sub Clear()
            m_Table.Rows.Clear()
        End Sub
        ''' <summary>Appends an empty row. No add events are raised here either way.</summary>
        Public Function Add(ByVal raiseAddEvents As Boolean) As UltraDataRow
            Dim r As DataRow = m_Table.NewRow()
            m_Table.Rows.Add(r)
            Return New UltraDataRow(r)
        End Function
    End Class

    Public Class UltraDataSource
        Inherits Component
        Implements ISupportInitialize

        Friend ReadOnly Table As New DataTable("Band 0")

        Public Sub New()
            Band = New UltraDataBand(Table)
            Rows = New UltraDataRowsCollection(Table)
        End Sub

        Public ReadOnly Property Band() As UltraDataBand
        Public ReadOnly Property Rows() As UltraDataRowsCollection

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
