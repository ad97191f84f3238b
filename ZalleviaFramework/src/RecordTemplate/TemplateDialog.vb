Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity

Namespace RecordTemplate

    Public Interface ITemplateDialog
        Sub Config(ByVal App As ZalleviaApplication)
        ''' <summary>Lets the user pick a template of the entity; True with TemplateID set (0 or less: no template).</summary>
        Function DisplayDialog(ByVal EntityID As Long, ByRef TemplateID As Long, ByVal AllowBlank As Boolean, ByVal Title As String, ByVal Prompt As String) As Boolean
        ''' <summary>Saves the record's values as a template; True with TemplateID set.</summary>
        Function DisplaySaveDialog(ByVal EntityID As Long, ByVal GE As ZalleviaGenericEntityBase, ByRef TemplateID As Long, ByVal AllowProperties As Boolean) As Boolean
    End Interface

    Public Class TemplateDialog
        Implements ITemplateDialog

        Public Sub Config(ByVal App As ZalleviaApplication) Implements ITemplateDialog.Config
            Throw New NotImplementedException("Record templates come with the record-toolbar issue for print, templates, lists, notes and alerts (#11).")
        End Sub

        Public Function DisplayDialog(ByVal EntityID As Long, ByRef TemplateID As Long, ByVal AllowBlank As Boolean, ByVal Title As String, ByVal Prompt As String) As Boolean Implements ITemplateDialog.DisplayDialog
            Throw New NotImplementedException("#11")
        End Function

        Public Function DisplaySaveDialog(ByVal EntityID As Long, ByVal GE As ZalleviaGenericEntityBase, ByRef TemplateID As Long, ByVal AllowProperties As Boolean) As Boolean Implements ITemplateDialog.DisplaySaveDialog
            Throw New NotImplementedException("#11")
        End Function

    End Class

    Public Class TemplateObject

        Public Sub Config(ByVal App As ZalleviaApplication)
            Throw New NotImplementedException("Record templates come with issue #11.")
        End Sub

        Public Function LoadTemplate(ByVal TemplateID As Long, ByVal GE As ZalleviaGenericEntityBase) As Boolean
            Throw New NotImplementedException("#11")
        End Function

    End Class

End Namespace
