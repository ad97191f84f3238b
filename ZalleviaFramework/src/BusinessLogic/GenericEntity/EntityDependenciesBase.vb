Namespace BusinessLogic.GenericEntity

    ''' <summary>The records that refer to one record (that of EntityName with RecordID).</summary>
    Public Class EntityDependenciesBase
        Inherits List(Of ZalleviaGenericEntityBase)

        Public Sub New(ByVal EntityName As String, ByVal RecordID As Long)
            Me.EntityName = EntityName
            Me.RecordID = RecordID
        End Sub

        Public ReadOnly Property EntityName As String
        Public ReadOnly Property RecordID As Long
    End Class

End Namespace
