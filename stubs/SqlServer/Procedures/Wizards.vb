' Stands in for the SQL Server stored procedure of the wizard engine (see SqlServerStandIn.vb).
Namespace SqlServerStandIn

    Partial Public Class Procedures

        ''' <summary>spGetWizardsAndOptions: the wizards, their pages in order, and the pages' process flows.</summary>
        Public Shared Function spGetWizardsAndOptions(ByVal Db As Database) As DataTable()
            Return {Db.Query("SELECT * FROM Wizards ORDER BY ID"),
                    Db.Query("SELECT * FROM WizardPages ORDER BY WizardID, Sequence"),
                    Db.Query("SELECT * FROM WizardPageProcessFlows ORDER BY WizardPageID")}
        End Function

    End Class

End Namespace
