Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

    ''' <summary>A command of the user interface (a row of Commands), e.g. DATACONTROL_SAVE, with its culture strings.</summary>
    Public Class CommandMetaData

#Region " Private Variables "
        Private ReadOnly m_CultureStringID As Long
        Private ReadOnly m_ToolTipCultureStringID As Long
#End Region

#Region " Properties "
        ''' <summary>The culture string of the command's caption; 0 for none.</summary>
        Public ReadOnly Property CultureStringID() As Long
            Get
                Return m_CultureStringID
            End Get
        End Property

        ''' <summary>The culture string of the command's tooltip; 0 for none.</summary>
        Public ReadOnly Property ToolTipCultureStringID() As Long
            Get
                Return m_ToolTipCultureStringID
            End Get
        End Property
#End Region

#Region " Constructor "
        Friend Sub New(ByVal Row As DataRow)
            m_CultureStringID = Number(Row("CultureStringID"))
            m_ToolTipCultureStringID = Number(Row("ToolTipCultureStringID"))
        End Sub
#End Region

    End Class

    ''' <summary>The commands of a database, read once and shared by every application of that database.</summary>
    Public NotInheritable Class CommandMetadataCache

#Region " Private Variables "
        Private Shared ReadOnly s_Caches As New MetadataStore(Of CommandMetadataCache)(AddressOf CreateCache)
        Private ReadOnly m_Credentials As UserCredentials
        Private m_Commands As Dictionary(Of String, CommandMetaData)
#End Region

#Region " Constructor "
        Private Sub New(ByVal Credentials As UserCredentials)
            m_Credentials = Credentials
        End Sub
#End Region

#Region " Public Methods "
        Public Shared Function Instance(ByVal App As ZalleviaApplication) As CommandMetadataCache
            Return s_Caches.Get(App.UserCredentials)
        End Function

        ''' <summary>The command with that name (any case), or Nothing. Refresh reads the commands again first.</summary>
        Public Function Commands(ByVal Name As String, ByVal Refresh As Boolean) As CommandMetaData
            SyncLock Me
                If Refresh OrElse m_Commands Is Nothing Then
                    Dim da As New DataAction(m_Credentials)
                    Dim loaded As New Dictionary(Of String, CommandMetaData)(StringComparer.OrdinalIgnoreCase)
                    For Each row As DataRow In da.GetDataTable("SELECT Name, CultureStringID, ToolTipCultureStringID FROM " & m_Credentials.EntitiesDatabase & "..Commands").Rows
                        loaded(Text(row("Name"))) = New CommandMetaData(row)
                    Next
                    m_Commands = loaded
                End If
                Dim command As CommandMetaData = Nothing
                m_Commands.TryGetValue(If(Name, ""), command)
                Return command
            End SyncLock
        End Function
#End Region

#Region " Private Methods "
        ''' <summary>A new cache of the commands of the user's database (MetadataStore keeps one per database).</summary>
        Private Shared Function CreateCache(ByVal Credentials As UserCredentials) As CommandMetadataCache
            Return New CommandMetadataCache(Credentials)
        End Function
#End Region

    End Class

End Namespace
