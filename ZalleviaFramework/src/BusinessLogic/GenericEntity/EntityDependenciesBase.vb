Namespace BusinessLogic.GenericEntity

    ''' <summary>The records that refer to one record (that of EntityName with RecordID).</summary>
    Public Class EntityDependenciesBase
        Inherits List(Of ZalleviaGenericEntityBase)

#Region " Private Variables "
        ''' <summary>
        ''' Read-only and set only by the constructor, so the record that the list describes cannot
        ''' change after it is built.
        ''' </summary>
        Private ReadOnly m_EntityName As String
        Private ReadOnly m_RecordID As Long
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Stores only which record the list is about; the list starts empty, and the referring
        ''' records are added through the inherited List methods.
        ''' </summary>
        Public Sub New(ByVal EntityName As String, ByVal RecordID As Long)
            m_EntityName = EntityName
            m_RecordID = RecordID
        End Sub
#End Region

#Region " Properties "
        Public ReadOnly Property EntityName() As String
            Get
                Return m_EntityName
            End Get
        End Property

        Public ReadOnly Property RecordID() As Long
            Get
                Return m_RecordID
            End Get
        End Property
#End Region

    End Class

End Namespace
