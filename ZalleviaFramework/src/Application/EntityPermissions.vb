Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Namespace Application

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
        Public ReadOnly Property Create As EntityPermissionType
        Public ReadOnly Property Read As EntityPermissionType
        Public ReadOnly Property Edit As EntityPermissionType
        Public ReadOnly Property Delete As EntityPermissionType
        ''' <summary>Whether records may be edited in a grid of sub-type records.</summary>
        Public ReadOnly Property AllowInPlaceEditing As EntityPermissionType

        Private Sub New(ByVal Row As DataRow)
            If Row Is Nothing Then Return
            Create = Permission(Row("CanCreate"))
            Read = Permission(Row("CanRead"))
            Edit = Permission(Row("CanEdit"))
            Delete = Permission(Row("CanDelete"))
            AllowInPlaceEditing = Permission(Row("AllowInPlaceEditing"))
        End Sub

        Private Shared Function Permission(ByVal Value As Object) As EntityPermissionType
            Return If(Flag(Value), EntityPermissionType.Allow, EntityPermissionType.Deny)
        End Function

        Friend Shared Function Load(ByVal Credentials As UserCredentials, ByVal EntityID As Long) As EntityPermissions
            Dim rows() As DataRow = ReadRows(Credentials, EntityID, "UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing", "EntityPermissions").Select("", "UserID DESC")
            Return New EntityPermissions(If(rows.Length > 0, rows(0), Nothing))
        End Function

        ''' <summary>The rows of a permission table for the entity that apply to the user: the user's and every user's.</summary>
        Friend Shared Function ReadRows(ByVal Credentials As UserCredentials, ByVal EntityID As Long, ByVal Columns As String, ByVal Table As String) As DataTable
            Dim da As New DataAction(Credentials)
            Dim parameters() As IDataParameter = {da.GetDataParameter("@EntityID", SqlDbType.Int, EntityID), da.GetDataParameter("@UserID", SqlDbType.Int, Credentials.ZalleviaUserID)}
            Return da.GetDataTableParametrized("SELECT " & Columns & " FROM " & Credentials.EntitiesDatabase & ".." & Table & " WHERE EntityID = @EntityID AND (UserID = @UserID OR UserID = 0)", CommandType.Text, parameters)
        End Function
    End Class

End Namespace
