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

#Region " Constants "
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
#End Region

End Module

''' <summary>A wizard definition: its pages in order and what Finish and Cancel do.</summary>
Public Class Wizard

    Public Enum WizardFinishMode
        SaveEntity
        RunProcessFlow
        SaveAndRunProcessFlow
    End Enum

#Region " Private Variables "
    Private m_ID As Long
    Private m_Name As String
    Private m_FinishMode As WizardFinishMode
    Private m_FinishProcessFlowID As Long
    Private m_CancelProcessFlowID As Long
    Private m_Pages As New List(Of WizardPage)
#End Region

#Region " Properties "
    Public ReadOnly Property ID() As Long
        Get
            Return m_ID
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property FinishMode() As WizardFinishMode
        Get
            Return m_FinishMode
        End Get
    End Property

    Public ReadOnly Property FinishProcessFlowID() As Long
        Get
            Return m_FinishProcessFlowID
        End Get
    End Property

    Public ReadOnly Property CancelProcessFlowID() As Long
        Get
            Return m_CancelProcessFlowID
        End Get
    End Property

    Public ReadOnly Property Pages() As List(Of WizardPage)
        Get
            Return m_Pages
        End Get
    End Property
#End Region

#Region " Constructor "
    ''' <summary>Builds the wizard from its row and the cache's page and page-flow tables.</summary>
    Public Sub New(ByVal Row As DataRow, ByVal Cache As WizardMetadataCache)
        m_ID = CLng(Row(CONST_WIZARD_RECORDID))
        m_Name = Convert.ToString(Row("Name"))
        m_FinishMode = CType([Enum].Parse(GetType(WizardFinishMode), CStr(Row("FinishMode")), True), WizardFinishMode)
        m_FinishProcessFlowID = If(IsDBNull(Row("FinishProcessFlowID")), 0, CLng(Row("FinishProcessFlowID")))
        m_CancelProcessFlowID = If(IsDBNull(Row("CancelProcessFlowID")), 0, CLng(Row("CancelProcessFlowID")))
        For Each pg As DataRow In Cache.WizardPagesTable.Select("WizardID = " & ID, "Sequence")
            Pages.Add(New WizardPage(pg, Me, Cache))
        Next
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>The page with the code (case ignored), or Nothing.</summary>
    Public Function FindPage(ByVal Code As String) As WizardPage
        For Each p As WizardPage In Pages
            If String.Compare(p.Code, Code, True) = 0 Then Return p
        Next
        Return Nothing
    End Function
#End Region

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

#Region " Private Variables "
    Private ReadOnly m_colFlows As New Dictionary(Of WizardPageProcessFlow.WizardPageProcessFlowType, WizardPageProcessFlow)
    Private m_ID As Long
    Private m_Code As String
    Private m_Name As String
    Private m_Wizard As Wizard
#End Region

#Region " Properties "
    Public ReadOnly Property ID() As Long
        Get
            Return m_ID
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            Return m_Code
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property Wizard() As Wizard
        Get
            Return m_Wizard
        End Get
    End Property
#End Region

#Region " Constructor "
    Friend Sub New(ByVal Row As DataRow, ByVal Owner As Wizard, ByVal Cache As WizardMetadataCache)
        m_ID = CLng(Row(CONST_WIZARD_RECORDID))
        m_Code = Convert.ToString(Row("Code"))
        m_Name = Convert.ToString(Row("Name"))
        m_Wizard = Owner
        For Each pf As DataRow In Cache.WizardPageProcessFlowsTable.Select("WizardPageID = " & ID)
            Dim flow As New WizardPageProcessFlow(pf)
            m_colFlows(flow.FlowType) = flow
        Next
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>The flow configured for that slot, or Nothing.</summary>
    Public Function GetProcessFlow(ByVal Type As WizardPageProcessFlow.WizardPageProcessFlowType) As WizardPageProcessFlow
        Dim flow As WizardPageProcessFlow = Nothing
        m_colFlows.TryGetValue(Type, flow)
        Return flow
    End Function
#End Region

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

#Region " Private Variables "
    Private m_FlowType As WizardPageProcessFlowType
    Private m_ProcessFlowID As Long
#End Region

#Region " Properties "
    Public ReadOnly Property FlowType() As WizardPageProcessFlowType
        Get
            Return m_FlowType
        End Get
    End Property

    Public ReadOnly Property ProcessFlowID() As Long
        Get
            Return m_ProcessFlowID
        End Get
    End Property
#End Region

#Region " Constructor "
    Friend Sub New(ByVal Row As DataRow)
        m_FlowType = CType([Enum].Parse(GetType(WizardPageProcessFlowType), CStr(Row("FlowType")), True), WizardPageProcessFlowType)
        m_ProcessFlowID = CLng(Row("ProcessFlowID"))
    End Sub
#End Region

End Class
