' Stands in for the SQL Server stored procedures behind the record toolbar's lists and notes (see SqlServerStandIn.vb).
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

    End Class

End Namespace
