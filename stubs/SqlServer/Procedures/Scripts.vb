' Stands in for the SQL Server stored procedures that give a script type's IntelliPrompt context to the code
' editor (see SqlServerStandIn.vb).
Namespace SqlServerStandIn

    Partial Public Class Procedures

        ''' <summary>spGetScriptTypeAvailableObjects @ScriptTypeID: the objects a script of the type is given.</summary>
        Public Shared Function spGetScriptTypeAvailableObjects(ByVal Db As Database, ByVal ScriptTypeID As Long) As DataTable
            Return Db.Query("SELECT Name, ObjectType, Description, RepositoryObject FROM ScriptTypeAvailableObjects WHERE ScriptTypeID = @ID ORDER BY Name", "@ID", ScriptTypeID)
        End Function

        ''' <summary>spGetScriptTypeReferences @ScriptTypeID: the assemblies the type's scripts load from the GAC.</summary>
        Public Shared Function spGetScriptTypeReferences(ByVal Db As Database, ByVal ScriptTypeID As Long) As DataTable
            Return Db.Query("SELECT AssemblyName FROM ScriptTypeGACReferences WHERE ScriptTypeID = @ID ORDER BY AssemblyName", "@ID", ScriptTypeID)
        End Function

        ''' <summary>spGetScriptTypeRepositoryReferences @ScriptTypeID: the repository objects naming the assemblies the type's scripts load.</summary>
        Public Shared Function spGetScriptTypeRepositoryReferences(ByVal Db As Database, ByVal ScriptTypeID As Long) As DataTable
            Return Db.Query("SELECT ObjectName FROM ScriptTypeRepositoryReferences WHERE ScriptTypeID = @ID ORDER BY ObjectName", "@ID", ScriptTypeID)
        End Function

    End Class

End Namespace
