Imports Zallevia.Framework.Application

Namespace BusinessLogic.Alerts

    ''' <summary>The alerts linked to one record.</summary>
    Public Class AlertManager

        Public Sub New(ByVal App As ZalleviaApplication, ByVal Load As Boolean, ByVal EntityID As Long, ByVal RecordID As Long)
            Throw New NotImplementedException("AlertManager comes with the record-toolbar issue for print, templates, lists, notes and alerts (#11).")
        End Sub

        Public ReadOnly Property AlertCount As Integer
            Get
                Throw New NotImplementedException("#11")
            End Get
        End Property

        Public Sub ShowListDialog()
            Throw New NotImplementedException("#11")
        End Sub

    End Class

End Namespace
