Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

    ''' <summary>An entity as one user sees it: its metadata and the user's permissions on it.</summary>
    Public Class EntityInfo
        Private ReadOnly m_Credentials As UserCredentials
        Private m_Permissions As EntityPermissions
        Private m_FieldPermissions As EntityFieldPermissions

        Public Sub New(ByVal MetaData As EntityLevelMetaData, ByVal Credentials As UserCredentials)
            EntityMetaData = MetaData
            m_Credentials = Credentials
        End Sub

        Public ReadOnly Property EntityMetaData As EntityLevelMetaData

        Public ReadOnly Property DisplayName As String
            Get
                Return EntityMetaData.DisplayName
            End Get
        End Property

        Public ReadOnly Property IsSubType As Boolean
            Get
                Return EntityMetaData.IsSubType
            End Get
        End Property

        Public ReadOnly Property NameField As String
            Get
                Return EntityMetaData.NameField
            End Get
        End Property

        Public ReadOnly Property spAddToList As String
            Get
                Return EntityMetaData.spAddToList
            End Get
        End Property

        ''' <summary>The user's permissions on the entity, read once.</summary>
        Public Function GetPermissions() As EntityPermissions
            If m_Permissions Is Nothing Then m_Permissions = EntityPermissions.Load(m_Credentials, EntityMetaData.ID)
            Return m_Permissions
        End Function

        ''' <summary>The user's permissions on each field, read once.</summary>
        Public Function GetFieldPermissions() As EntityFieldPermissions
            If m_FieldPermissions Is Nothing Then m_FieldPermissions = EntityFieldPermissions.Load(m_Credentials, EntityMetaData.ID)
            Return m_FieldPermissions
        End Function
    End Class

    ''' <summary>What a user may do with one field of an entity with field-level security.</summary>
    Public Class EntityFieldPermission
        Public ReadOnly Property Read As EntityPermissionType
        Public ReadOnly Property Edit As EntityPermissionType
        ''' <summary>Whether the field may be edited in a grid of sub-type records.</summary>
        Public ReadOnly Property InPlaceEdit As EntityPermissionType

        Friend Sub New(ByVal Read As Boolean, ByVal Edit As Boolean, ByVal InPlaceEdit As Boolean)
            Me.Read = If(Read, EntityPermissionType.Allow, EntityPermissionType.Deny)
            Me.Edit = If(Edit, EntityPermissionType.Allow, EntityPermissionType.Deny)
            Me.InPlaceEdit = If(InPlaceEdit, EntityPermissionType.Allow, EntityPermissionType.Deny)
        End Sub
    End Class

    ''' <summary>
    ''' A user's field permissions on an entity (EntityFieldPermissions rows): a row for the user wins over a row for
    ''' every user (UserID 0); a field without a row is allowed everything.
    ''' </summary>
    Public Class EntityFieldPermissions
        Private ReadOnly m_Fields As New Dictionary(Of String, EntityFieldPermission)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal FieldName As String) As EntityFieldPermission
            Get
                Dim permission As EntityFieldPermission = Nothing
                If m_Fields.TryGetValue(FieldName, permission) Then Return permission
                Return New EntityFieldPermission(True, True, True)
            End Get
        End Property

        Friend Shared Function Load(ByVal Credentials As UserCredentials, ByVal EntityID As Long) As EntityFieldPermissions
            Dim result As New EntityFieldPermissions
            Dim rows As DataTable = EntityPermissions.ReadRows(Credentials, EntityID, "FieldName, UserID, CanRead, CanEdit, InPlaceEdit", "EntityFieldPermissions")
            For Each row As DataRow In rows.Select("", "UserID ASC")
                result.m_Fields(Text(row("FieldName"))) = New EntityFieldPermission(Flag(row("CanRead")), Flag(row("CanEdit")), Flag(row("InPlaceEdit")))
            Next
            Return result
        End Function
    End Class

End Namespace
