Imports Zallevia.Framework.BusinessLogic.GenericEntity

Namespace Application

    Partial Public Class ZalleviaApplication

        Private Shared Function RecordFormsIssue() As Exception
            Return New NotImplementedException("Record forms and the application's dialogs come with the record-forms issue (#9).")
        End Function

        ''' <summary>Shows the record form of an existing record.</summary>
        Public Sub DisplayEntityRecord(ByVal EntityName As String, ByVal RecordID As Long)
            Throw RecordFormsIssue()
        End Sub

        ''' <summary>Shows the record form of a new record, filled from a PARAMS(...) string.</summary>
        Public Sub DisplayNewEntityRecord(ByVal EntityName As String, ByVal ParameterString As String)
            Throw RecordFormsIssue()
        End Sub

        ''' <summary>Shows the record form of the record as a dialog.</summary>
        Public Function DisplayEntityRecordDialog(ByVal GE As ZalleviaGenericEntityBase, ByVal SaveOnOK As Boolean, ByVal Owner As IWin32Window) As DialogResult
            Throw RecordFormsIssue()
        End Function

        ''' <summary>Shows the record form of a sub-type record as a dialog.</summary>
        Public Function DisplaySubTypeEntityRecordDialog(ByVal GE As ZalleviaGenericEntityBase, ByVal Caption As String, ByVal Owner As IWin32Window) As DialogResult
            Throw RecordFormsIssue()
        End Function

        ''' <summary>Lets the user find a record of the entity; its ID, or 0 or less when none was chosen.</summary>
        Public Function DisplayEntityFindDialog(ByVal EntityName As String) As Long
            Return DisplayEntityFindDialog(EntityName, "", "", Nothing)
        End Function

        Public Function DisplayEntityFindDialog(ByVal EntityName As String, ByVal HiddenFilter As String) As Long
            Return DisplayEntityFindDialog(EntityName, "", HiddenFilter, Nothing)
        End Function

        Public Function DisplayEntityFindDialog(ByVal EntityName As String, ByVal SearchText As String, ByVal HiddenFilter As String, ByRef RecordName As String) As Long
            Throw RecordFormsIssue()
        End Function

        ''' <summary>The records that refer to this one.</summary>
        Public Function GetEntityDependencies(ByVal EntityName As String, ByVal RecordID As Long) As EntityDependenciesBase
            Throw RecordFormsIssue()
        End Function

        Public Sub ShowEntityDependencies(ByVal EntityName As String, ByVal RecordID As Long)
            ShowEntityDependencies(GetEntityDependencies(EntityName, RecordID))
        End Sub

        Public Sub ShowEntityDependencies(ByVal Dependencies As EntityDependenciesBase)
            Throw RecordFormsIssue()
        End Sub

        ''' <summary>Shows the record's history; False when the user cancelled.</summary>
        Public Function ShowRecordHistory(ByVal EntityName As String, ByVal RecordID As Long) As Boolean
            Throw RecordFormsIssue()
        End Function

    End Class

End Namespace
