Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.Reporting

    ''' <summary>The report wizard, created by name from assembly ZalleviaReportWizard (it is also IDisposable).</summary>
    Public Interface IReportWizard
        Sub Config(ByVal App As ZalleviaApplication, ByVal ReportID As Long, ByVal ReportCategoryID As Long, ByVal SQL As String, ByVal EntityID As Long, ByVal Title As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting)
        Function ShowDialog(ByVal Owner As IWin32Window) As DialogResult
    End Interface

End Namespace
