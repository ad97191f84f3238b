Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

Namespace Application

    Partial Public Class ZalleviaApplication

#Region " Public Methods "
        ''' <summary>The entity's record as a GE: a blank new record for an ID below 1, Nothing when there is no such record.</summary>
        Public Function GetEntityObject(ByVal EntityName As String, ByVal RecordID As Long) As ZalleviaGenericEntityBase
            Dim info As EntityInfo = Entity(EntityName)
            If info Is Nothing Then Throw New ZalleviaGenericEntityException("There is no entity named [" & EntityName & "].")
            Dim ge As New ZalleviaGenericEntityBase(Me, info, Nothing)
            If RecordID > 0 AndAlso Not ge.Load(RecordID) Then Return Nothing
            Return ge
        End Function

        ''' <summary>
        ''' Deletes the record with its sub-type records. It is refused, with Message telling why, when records of other
        ''' entities still refer to it through their link fields.
        ''' </summary>
        Public Function DeleteEntityRecord(ByVal EntityName As String, ByVal RecordID As Long, ByRef Message As String) As Boolean
            Dim ge As ZalleviaGenericEntityBase = If(RecordID > 0, GetEntityObject(EntityName, RecordID), Nothing)
            If ge Is Nothing Then
                Message = "There is no " & EntityName & " record " & RecordID & "."
                Return False
            End If
            Dim users As New List(Of String)
            Dim da As New DataAction(UserCredentials)
            For Each md As EntityLevelMetaData In MetadataSingleton.Instance.Entities(UserCredentials)
                For Each f As EntityFieldMetaData In md.Fields
                    If Not f.InTable OrElse f.ParentLinkedValue <> "" OrElse Not String.Equals(f.LinkedEntity, ge.EntityName, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim count As Integer = CInt(ZalleviaGenericEntityBase.Query(da, "SELECT COUNT(*) FROM " & ZalleviaGenericEntityBase.Target(md) & " WHERE [" & f.Name & "] = @ID", "@ID", RecordID).Rows(0)(0))
                    If count > 0 Then users.Add(String.Format("{0} records ({1}): {2}", md.DisplayName, f.DisplayName, count))
                Next
            Next
            If users.Count > 0 Then
                Message = "Other records refer to it: " & String.Join(", ", users) & "."
                Return False
            End If
            If ge.DeleteRecord() Then Return True
            Message = ge.LastError
            Return False
        End Function
#End Region

    End Class

End Namespace
