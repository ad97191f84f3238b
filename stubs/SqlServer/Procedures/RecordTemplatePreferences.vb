' Stands in for the SQL Server stored procedure on record-template preferences (see SqlServerStandIn.vb).
Namespace SqlServerStandIn

    Partial Public Class Procedures

        ''' <summary>
        ''' spGetUserEntityRecordTemplatePreferences @EntityID: whether a new record of the entity starts from the template
        ''' dialog (ShowTemplateOnNew, ShowTemplateScope "Global" or "Service", ShowTemplateOnNewEntity) and its default
        ''' template (DefaultTemplateID); no row when nothing is set.
        ''' </summary>
        Public Shared Function spGetUserEntityRecordTemplatePreferences(ByVal Db As Database, ByVal EntityID As Long) As DataTable
            Return Db.Query("SELECT ShowTemplateOnNew, ShowTemplateScope, ShowTemplateOnNewEntity, DefaultTemplateID FROM RecordTemplatePreferences WHERE EntityID = @EntityID",
                            "@EntityID", EntityID)
        End Function

    End Class

End Namespace
