' Stands in for the SQL Server stored procedure on entity field values (see SqlServerStandIn.vb).
Namespace SqlServerStandIn

    Partial Public Class Procedures

        ''' <summary>spGetEntFieldValByName @EntityName, @FieldName: the field's values (Value, Description) in their sequence.</summary>
        Public Shared Function spGetEntFieldValByName(ByVal Db As Database, ByVal EntityName As String, ByVal FieldName As String) As DataTable
            Dim entity As DataTable = Db.Query("SELECT ID FROM Entities WHERE Name = @EntityName", "@EntityName", EntityName)
            Dim field As DataTable = Db.Query("SELECT ID FROM EntityFields WHERE EntityID = @EntityID AND Name = @FieldName",
                                              "@EntityID", If(entity.Rows.Count = 0, -1, entity.Rows(0)("ID")), "@FieldName", FieldName)
            Return Db.Query("SELECT Value, Description FROM EntityFieldValues WHERE EntityFieldID = @FieldID ORDER BY Sequence",
                            "@FieldID", If(field.Rows.Count = 0, -1, field.Rows(0)("ID")))
        End Function

    End Class

End Namespace
