Namespace BusinessLogic.GenericEntity

    ''' <summary>The records that refer to one record.</summary>
    Public Class EntityDependenciesBase
        Inherits List(Of ZalleviaGenericEntityBase)
    End Class

End Namespace
