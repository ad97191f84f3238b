' Stands in for the SQL Server stored procedures on per-user values (see SqlServerStandIn.vb).
Namespace SqlServerStandIn

    Partial Public Class Procedures

        ''' <summary>spGetUserValue @USERID, @ApplicationID, @Sequence, @Name: the user's values of that name.</summary>
        Public Shared Function spGetUserValue(ByVal Db As Database, ByVal USERID As Long, ByVal ApplicationID As Long, ByVal Sequence As Long, ByVal Name As String) As DataTable
            Return Db.Query("SELECT ID, UserID, ApplicationID, Sequence, Name, Value, TextValue FROM UserValues " &
                            "WHERE UserID = @USERID AND ApplicationID = @ApplicationID AND Sequence = @Sequence AND Name = @Name",
                            "@USERID", USERID, "@ApplicationID", ApplicationID, "@Sequence", Sequence, "@Name", Name)
        End Function

    End Class

End Namespace
