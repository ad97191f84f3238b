''' <summary>Outcome of a wizard page change, as named in process-flow settings.</summary>
Public Enum ResultCode
    NoPageChange
    ContinueToSpecifiedPage
    CancelWizard
    FinishWizard
    InternalError
End Enum

''' <summary>Names shared by the wizard engine, its metadata and its process-flow steps.</summary>
Public Module WizardConstants
    ''' <summary>The Wizards entity: its table name, message filter and data set table name.</summary>
    Public Const ENTITY_WIZARDS_TABLE As String = "Wizards"
    Public Const CONST_WIZARD_RECORDID As String = "ID"
    ''' <summary>The flow-context property under which WizardProcessor hands over the WizardPageResult.</summary>
    Public Const ENTITY_WIZARDS_WIZARDPAGERESULT As String = "Result"
    Public Const ENTITY_WIZARDS_RESULTCODE As String = "ResultCode"
    Public Const ENTITY_WIZARDS_DISPLAYUSERMESSAGE As String = "DisplayUserMessage"
    Public Const CONST_ENTITY_USERMESSAGE As String = "UserMessage"
    Public Const ENTITY_WIZARDS_GOTOPAGECODE As String = "GoToPageCode"
    ''' <summary>Culture-string key of the wizard message title.</summary>
    Public Const ENTITY_WIZARDS_TABLE_TITLE As String = "Wizard"
    ''' <summary>The wizard message title where the user's culture has no translation.</summary>
    Public Const ENTITY_WIZARDS_TABLE_TITLE_DEFAULT As String = "Wizard"
End Module

''' <summary>A wizard definition: its pages in order and what Finish and Cancel do.</summary>
Public Class Wizard

    Public Enum WizardFinishMode
        SaveEntity
        RunProcessFlow
        SaveAndRunProcessFlow
    End Enum

    Public ReadOnly Property ID As Long
    Public ReadOnly Property Name As String
    Public ReadOnly Property FinishMode As WizardFinishMode
    Public ReadOnly Property FinishProcessFlowID As Long
    Public ReadOnly Property CancelProcessFlowID As Long
    Public ReadOnly Property Pages As New List(Of WizardPage)

    ''' <summary>Builds the wizard from its row and the cache's page and page-flow tables.</summary>
    Public Sub New(ByVal Row As DataRow, ByVal Cache As WizardMetadataCache)
        ID = CLng(Row(CONST_WIZARD_RECORDID))
        Name = Convert.ToString(Row("Name"))
        FinishMode = CType([Enum].Parse(GetType(WizardFinishMode), CStr(Row("FinishMode")), True), WizardFinishMode)
        FinishProcessFlowID = If(IsDBNull(Row("FinishProcessFlowID")), 0, CLng(Row("FinishProcessFlowID")))
        CancelProcessFlowID = If(IsDBNull(Row("CancelProcessFlowID")), 0, CLng(Row("CancelProcessFlowID")))
        For Each pg As DataRow In Cache.WizardPagesTable.Select("WizardID = " & ID, "Sequence")
            Pages.Add(New WizardPage(pg, Me, Cache))
        Next
    End Sub

    ''' <summary>The page with the code (case ignored), or Nothing.</summary>
    Public Function FindPage(ByVal Code As String) As WizardPage
        Return Pages.Find(Function(p) String.Compare(p.Code, Code, True) = 0)
    End Function

End Class

''' <summary>One page of a wizard and the process flows configured for its buttons.</summary>
Public Class WizardPage

    Public Enum PageMovementType
        [Next]
        Back
        Cancel
        Finish
        Help
    End Enum

    Private ReadOnly m_colFlows As New Dictionary(Of WizardPageProcessFlow.WizardPageProcessFlowType, WizardPageProcessFlow)

    Public ReadOnly Property ID As Long
    Public ReadOnly Property Code As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property Wizard As Wizard

    Friend Sub New(ByVal Row As DataRow, ByVal Owner As Wizard, ByVal Cache As WizardMetadataCache)
        ID = CLng(Row(CONST_WIZARD_RECORDID))
        Code = Convert.ToString(Row("Code"))
        Name = Convert.ToString(Row("Name"))
        Wizard = Owner
        For Each pf As DataRow In Cache.WizardPageProcessFlowsTable.Select("WizardPageID = " & ID)
            Dim flow As New WizardPageProcessFlow(pf)
            m_colFlows(flow.FlowType) = flow
        Next
    End Sub

    ''' <summary>The flow configured for that slot, or Nothing.</summary>
    Public Function GetProcessFlow(ByVal Type As WizardPageProcessFlow.WizardPageProcessFlowType) As WizardPageProcessFlow
        Dim flow As WizardPageProcessFlow = Nothing
        m_colFlows.TryGetValue(Type, flow)
        Return flow
    End Function

End Class

''' <summary>A process flow run at one moment of a page change.</summary>
Public Class WizardPageProcessFlow

    Public Enum WizardPageProcessFlowType
        BeforeNext
        AfterNext
        BeforeBack
        AfterBack
        BeforeCancel
        AfterCancel
        CancelMode
        CancelModeCloseWizard
        BeforeFinish
        AfterFinish
        SaveFinishMode
        BeforeHelp
        AfterHelp
    End Enum

    Public ReadOnly Property FlowType As WizardPageProcessFlowType
    Public ReadOnly Property ProcessFlowID As Long

    Friend Sub New(ByVal Row As DataRow)
        FlowType = CType([Enum].Parse(GetType(WizardPageProcessFlowType), CStr(Row("FlowType")), True), WizardPageProcessFlowType)
        ProcessFlowID = CLng(Row("ProcessFlowID"))
    End Sub

End Class
