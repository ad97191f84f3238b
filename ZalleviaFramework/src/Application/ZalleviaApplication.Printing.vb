Namespace Application

    Partial Public Class ZalleviaApplication

        ''' <summary>Prints the record (the report wizard on the record's data).</summary>
        Public Sub PrintEntityRecord(ByVal EntityName As String, ByVal RecordID As Long)
            Throw New NotImplementedException("Printing comes with the record-toolbar issue for print, templates, lists, notes and alerts (#11).")
        End Sub

    End Class

End Namespace
