Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

    ''' <summary>
    ''' Each permission holds one of two values: Deny (0) or Allow (1).
    ''' </summary>
    <Flags()>
    Public Enum EntityPermissionType
        Deny = 0
        Allow = 1
    End Enum

    ''' <summary>
    ''' What a user may do with the records of an entity (an EntityPermissions row): the row for the user wins over the
    ''' row for every user (UserID 0); without a row everything is denied.
    ''' </summary>
    Public Class EntityPermissions

#Region " Private Variables "
        ''' <summary>
        ''' The permission fields keep their default value, Deny, when the constructor gets no row.
        ''' </summary>
        Private ReadOnly m_Create As EntityPermissionType
        Private ReadOnly m_Read As EntityPermissionType
        Private ReadOnly m_Edit As EntityPermissionType
        Private ReadOnly m_Delete As EntityPermissionType
        Private ReadOnly m_AllowInPlaceEditing As EntityPermissionType
#End Region

#Region " Properties "
        Public ReadOnly Property Create() As EntityPermissionType
            Get
                Return m_Create
            End Get
        End Property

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

        Public ReadOnly Property Delete() As EntityPermissionType
            Get
                Return m_Delete
            End Get
        End Property

        ''' <summary>Whether records may be edited in a grid of sub-type records.</summary>
        Public ReadOnly Property AllowInPlaceEditing() As EntityPermissionType
            Get
                Return m_AllowInPlaceEditing
            End Get
        End Property
#End Region

#Region " Constructor "
        Private Sub New(ByVal Row As DataRow)
            ' A missing row means no permission row applied to the user, so every permission stays
            ' Deny.
            If Row Is Nothing Then Return
            ' Each column goes through Permission: a value that Flag reads as set becomes Allow,
            ' and any other value becomes Deny.
            m_Create = Permission(Row("CanCreate"))
            m_Read = Permission(Row("CanRead"))
            m_Edit = Permission(Row("CanEdit"))
            m_Delete = Permission(Row("CanDelete"))
            m_AllowInPlaceEditing = Permission(Row("AllowInPlaceEditing"))
        End Sub
#End Region

#Region " Friend Methods "
        Friend Shared Function Load(ByVal Credentials As UserCredentials, ByVal EntityID As Long) As EntityPermissions
            ' Sorting by UserID descending puts the user's own row, when its UserID is positive,
            ' before the row for every user (UserID 0). For example, rows for UserIDs 0 and 17
            ' come out as 17, 0, and row 17 is used.
            Dim rows() As DataRow = ReadRows(Credentials, EntityID, "UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing", "EntityPermissions").Select("", "UserID DESC")
            ' No matching rows gives Nothing, so the result denies everything.
            Return New EntityPermissions(If(rows.Length > 0, rows(0), Nothing))
        End Function

        ''' <summary>The rows of a permission table for the entity that apply to the user: the user's and every user's.</summary>
        Friend Shared Function ReadRows(ByVal Credentials As UserCredentials, ByVal EntityID As Long, ByVal Columns As String, ByVal Table As String) As DataTable
            ' ReadRows serves any permission table that has EntityID and UserID columns. The
            ' column list and table name go into the SQL text, while the entity and user IDs are
            ' passed as parameters.
            Dim da As New DataAction(Credentials)
            Dim parameters() As IDataParameter = {da.GetDataParameter("@EntityID", SqlDbType.Int, EntityID), da.GetDataParameter("@UserID", SqlDbType.Int, Credentials.ZalleviaUserID)}
            ' Only rows for this entity are returned: the ones for the user and the ones for every
            ' user (UserID 0).
            Return da.GetDataTableParametrized("SELECT " & Columns & " FROM " & Credentials.EntitiesDatabase & ".." & Table & " WHERE EntityID = @EntityID AND (UserID = @UserID OR UserID = 0)", CommandType.Text, parameters)
        End Function
#End Region

#Region " Private Methods "
        Private Shared Function Permission(ByVal Value As Object) As EntityPermissionType
            ' A set flag becomes Allow, and anything else becomes Deny.
            Return If(Flag(Value), EntityPermissionType.Allow, EntityPermissionType.Deny)
        End Function
#End Region

    End Class

End Namespace
