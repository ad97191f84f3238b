Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

    ''' <summary>
    ''' One user's application: the command line it was started with and the entities of the user's database (names,
    ''' metadata, permissions and record names), read from the metadata tables.
    ''' </summary>
    Partial Public Class ZalleviaApplication
        Private Shared ReadOnly s_GlobalCoordinator As New ZalleviaMessageCoordinator
        Private ReadOnly m_Entities As New Dictionary(Of Long, EntityInfo)
        Private m_sCommandString As String
        Private m_oCommand As New ZalleviaCommand(Nothing)

        Public Sub New(ByVal Credentials As UserCredentials)
            UserCredentials = Credentials
        End Sub

        Public ReadOnly Property UserCredentials As UserCredentials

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

        ''' <summary>The entity named by the command line.</summary>
        Public Function GetEntityName() As String
            Return m_oCommand.EntityName
        End Function

        ''' <summary>The name of the entity with that ID, or Nothing.</summary>
        Public Function GetEntityName(ByVal EntityID As Long) As String
            Return Entity(EntityID)?.EntityMetaData.Name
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

        ''' <summary>The names of all entities, sorted.</summary>
        Public Function GetEntityList() As String()
            Return MetadataSingleton.Instance.Entities(UserCredentials).Select(Function(e) e.Name).OrderBy(Function(n) n).ToArray()
        End Function

        ''' <summary>The names of the entity's fields in their sequence, or Nothing for an unknown entity.</summary>
        Public Function GetEntityFieldList(ByVal Entity As String) As String()
            Return Me.Entity(Entity)?.EntityMetaData.Fields.Select(Function(f) f.Name).ToArray()
        End Function

        ''' <summary>The database of the entity's table and view (the entities database for an unknown entity).</summary>
        Public Function GetEntityBaseDatabase(ByVal EntityName As String) As String
            Return If(Entity(EntityName)?.EntityMetaData.BaseDatabase, UserCredentials.EntitiesDatabase)
        End Function

        ''' <summary>The view that the entity's records are read from, or Nothing for an unknown entity.</summary>
        Public Function GetEntityBaseView(ByVal EntityName As String) As String
            Return Entity(EntityName)?.EntityMetaData.BaseView
        End Function

        Public Function GetEntityPermissions(ByVal EntityName As String) As EntityPermissions
            Dim info As EntityInfo = Entity(EntityName)
            If info Is Nothing Then Throw New ArgumentException("There is no entity named '" & EntityName & "'.", NameOf(EntityName))
            Return info.GetPermissions()
        End Function

        ''' <summary>The name (name field) of the record, or "" when there is no such record.</summary>
        Public Function GetEntityRecordName(ByVal EntityName As String, ByVal RecordID As Long) As String
            Dim md As EntityLevelMetaData = Entity(EntityName)?.EntityMetaData
            If md Is Nothing OrElse md.NameField = "" Then Return ""
            Dim value As Object = RecordQuery(md, md.NameField, "ID", SqlDbType.BigInt, RecordID)
            Return If(value Is Nothing, "", value.ToString())
        End Function

        ''' <summary>The ID of the first record with that name, or -1 when there is none.</summary>
        Public Function GetEntityRecordIDFromRecordName(ByVal EntityName As String, ByVal RecordName As String) As Long
            Dim md As EntityLevelMetaData = Entity(EntityName)?.EntityMetaData
            If md Is Nothing OrElse md.NameField = "" Then Return -1
            Dim value As Object = RecordQuery(md, "ID", md.NameField, SqlDbType.NVarChar, RecordName)
            Return If(value Is Nothing, -1, CLng(value))
        End Function

        ''' <summary>The column of the first record (lowest ID) whose KeyColumn holds the value, or Nothing.</summary>
        Private Function RecordQuery(ByVal MetaData As EntityLevelMetaData, ByVal Column As String, ByVal KeyColumn As String, ByVal KeyType As SqlDbType, ByVal Key As Object) As Object
            Dim da As New DataAction(UserCredentials)
            Dim sql As String = "SELECT TOP 1 " & Column & " FROM " & MetaData.BaseDatabase & ".." & MetaData.BaseView & " WHERE " & KeyColumn & " = @Key ORDER BY ID"
            Dim dt As DataTable = da.GetDataTableParametrized(sql, CommandType.Text, {da.GetDataParameter("@Key", KeyType, Key)})
            If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return Nothing
            Return dt.Rows(0)(0)
        End Function

    End Class

    ''' <summary>
    ''' A parsed command line: "&lt;Entity&gt;|OPEN:&lt;id&gt;", "&lt;Entity&gt;|PRINT:&lt;id&gt;",
    ''' "&lt;Entity&gt;|PARAMS(&lt;Name&gt;=&lt;Value&gt;|…)" or "&lt;Entity&gt;|TEMPLATE"; the PARAMS part may also stand alone.
    ''' </summary>
    Public Class ZalleviaCommand
        Public ReadOnly Property EntityName As String = ""
        ''' <summary>"OPEN", "PRINT", "PARAMS", "TEMPLATE", or "" when none is given.</summary>
        Public ReadOnly Property CommandType As String = ""
        ''' <summary>The ID given to OPEN or PRINT; -1 when none (or no number) is given.</summary>
        Public ReadOnly Property RecordID As Long = -1
        ''' <summary>The whole "PARAMS(…)" part; "" for other commands.</summary>
        Public ReadOnly Property ParameterString As String = ""
        Public ReadOnly Property Parameters As New List(Of CommandStringParameter)

        Public Sub New(ByVal CommandString As String)
            Dim s As String = If(CommandString, "").Trim()
            Dim p As Integer = s.IndexOf("PARAMS(", StringComparison.OrdinalIgnoreCase)
            If p >= 0 Then
                EntityName = s.Substring(0, p).TrimEnd("|"c).Trim()
                CommandType = "PARAMS"
                ParameterString = s.Substring(p)
                Dim list As String = ParameterString.Substring(7)
                If list.LastIndexOf(")"c) >= 0 Then list = list.Substring(0, list.LastIndexOf(")"c))
                For Each pair As String In list.Split("|"c)
                    Dim eq As Integer = pair.IndexOf("="c)
                    If eq > 0 Then Parameters.Add(New CommandStringParameter(pair.Substring(0, eq).Trim(), pair.Substring(eq + 1)))
                Next
            Else
                p = s.IndexOf("|"c)
                EntityName = If(p < 0, s, s.Substring(0, p)).Trim()
                Dim command As String = If(p < 0, "", s.Substring(p + 1))
                Dim colon As Integer = command.IndexOf(":"c)
                CommandType = If(colon < 0, command, command.Substring(0, colon)).Trim().ToUpperInvariant()
                Dim id As Long
                If colon >= 0 AndAlso Long.TryParse(command.Substring(colon + 1).Trim(), id) Then RecordID = id
            End If
        End Sub
    End Class

    ''' <summary>One Name=Value pair of a PARAMS command.</summary>
    Public Class CommandStringParameter
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object

        Public Sub New(ByVal Name As String, ByVal Value As Object)
            Me.Name = Name
            Me.Value = Value
        End Sub
    End Class

End Namespace
