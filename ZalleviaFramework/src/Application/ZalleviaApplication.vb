Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

    ''' <summary>
    ''' One user's application: the command line it was started with and the entities of the user's database (names,
    ''' metadata, permissions and record names), read from the metadata tables.
    ''' </summary>
    Partial Public Class ZalleviaApplication

#Region " Private Variables "
        Private Shared ReadOnly s_GlobalCoordinator As New ZalleviaMessageCoordinator
        Private ReadOnly m_Entities As New Dictionary(Of Long, EntityInfo)
        Private m_sCommandString As String
        Private m_oCommand As New ZalleviaCommand(Nothing)
        Private ReadOnly m_oUserCredentials As UserCredentials
#End Region

#Region " Properties "
        Public ReadOnly Property UserCredentials() As UserCredentials
            Get
                Return m_oUserCredentials
            End Get
        End Property

        ''' <summary>The message coordinator shared by every application of the process.</summary>
        Public ReadOnly Property GlobalMessageCoordinator As ZalleviaMessageCoordinator
            Get
                Return s_GlobalCoordinator
            End Get
        End Property

        ''' <summary>The command line, e.g. "Contacts|OPEN:1"; setting it parses it into Command.</summary>
        Public Property CommandString As String
            Get
                Return m_sCommandString
            End Get
            Set(ByVal value As String)
                m_sCommandString = value
                m_oCommand = New ZalleviaCommand(value)
            End Set
        End Property

        Public ReadOnly Property Command As ZalleviaCommand
            Get
                Return m_oCommand
            End Get
        End Property
#End Region

#Region " Constructor "
        Public Sub New(ByVal Credentials As UserCredentials)
            m_oUserCredentials = Credentials
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The entity named by the command line.</summary>
        Public Function GetEntityName() As String
            Return m_oCommand.EntityName
        End Function

        ''' <summary>The name of the entity with that ID, or Nothing.</summary>
        Public Function GetEntityName(ByVal EntityID As Long) As String
            Dim info As EntityInfo = Entity(EntityID)
            If info Is Nothing Then Return Nothing
            Return info.EntityMetaData.Name
        End Function

        ''' <summary>The entity's ID, or -1 for an unknown entity.</summary>
        Public Function GetEntityID(ByVal EntityName As String) As Long
            Dim info As EntityInfo = Entity(EntityName)
            Return If(info Is Nothing, -1, info.EntityMetaData.ID)
        End Function

        ''' <summary>The entity as this user sees it, or Nothing for an unknown entity.</summary>
        Public Function Entity(ByVal EntityName As String) As EntityInfo
            Return Info(MetadataSingleton.Instance.EntityMetaData(EntityName, UserCredentials))
        End Function

        Public Function Entity(ByVal EntityID As Long) As EntityInfo
            Return Info(MetadataSingleton.Instance.EntityMetaData(EntityID, UserCredentials))
        End Function

        ''' <summary>The names of all entities, sorted.</summary>
        Public Function GetEntityList() As String()
            Dim names As New List(Of String)
            For Each md As EntityLevelMetaData In MetadataSingleton.Instance.Entities(UserCredentials)
                names.Add(md.Name)
            Next
            names.Sort()
            Return names.ToArray()
        End Function

        ''' <summary>The names of the entity's fields in their sequence, or Nothing for an unknown entity.</summary>
        Public Function GetEntityFieldList(ByVal Entity As String) As String()
            Dim info As EntityInfo = Me.Entity(Entity)
            If info Is Nothing Then Return Nothing
            Dim names As New List(Of String)
            For Each f As EntityFieldMetaData In info.EntityMetaData.Fields
                names.Add(f.Name)
            Next
            Return names.ToArray()
        End Function

        ''' <summary>The database of the entity's table and view (the entities database for an unknown entity).</summary>
        Public Function GetEntityBaseDatabase(ByVal EntityName As String) As String
            Dim info As EntityInfo = Entity(EntityName)
            If info Is Nothing Then Return UserCredentials.EntitiesDatabase
            Return If(info.EntityMetaData.BaseDatabase, UserCredentials.EntitiesDatabase)
        End Function

        ''' <summary>The view that the entity's records are read from, or Nothing for an unknown entity.</summary>
        Public Function GetEntityBaseView(ByVal EntityName As String) As String
            Dim info As EntityInfo = Entity(EntityName)
            If info Is Nothing Then Return Nothing
            Return info.EntityMetaData.BaseView
        End Function

        Public Function GetEntityPermissions(ByVal EntityName As String) As EntityPermissions
            Dim info As EntityInfo = Entity(EntityName)
            If info Is Nothing Then Throw New ArgumentException("There is no entity named '" & EntityName & "'.", "EntityName")
            Return info.GetPermissions()
        End Function

        ''' <summary>The name (name field) of the record, or "" when there is no such record.</summary>
        Public Function GetEntityRecordName(ByVal EntityName As String, ByVal RecordID As Long) As String
            Dim info As EntityInfo = Entity(EntityName)
            Dim md As EntityLevelMetaData = Nothing
            If info IsNot Nothing Then md = info.EntityMetaData
            If md Is Nothing OrElse md.NameField = "" Then Return ""
            Dim value As Object = RecordQuery(md, md.NameField, "ID", SqlDbType.BigInt, RecordID)
            Return If(value Is Nothing, "", value.ToString())
        End Function

        ''' <summary>The ID of the first record with that name, or -1 when there is none.</summary>
        Public Function GetEntityRecordIDFromRecordName(ByVal EntityName As String, ByVal RecordName As String) As Long
            Dim info As EntityInfo = Entity(EntityName)
            Dim md As EntityLevelMetaData = Nothing
            If info IsNot Nothing Then md = info.EntityMetaData
            If md Is Nothing OrElse md.NameField = "" Then Return -1
            Dim value As Object = RecordQuery(md, "ID", md.NameField, SqlDbType.NVarChar, RecordName)
            Return If(value Is Nothing, -1, CLng(value))
        End Function
#End Region

#Region " Private Methods "
        Private Function Info(ByVal MetaData As EntityLevelMetaData) As EntityInfo
            If MetaData Is Nothing Then Return Nothing
            SyncLock m_Entities
                Dim result As EntityInfo = Nothing
                If Not m_Entities.TryGetValue(MetaData.ID, result) Then
                    result = New EntityInfo(MetaData, UserCredentials)
                    m_Entities.Add(MetaData.ID, result)
                End If
                Return result
            End SyncLock
        End Function

        ''' <summary>The column of the first record (lowest ID) whose KeyColumn holds the value, or Nothing.</summary>
        Private Function RecordQuery(ByVal MetaData As EntityLevelMetaData, ByVal Column As String, ByVal KeyColumn As String, ByVal KeyType As SqlDbType, ByVal Key As Object) As Object
            Dim da As New DataAction(UserCredentials)
            Dim sql As String = "SELECT TOP 1 " & Column & " FROM " & MetaData.BaseDatabase & ".." & MetaData.BaseView & " WHERE " & KeyColumn & " = @Key ORDER BY ID"
            Dim dt As DataTable = da.GetDataTableParametrized(sql, CommandType.Text, {da.GetDataParameter("@Key", KeyType, Key)})
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return Nothing
            Return dt.Rows(0)(0)
        End Function
#End Region

    End Class

    ''' <summary>
    ''' A parsed command line: "&lt;Entity&gt;|OPEN:&lt;id&gt;", "&lt;Entity&gt;|PRINT:&lt;id&gt;",
    ''' "&lt;Entity&gt;|PARAMS(&lt;Name&gt;=&lt;Value&gt;|…)" or "&lt;Entity&gt;|TEMPLATE"; the PARAMS part may also stand alone.
    ''' </summary>
    Public Class ZalleviaCommand

#Region " Private Variables "
        Private ReadOnly m_sEntityName As String = ""
        Private ReadOnly m_sCommandType As String = ""
        Private ReadOnly m_lRecordID As Long = -1
        Private ReadOnly m_sParameterString As String = ""
        Private ReadOnly m_lstParameters As New List(Of CommandStringParameter)
#End Region

#Region " Properties "
        Public ReadOnly Property EntityName() As String
            Get
                Return m_sEntityName
            End Get
        End Property

        ''' <summary>"OPEN", "PRINT", "PARAMS", "TEMPLATE", or "" when none is given.</summary>
        Public ReadOnly Property CommandType() As String
            Get
                Return m_sCommandType
            End Get
        End Property

        ''' <summary>The ID given to OPEN or PRINT; -1 when none (or no number) is given.</summary>
        Public ReadOnly Property RecordID() As Long
            Get
                Return m_lRecordID
            End Get
        End Property

        ''' <summary>The whole "PARAMS(…)" part; "" for other commands.</summary>
        Public ReadOnly Property ParameterString() As String
            Get
                Return m_sParameterString
            End Get
        End Property

        Public ReadOnly Property Parameters() As List(Of CommandStringParameter)
            Get
                Return m_lstParameters
            End Get
        End Property
#End Region

#Region " Constructor "
        Public Sub New(ByVal CommandString As String)
            Dim s As String = If(CommandString, "").Trim()
            Dim p As Integer = s.IndexOf("PARAMS(", StringComparison.OrdinalIgnoreCase)
            If p >= 0 Then
                m_sEntityName = s.Substring(0, p).TrimEnd("|"c).Trim()
                m_sCommandType = "PARAMS"
                m_sParameterString = s.Substring(p)
                Dim list As String = ParameterString.Substring(7)
                If list.LastIndexOf(")"c) >= 0 Then list = list.Substring(0, list.LastIndexOf(")"c))
                For Each pair As String In list.Split("|"c)
                    Dim eq As Integer = pair.IndexOf("="c)
                    If eq > 0 Then Parameters.Add(New CommandStringParameter(pair.Substring(0, eq).Trim(), pair.Substring(eq + 1)))
                Next
            Else
                p = s.IndexOf("|"c)
                m_sEntityName = If(p < 0, s, s.Substring(0, p)).Trim()
                Dim command As String = If(p < 0, "", s.Substring(p + 1))
                Dim colon As Integer = command.IndexOf(":"c)
                m_sCommandType = If(colon < 0, command, command.Substring(0, colon)).Trim().ToUpperInvariant()
                Dim id As Long
                If colon >= 0 AndAlso Long.TryParse(command.Substring(colon + 1).Trim(), id) Then m_lRecordID = id
            End If
        End Sub
#End Region

    End Class

    ''' <summary>One Name=Value pair of a PARAMS command.</summary>
    Public Class CommandStringParameter

#Region " Private Variables "
        Private ReadOnly m_sName As String
        Private ReadOnly m_oValue As Object
#End Region

#Region " Properties "
        Public ReadOnly Property Name() As String
            Get
                Return m_sName
            End Get
        End Property

        Public ReadOnly Property Value() As Object
            Get
                Return m_oValue
            End Get
        End Property
#End Region

#Region " Constructor "
        Public Sub New(ByVal Name As String, ByVal Value As Object)
            m_sName = Name
            m_oValue = Value
        End Sub
#End Region

    End Class

End Namespace
