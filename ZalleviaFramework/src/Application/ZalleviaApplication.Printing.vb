Imports Zallevia.Framework.BusinessLogic.Reporting
Imports Zallevia.Framework.DataServices

Namespace Application

    Partial Public Class ZalleviaApplication

#Region " Public Methods "
        ''' <summary>Prints the record: the report wizard (assembly ZalleviaReportWizard) on the record's row of the entity's view.</summary>
        Public Sub PrintEntityRecord(ByVal EntityName As String, ByVal RecordID As Long)
            ' The wizard takes its query as text; the key is a number.
            Dim sql As String = "SELECT * FROM " & GetEntityBaseDatabase(EntityName) & ".." & GetEntityBaseView(EntityName) & " WHERE ID=" & RecordID
            Dim wiz As IReportWizard = CType(InstanceCreator.CreateInstance("ZalleviaReportWizard", "Zallevia.Framework.BusinessLogic.Reporting.ReportWizardForm"), IReportWizard)
            Try
                wiz.Config(Me, -1, -1, sql, GetEntityID(EntityName), "", IZalleviaDataAction.DSLCacheSetting.BypassCache)
                wiz.ShowDialog(Nothing)
            Finally
                CType(wiz, IDisposable).Dispose()
            End Try
        End Sub
#End Region

    End Class

End Namespace
