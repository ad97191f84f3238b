' Stands in for the SQL Server stored procedures behind the record toolbar's lists, notes and record templates
' (see SqlServerStandIn.vb).
Namespace SqlServerStandIn

    Partial Public Class Procedures

        ''' <summary>spGetListIDsFromListDetail RecordID: the lists that hold a record with that ID (of any entity).</summary>
        Public Shared Function spGetListIDsFromListDetail(ByVal Db As Database, ByVal RecordID As Long) As DataTable
            Return Db.Query("SELECT ListID FROM ListDetails WHERE RecordID = @RecordID", "@RecordID", RecordID)
        End Function

        ''' <summary>spCreateListDetail @ListID, @EntityID, @RecordID, @RecordName: puts the record on the list, once.</summary>
        Public Shared Function spCreateListDetail(ByVal Db As Database, ByVal ListID As Long, ByVal EntityID As Long, ByVal RecordID As Long, ByVal RecordName As String) As DataTable
            Dim args As Object() = {"@ListID", ListID, "@EntityID", EntityID, "@RecordID", RecordID, "@RecordName", RecordName}
            If CInt(Db.Query("SELECT COUNT(*) FROM ListDetails WHERE ListID = @ListID AND EntityID = @EntityID AND RecordID = @RecordID", args).Rows(0)(0)) = 0 Then
                Db.Query("INSERT INTO ListDetails (ListID, EntityID, RecordID, RecordName) VALUES (@ListID, @EntityID, @RecordID, @RecordName)", args)
            End If
            Return Nothing
        End Function

        ''' <summary>spGetNoteCountByRecord @RecordID, @EntityID: how many notes (replies too) the record has.</summary>
        Public Shared Function spGetNoteCountByRecord(ByVal Db As Database, ByVal RecordID As Long, ByVal EntityID As Long) As DataTable
            Return Db.Query("SELECT COUNT(*) FROM Notes WHERE SourceRecordID = @RecordID AND SourceEntityID = @EntityID", "@RecordID", RecordID, "@EntityID", EntityID)
        End Function

        ''' <summary>
        ''' spGetUserEntityRecordTemplatePreferences @EntityID: the template options of the connection's login (the stand-in
        ''' has one) for new records of the entity: ShowTemplateOnNew and ShowTemplateScope (from the row of EntityID 0),
        ''' ShowTemplateOnNewEntity and DefaultTemplateID (from the entity's row). No row when neither is set.
        ''' </summary>
        Public Shared Function spGetUserEntityRecordTemplatePreferences(ByVal Db As Database, ByVal EntityID As Long) As DataTable
            Dim result As New DataTable()
            result.Columns.Add("ShowTemplateOnNew", GetType(Boolean))
            result.Columns.Add("ShowTemplateScope", GetType(String))
            result.Columns.Add("ShowTemplateOnNewEntity", GetType(Boolean))
            result.Columns.Add("DefaultTemplateID", GetType(Integer))
            Dim sql As String = "SELECT ShowTemplateOnNew, ShowTemplateScope, DefaultTemplateID FROM RecordTemplatePreferences WHERE EntityID = @EntityID"
            Dim all As DataRow = Db.Query(sql, "@EntityID", 0).Rows.Cast(Of DataRow)().FirstOrDefault()
            Dim one As DataRow = Db.Query(sql, "@EntityID", EntityID).Rows.Cast(Of DataRow)().FirstOrDefault()
            If all IsNot Nothing OrElse one IsNot Nothing Then
                result.Rows.Add(If(all Is Nothing, False, all("ShowTemplateOnNew")), If(all Is Nothing, DBNull.Value, all("ShowTemplateScope")),
                                If(one Is Nothing, False, one("ShowTemplateOnNew")), If(one Is Nothing, DBNull.Value, one("DefaultTemplateID")))
            End If
            Return result
        End Function

    End Class

End Namespace
