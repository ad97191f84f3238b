''' <summary>
''' Keeps the controls in list order plus two case-insensitive maps: DataField to control for
''' lookup, and hash code string for duplicate checks.
''' </summary>
Public Class BoundControlCollection : Inherits System.Collections.CollectionBase

#Region "Private Members"
    Private m_oDataFields As Hashtable
    Private m_oExists As Hashtable
    Shared m_oSync As Object = New Object
#End Region

#Region "New"
    Public Sub New()
        ' Case-insensitive keys mean "Name" and "NAME" find the same control.
        m_oDataFields = New Hashtable(New System.Collections.CaseInsensitiveHashCodeProvider, New System.Collections.CaseInsensitiveComparer)
        m_oExists = New Hashtable(New System.Collections.CaseInsensitiveHashCodeProvider, New System.Collections.CaseInsensitiveComparer)
    End Sub
#End Region

#Region "Properties"

    Default Public ReadOnly Property Item(ByVal index As Integer) As UserControl
        Get
            Return CType(Me.List.Item(index), UserControl)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal DataField As String) As UserControl
        Get
            ' An unknown field returns Nothing rather than throwing.
            If m_oDataFields.Item(DataField) Is Nothing Then
                Return Nothing
            Else
                Return CType(m_oDataFields.Item(DataField), UserControl)
            End If
        End Get
    End Property

#End Region

#Region "Methods"

    Friend Sub RemoveAt(ByVal index As Integer)
        Me.Remove(Me(index))
    End Sub

    ''' <summary>
    ''' Rebuilds only the field map from the list; as in Add, the first listed control of a DataField
    ''' keeps the lookup, and controls with an empty DataField get none.
    ''' </summary>
    Friend Sub LoadDataFields()
        'Call this after Deserialization 
        'to load up the data fields
        m_oDataFields.Clear()
        Dim i As Integer
        For i = 0 To List.Count - 1
            'Check to see if the item implments the IZalleviaBoundControl Interface
            'after this object is instantiated during deserialization, 
            'we may have to check for the DataField property to be non-null,
            'depending on the type implemeting IZalleviaDataFieldControlBase for the DataField property
            If Not List.Item(i).GetType.GetInterface("IZalleviaDataFieldControlBase") Is Nothing Then
                If Not CType(List.Item(i), IZalleviaDataFieldControlBase).DataField Is Nothing _
                AndAlso CType(List.Item(i), IZalleviaDataFieldControlBase).DataField.Length > 0 _
                AndAlso m_oDataFields.Item(CType(List.Item(i), IZalleviaDataFieldControlBase).DataField) Is Nothing Then
                    m_oDataFields.Add(CType(List.Item(i), IZalleviaDataFieldControlBase).DataField, List.Item(i))
                End If
            End If
        Next
    End Sub
    Friend Function Add(ByVal value As IZalleviaControlBase) As Integer
        If value Is Nothing Then Exit Function
        ' A control whose hash code string is already recorded is skipped, and the function then
        ' returns 0 rather than a list index.
        If Not m_oExists.Item(value.GetHashCode.ToString) Is Nothing Then Exit Function
        Dim i As Integer = MyBase.List.Add(value)
        m_oExists.Add(value.GetHashCode.ToString, value.GetHashCode)

        'Check to see if the item implments the IZalleviaBoundControl Interface
        If Not value.GetType.GetInterface("IZalleviaDataFieldControlBase") Is Nothing Then
            'after this object is instantiated during deserialization, 
            'we may have to check for the DataField property to be non-null
            'therefore we add specific handling here to check for that condition.
            If Not CType(value, IZalleviaDataFieldControlBase).DataField Is Nothing _
            AndAlso CType(value, IZalleviaDataFieldControlBase).DataField.Length > 0 Then
                ' When two controls share a DataField, the first one added keeps the lookup; later
                ' ones are only in the list.
                If m_oDataFields.Item(CType(value, IZalleviaDataFieldControlBase).DataField) Is Nothing Then
                    m_oDataFields.Add(CType(value, IZalleviaDataFieldControlBase).DataField, value)
                End If
            End If
        End If
        Return i
    End Function

    Friend Sub Remove(ByVal value As IZalleviaControlBase)
        If value Is Nothing Then Exit Sub
        ' The lock object is Shared, so removals and clears serialize across every collection
        ' instance.
        SyncLock m_oSync
            If m_oExists.Item(value.GetHashCode.ToString) Is Nothing Then Exit Sub
            'Check to see if the item implments the IZalleviaBoundControl Interface
            If Not value.GetType.GetInterface("IZalleviaDataFieldControlBase") Is Nothing Then
                'after this object is instantiated during deserialization, 
                'we may have to check for the DataField property to be non-null,
                'therefore we add specific handling here to check for that condition.
                If Not CType(value, IZalleviaDataFieldControlBase).DataField Is Nothing _
                AndAlso CType(value, IZalleviaDataFieldControlBase).DataField.Length > 0 _
                AndAlso m_oDataFields.Item(CType(value, IZalleviaDataFieldControlBase).DataField) Is value Then
                    m_oDataFields.Remove(CType(value, IZalleviaDataFieldControlBase).DataField)
                End If
            End If
            MyBase.List.Remove(value)
            m_oExists.Remove(value.GetHashCode.ToString)
        End SyncLock
    End Sub

    Friend Sub Clear()
        SyncLock m_oSync
            m_oDataFields.Clear()
            m_oExists.Clear()
            MyBase.Clear()
        End SyncLock
    End Sub

#End Region

End Class
