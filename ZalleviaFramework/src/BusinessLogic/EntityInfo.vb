Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic

    ''' <summary>An entity as one user sees it: its metadata and the user's permissions on it.</summary>
    Public Class EntityInfo

#Region " Private Variables "
        Private ReadOnly m_Credentials As UserCredentials
        ''' <summary>
        ''' Nothing until GetPermissions is first called, then reused by this instance.
        ''' </summary>
        Private m_Permissions As EntityPermissions
        ''' <summary>
        ''' Nothing until GetFieldPermissions is first called, then reused by this instance.
        ''' </summary>
        Private m_FieldPermissions As EntityFieldPermissions
        Private ReadOnly m_EntityMetaData As EntityLevelMetaData
#End Region

#Region " Properties "
        Public ReadOnly Property EntityMetaData() As EntityLevelMetaData
            Get
                Return m_EntityMetaData
            End Get
        End Property

        ''' <summary>
        ''' These properties forward to the metadata given to the constructor, so that metadata must
        ''' not be Nothing.
        ''' </summary>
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
#End Region

#Region " Constructor "
        Public Sub New(ByVal MetaData As EntityLevelMetaData, ByVal Credentials As UserCredentials)
            m_EntityMetaData = MetaData
            m_Credentials = Credentials
        End Sub
#End Region

#Region " Public Methods "
        ''' <summary>The user's permissions on the entity, read once.</summary>
        Public Function GetPermissions() As EntityPermissions
            ' Loads on the first call only. Later calls return the same object, so changes to the
            ' user's permissions are not seen by this instance.
            If m_Permissions Is Nothing Then m_Permissions = EntityPermissions.Load(m_Credentials, EntityMetaData.ID)
            Return m_Permissions
        End Function

        ''' <summary>The user's permissions on each field, read once.</summary>
        Public Function GetFieldPermissions() As EntityFieldPermissions
            ' Reads the field rows once for this entity's ID; later calls reuse the result.
            If m_FieldPermissions Is Nothing Then m_FieldPermissions = EntityFieldPermissions.Load(m_Credentials, EntityMetaData.ID)
            Return m_FieldPermissions
        End Function
#End Region

    End Class

    ''' <summary>What a user may do with one field of an entity with field-level security.</summary>
    Public Class EntityFieldPermission

#Region " Private Variables "
        ''' <summary>
        ''' Each of the three holds only Allow or Deny, mapped from a boolean in the constructor.
        ''' </summary>
        Private ReadOnly m_Read As EntityPermissionType
        Private ReadOnly m_Edit As EntityPermissionType
        Private ReadOnly m_InPlaceEdit As EntityPermissionType
#End Region

#Region " Properties "
        Public ReadOnly Property Read() As EntityPermissionType
            Get
                Return m_Read
            End Get
        End Property

        Public ReadOnly Property Edit() As EntityPermissionType
            Get
                Return m_Edit
            End Get
        End Property

        ''' <summary>Whether the field may be edited in a grid of sub-type records.</summary>
        Public ReadOnly Property InPlaceEdit() As EntityPermissionType
            Get
                Return m_InPlaceEdit
            End Get
        End Property
#End Region

#Region " Constructor "
        Friend Sub New(ByVal Read As Boolean, ByVal Edit As Boolean, ByVal InPlaceEdit As Boolean)
            m_Read = If(Read, EntityPermissionType.Allow, EntityPermissionType.Deny)
            m_Edit = If(Edit, EntityPermissionType.Allow, EntityPermissionType.Deny)
            m_InPlaceEdit = If(InPlaceEdit, EntityPermissionType.Allow, EntityPermissionType.Deny)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' A user's field permissions on an entity (EntityFieldPermissions rows): a row for the user wins over a row for
    ''' every user (UserID 0); a field without a row is allowed everything.
    ''' </summary>
    Public Class EntityFieldPermissions

#Region " Private Variables "
        ''' <summary>
        ''' Keyed by field name in any case, with one entry per field. When several rows name the
        ''' same field, the last one written wins.
        ''' </summary>
        Private ReadOnly m_Fields As New Dictionary(Of String, EntityFieldPermission)(StringComparer.OrdinalIgnoreCase)
#End Region

#Region " Properties "
        Default Public ReadOnly Property Item(ByVal FieldName As String) As EntityFieldPermission
            Get
                Dim permission As EntityFieldPermission = Nothing
                ' TryGetValue finds a field whose name differs only in case.
                If m_Fields.TryGetValue(FieldName, permission) Then Return permission
                ' A field with no row gets a new all-Allow permission on every lookup. Changing
                ' that object does not change this collection.
                Return New EntityFieldPermission(True, True, True)
            End Get
        End Property
#End Region

#Region " Friend Methods "
        Friend Shared Function Load(ByVal Credentials As UserCredentials, ByVal EntityID As Long) As EntityFieldPermissions
            Dim result As New EntityFieldPermissions
            ' Asks for the named columns of the EntityFieldPermissions table for this entity,
            ' using the user's credentials.
            Dim rows As DataTable = EntityPermissions.ReadRows(Credentials, EntityID, "FieldName, UserID, CanRead, CanEdit, InPlaceEdit", "EntityFieldPermissions")
            ' Sorting by UserID ascending writes the UserID 0 row first, so a row for a user with
            ' a positive ID overwrites it. For example, if field "Salary" has a row with UserID 0
            ' and CanRead 1, and a row with UserID 42 and CanRead 0, user 42 ends up with Read =
            ' Deny.
            For Each row As DataRow In rows.Select("", "UserID ASC")
                result.m_Fields(Text(row("FieldName"))) = New EntityFieldPermission(Flag(row("CanRead")), Flag(row("CanEdit")), Flag(row("InPlaceEdit")))
            Next
            Return result
        End Function
#End Region

    End Class

End Namespace
