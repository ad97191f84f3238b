Imports System.Collections.Specialized

Namespace DataServices

    ''' <summary>
    ''' The signed-in user's session: who the user is, the culture, and the database that holds the entities.
    ''' </summary>
    <Serializable()>
    Public Class UserCredentials
        Public Property ZalleviaUserID As Long
        Public Property SQLLogin As String
        Public Property CultureID As Long
        Public Property EntitiesDatabase As String

        ''' <summary>Further named values of the session (read with Contains and Item).</summary>
        Public ReadOnly Property Parameters As New HybridDictionary(True)
    End Class

End Namespace
