Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices


''' <summary>
''' Class that manages all the business logic behind executing a wizard based on its meta data as 
''' defined in the Wizard configuration tables.
''' </summary>
''' <remarks></remarks>
Public Class WizardProcessor


    ''' <summary>
    ''' Handlers receive the flag ByRef and may set it. It is read only for Cancel, where True sends
    ''' HandlePageChange on to the cancel-mode flows.
    ''' </summary>
    Delegate Sub ProcessGUIEventEventHandler(ByVal EventType As WizardPage.PageMovementType, ByRef Result As Boolean)
    Public Event ProcessGUIEvent As ProcessGUIEventEventHandler
    ' holds a reference to the Zallevia Application Object passed in by the calling application
    Private mAptApp As Zallevia.Framework.Application.ZalleviaApplication

    Private mDataAction As DataAction


    Public Overridable ReadOnly Property DataAction() As DataAction
        Get
            ' Application must be set before first use. The DataAction is created once and kept,
            ' so assigning a different Application later does not refresh it.
            If mDataAction Is Nothing Then
                mDataAction = New DataAction(Application.UserCredentials)
            End If
            Return mDataAction
        End Get
    End Property
    Public Overridable Property Application() As Zallevia.Framework.Application.ZalleviaApplication
        Get
            Return mAptApp
        End Get
        Set(ByVal Value As Zallevia.Framework.Application.ZalleviaApplication)
            If Value Is Nothing Then
                Throw New ArgumentNullException("Zallevia Application cannot be empty or null.")
            Else
                mAptApp = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns a reference to the Wizard Metadata Cache used to cache wizard data for improved performance
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Overridable Property MetadataCache() As WizardMetadataCache
        Get
            ' The cache is looked up from the current Application on every access.
            Return WizardMetadataCache.Instance(Me.Application)
        End Get
    End Property

#Region "Public Functions and Subs"

    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="WizardID">The specific wizard ID</param>
    ''' <param name="CurrentPageCode">The code representing the current page</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType)</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal WizardID As Long, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ParamArray SelectedItems() As Object) As WizardPage
        Return HandlePageChange(Me.MetadataCache.Wizards(WizardID, False), CurrentPageCode, GE, Type, Result, AllowGUI, SelectedItems)
    End Function
    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="WizardID">The specific wizard ID</param>
    ''' <param name="CurrentPageCode">The code representing the current page</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType)</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal WizardID As Long, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
        ' This overload passes no selected items and allows the GUI event.
        Return HandlePageChange(Me.MetadataCache.Wizards(WizardID, False), CurrentPageCode, GE, Type, Result)
    End Function


    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="Wizard">The enclosing Wizard object containing the pages</param>
    ''' <param name="CurrentPageCode">The code representing the current page</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal Wizard As Zallevia.Framework.GenericWizard.Wizard, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
        ' A Nothing wizard also returns Nothing without touching Result.
        If Not Wizard Is Nothing Then
            For Each Pg As WizardPage In Wizard.Pages
                ' Page codes are compared case-insensitively, and the first match wins. When no
                ' page matches, Nothing is returned and Result is not assigned, so callers must
                ' not read it as the outcome.
                If String.Compare(Pg.Code, CurrentPageCode, True) = 0 Then
                    ' This path always allows the GUI event and passes no selected items.
                    Return HandlePageChange(Pg, GE, Type, Result, True, Nothing)
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="Wizard">The enclosing Wizard object containing the pages</param>
    ''' <param name="CurrentPageCode">The code representing the current page</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal Wizard As Zallevia.Framework.GenericWizard.Wizard, ByVal CurrentPageCode As String, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ParamArray SelectedItems() As Object) As WizardPage
        If Not Wizard Is Nothing Then
            For Each Pg As WizardPage In Wizard.Pages
                If String.Compare(Pg.Code, CurrentPageCode, True) = 0 Then
                    Return HandlePageChange(Pg, GE, Type, Result, AllowGUI, SelectedItems)
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="WizardID">The ID of the wizard that contains the pages (needed to fetch/cache meta data)</param>
    ''' <param name="CurrentPageID">The ID of the current Wizard Page</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal WizardID As Long, ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
        Return HandlePageChange(Me.MetadataCache.Wizards(WizardID, False), CurrentPageID, GE, Type, Result)
    End Function

    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="Wizard">The enclosing Wizard object containing the pages</param>
    ''' <param name="CurrentPageID">The ID of the current Wizard Page</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal Wizard As Zallevia.Framework.GenericWizard.Wizard, ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
        If Not Wizard Is Nothing Then
            For Each Pg As WizardPage In Wizard.Pages
                ' IDs are matched exactly, and the first page wins. This path always allows the
                ' GUI event.
                If Pg.ID = CurrentPageID Then
                    Return HandlePageChange(Pg, GE, Type, Result)
                End If
            Next
        End If
        Return Nothing
    End Function


    Public Overridable Function HandlePageChange(ByVal Wizard As Zallevia.Framework.GenericWizard.Wizard, ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal ParamArray SelectedItems() As Object) As WizardPage
        If Not Wizard Is Nothing Then
            For Each Pg As WizardPage In Wizard.Pages
                If Pg.ID = CurrentPageID Then
                    ' SelectedItems resolves to the ParamArray overload, which also allows the GUI
                    ' event.
                    Return HandlePageChange(Pg, GE, Type, Result, SelectedItems)
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="CurrentPageID">The ID of the current Wizard Page</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal CurrentPageID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
        Dim dr As DataRow
        'determine the Source Page based on the cached meta data
        dr = Me.MetadataCache.WizardPagesTable.Rows.Find(CurrentPageID)
        ' Rows.Find needs the cached pages table to have its primary key on the page ID. An
        ' unknown ID returns Nothing and leaves Result unassigned.
        If Not dr Is Nothing Then
            ' The WizardID stored on the page row picks the wizard, so the caller does not need to
            ' know which wizard the page belongs to.
            Return HandlePageChange(CLng(dr("WizardID")), CurrentPageID, GE, Type, Result)
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="CurrentPage">The current WizardPage object before a pending page change</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal CurrentPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult) As WizardPage
        Return HandlePageChange(CurrentPage, GE, Type, Result, True, Nothing)
    End Function

    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="CurrentPage">The current WizardPage object before a pending page change</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal CurrentPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal ParamArray SelectedItems() As Object) As WizardPage
        Return HandlePageChange(CurrentPage, GE, Type, Result, True, SelectedItems)
    End Function

    ''' <summary>
    ''' Primary logic called by the Wizard UI to determine what page and how to proceed when a page change is requested through
    ''' user interaction (clicking Next, Back, etc.) Returns an instance of WizardPage specifying what page to change to (or Nothing
    ''' if there should be no change to the current page).  Result contains entries to specify how to proceed with the request.
    ''' </summary>
    ''' <param name="CurrentPage">The current WizardPage object before a pending page change</param>
    ''' <param name="GE">The working Generic Entity (optional param)</param>
    ''' <param name="Type">What type of page change (see WizardPage.PageMovementType</param>
    ''' <param name="Result">An instance of WizardPageResult that will be modified based on the logic in this function - what to do next, display a user message</param>
    ''' <returns>An instance of WizardPage to go to next, or Nothing if there should be no change to the page (may be due to an error)</returns>
    ''' <remarks></remarks>
    Public Overridable Function HandlePageChange(ByVal CurrentPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Type As WizardPage.PageMovementType, ByRef Result As WizardPageResult, ByVal AllowGUI As Boolean, ByVal ParamArray SelectedItems() As Object) As WizardPage
        Dim ProcessFlowType, PostMovementType, ActionType As WizardPageProcessFlow.WizardPageProcessFlowType
        Dim bCancel As Boolean
        Dim GoToPage As WizardPage = Nothing
        Dim ProcessFlow As WizardPageProcessFlow
        Try

            GoToPage = Nothing


            Select Case Type
                Case WizardPage.PageMovementType.Next
                    ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeNext
                    PostMovementType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterNext
                Case WizardPage.PageMovementType.Back
                    ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeBack
                    PostMovementType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterBack
                Case WizardPage.PageMovementType.Cancel
                    ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeCancel
                    PostMovementType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterCancel
                    ' ActionType is read only in the Cancel branch below.
                    ActionType = WizardPageProcessFlow.WizardPageProcessFlowType.CancelMode
                Case WizardPage.PageMovementType.Finish
                    ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeFinish
                    PostMovementType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterFinish
                    ActionType = WizardPageProcessFlow.WizardPageProcessFlowType.SaveFinishMode
                Case WizardPage.PageMovementType.Help
                    ProcessFlowType = WizardPageProcessFlow.WizardPageProcessFlowType.BeforeHelp
                    PostMovementType = WizardPageProcessFlow.WizardPageProcessFlowType.AfterHelp
            End Select

            'get the process flow type for executing process flows before the page change
            ProcessFlow = CurrentPage.GetProcessFlow(ProcessFlowType)
            ' A configured before-movement flow replaces the default page navigation entirely. The
            ' page then only changes if the flow leaves ContinueToSpecifiedPage with a page code
            ' in its result.
            If Not ProcessFlow Is Nothing Then
                Result = RunPageLevelProcessFlow(CurrentPage, ProcessFlow, GE, GoToPage, SelectedItems)
            Else
                'no process flow, so run the wizard page's action code
                Result = ExecutePageMetaData(CurrentPage, Type, GE, GoToPage, SelectedItems)
            End If

            ' lastresult tracks the result of the step that decided the move, so a quiet
            ' after-movement flow cannot wipe it out at the end.
            Dim lastresult As WizardPageResult
            lastresult = Result

            ' An InternalError from the before step or from the default navigation stops
            ' everything. No GUI event is raised, no Cancel or Finish action runs and no
            ' after-movement flow runs, and Result keeps the error and its message.
            If Result.Result = Zallevia.Framework.GenericWizard.ResultCode.InternalError Then
                ' an internal error, so display errors
                HandlePageChange = Nothing
            Else
                bCancel = False
                'fire the GUI event
                If AllowGUI Then
                    ' The event fires for every movement type, before any Cancel or Finish action
                    ' runs.
                    RaiseEvent ProcessGUIEvent(Type, bCancel)
                End If


                Select Case Type
                    Case WizardPage.PageMovementType.Cancel
                        'check if we should going on with the cancel
                        ' if so, then return GoToPage
                        If Type = WizardPage.PageMovementType.Cancel And bCancel = False Then
                            ' With Cancel, the GUI handler decides what happens. If it leaves the
                            ' flag False, the method returns here, so neither the cancel-mode
                            ' flows nor the AfterCancel flow run. Only a handler that sets the
                            ' flag to True reaches the cancel actions below.
                            Return GoToPage
                        Else
                            'get the after cancel action based on type (run PF or save GE data)
                            ProcessFlow = CurrentPage.GetProcessFlow(ActionType)
                            If Not ProcessFlow Is Nothing Then
                                Result = RunPageLevelProcessFlow(CurrentPage, ProcessFlow, GE, GoToPage, SelectedItems)
                                lastresult = Result
                            Else
                                ' This is the fallback when no CancelMode flow is configured.
                                ActionType = WizardPageProcessFlow.WizardPageProcessFlowType.CancelModeCloseWizard
                                ProcessFlow = CurrentPage.GetProcessFlow(ActionType)
                                If Not ProcessFlow Is Nothing Then
                                    Result = RunPageLevelProcessFlow(CurrentPage, ProcessFlow, GE, GoToPage, SelectedItems)
                                End If

                                ' CancelWizard is forced here whatever the CancelModeCloseWizard
                                ' flow returned, including InternalError. It is also forced when
                                ' no such flow is configured.
                                Result.Result = Zallevia.Framework.GenericWizard.ResultCode.CancelWizard

                            End If
                        End If
                    Case WizardPage.PageMovementType.Finish
                        ' Finish always runs the finish step after the before step, replacing any
                        ' result that step produced. The finish step itself sets GoToPage to
                        ' Nothing.
                        Result = ExecuteFinishWizardPageMetaData(CurrentPage, Type, GE, GoToPage, SelectedItems)
                        lastresult = Result
                End Select

                'get the after Type process flow type
                ProcessFlow = CurrentPage.GetProcessFlow(PostMovementType)
                ' The after-movement flow runs even when the Cancel or Finish action just reported
                ' InternalError. Only an error before the GUI event skips it.
                If Not ProcessFlow Is Nothing Then
                    Result = RunPageLevelProcessFlow(CurrentPage, ProcessFlow, GE, GoToPage, SelectedItems)
                End If

                ' An after-movement flow that sets no page code and leaves NoPageChange or
                ' ContinueToSpecifiedPage does not replace the outcome. The result of the step
                ' that decided the move is restored instead. For example, default Next navigation
                ' gives ContinueToSpecifiedPage, and a plain AfterNext flow returns a fresh
                ' NoPageChange, so the caller still sees ContinueToSpecifiedPage. Any other code
                ' from the after flow, such as InternalError or CancelWizard, is kept.
                If (IsNothing(Result.GoToPageCode) OrElse Result.GoToPageCode.Length <= 0) And (Result.Result = ResultCode.NoPageChange Or Result.Result = ResultCode.ContinueToSpecifiedPage) Then
                    Result = lastresult
                End If

                ' GoToPage is returned whatever Result says. For Cancel and Finish it is normally
                ' Nothing, and the caller acts on Result.Result instead.
                Return GoToPage
            End If
        Catch ex As Exception
            'this shouldn't occur, but just in case, publish the exception
            ExceptionManager.Publish(ex)
            ' On an unexpected exception the caller gets Nothing. Result keeps the last value
            ' assigned to it, which may still be the caller's own object.
            HandlePageChange = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Execute the actual meta data for the page for the general movement types
    ''' </summary>
    ''' <param name="WizardPage"></param>
    ''' <param name="Type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function ExecutePageMetaData(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage) As WizardPageResult
        Return ExecutePageMetaData(WizardPage, Type, GE, GoToPage, Nothing)
    End Function

    ''' <summary>
    ''' Execute the actual meta data for the page for the general movement types
    ''' </summary>
    ''' <param name="WizardPage"></param>
    ''' <param name="Type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function ExecutePageMetaData(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ParamArray SelectedItems() As Object) As WizardPageResult
        Dim wpr As New WizardPageResult
        Dim Counter, PageIndex As Integer
        Dim p As WizardPage
        Try
            'Determine where we are in the page collection of the Wizard so we can figure out what page to go to next
            'based on the operation (Next, Back, Cancel, etc.)

            Counter = 0
            For Each p In WizardPage.Wizard.Pages
                ' Pages are matched by reference, so WizardPage must be the very instance held in
                ' its wizard's Pages. If it is not found, PageIndex stays 0, so Next goes to the
                ' second page and Back does nothing.
                If p Is WizardPage Then
                    ' pick up page location
                    PageIndex = Counter
                End If
                Counter = Counter + 1
            Next

            'initialize to no page change, if we need to go to the next page this value will
            'change after the correct logic below is exectued
            GoToPage = Nothing

            Select Case Type
                Case Zallevia.Framework.GenericWizard.WizardPage.PageMovementType.Next
                    'move to the next page
                    If PageIndex + 1 < WizardPage.Wizard.Pages.Count Then
                        GoToPage = WizardPage.Wizard.Pages(PageIndex + 1)
                        wpr.Result = ResultCode.ContinueToSpecifiedPage
                    End If
                Case Zallevia.Framework.GenericWizard.WizardPage.PageMovementType.Back
                    ' Back from the first page leaves NoPageChange. Finish and Help have no case
                    ' here and also return NoPageChange.
                    If PageIndex > 0 Then
                        'move back if we are not on the first page
                        GoToPage = WizardPage.Wizard.Pages(PageIndex - 1)
                        wpr.Result = ResultCode.ContinueToSpecifiedPage
                    End If
                Case Zallevia.Framework.GenericWizard.WizardPage.PageMovementType.Cancel
                    'cancel button always closes the wizard (pending any Cancel process flows or logic)
                    GoToPage = Nothing
                    wpr.Result = ResultCode.CancelWizard

            End Select
            Return wpr

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Any message already on the result is kept, and the exception text is appended after
            ' two spaces.
            wpr.UserMessage = IIf(Len(wpr.UserMessage) > 0, wpr.UserMessage & "  ", "").ToString & ex.Message
            wpr.DisplayUserMessage = True
            wpr.Result = ResultCode.InternalError
            Return wpr
        End Try

    End Function


    Protected Overridable Function ExecuteFinishWizardPageMetaData(ByVal WizardPage As WizardPage, ByVal Type As WizardPage.PageMovementType, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ParamArray SelectedItems() As Object) As WizardPageResult
        Dim wpr As New WizardPageResult
        Dim Counter, PageIndex As Integer
        Dim p As WizardPage
        Try
            'Determine where we are in the page collection of the Wizard so we can figure out what page to go to next
            'based on the operation (Next, Back, Cancel, etc.)

            Counter = 0
            For Each p In WizardPage.Wizard.Pages
                If p Is WizardPage Then
                    ' pick up page location
                    PageIndex = Counter
                End If
                Counter = Counter + 1
            Next

            'initialize to no page change, if we need to go to the next page this value will
            'change after the correct logic below is exectued
            GoToPage = Nothing

            Select Case Type
                Case Zallevia.Framework.GenericWizard.WizardPage.PageMovementType.Finish
                    'finish button always closes the wizard (pending any Finish process flows or logic)
                    GoToPage = Nothing
                    'run wizard level ending logic to save the GE
                    FinishWizard(WizardPage, GE, wpr, SelectedItems)

            End Select
            Return wpr

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            wpr.UserMessage = IIf(Len(wpr.UserMessage) > 0, wpr.UserMessage & "  ", "").ToString & ex.Message
            wpr.DisplayUserMessage = True
            wpr.Result = ResultCode.InternalError
            Return wpr
        End Try

    End Function

    Protected Overridable Sub FinishWizard(ByVal WizardPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult)
        FinishWizard(WizardPage, GE, Result, Nothing)
    End Sub

    Protected Overridable Sub FinishWizard(ByVal WizardPage As WizardPage, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ParamArray SelectedItems() As Object)
        Try
            ' The chosen mode sets the result. An unlisted FinishMode leaves Result unchanged, and
            ' an exception is published and reported as InternalError.
            Select Case WizardPage.Wizard.FinishMode
            
                Case Wizard.WizardFinishMode.SaveEntity
                    SaveGEData(GE, Result)
                Case Wizard.WizardFinishMode.RunProcessFlow
                    RunProcessFlow(WizardPage.Wizard, GE, Result, WizardPage.Wizard.FinishProcessFlowID, SelectedItems)
                    ' A flow that ran without failure is reported as FinishWizard, overwriting any
                    ' other code the flow set on Result itself.
                    If Result.Result <> ResultCode.InternalError Then
                        Result.Result = ResultCode.FinishWizard
                    End If
                Case Wizard.WizardFinishMode.SaveAndRunProcessFlow
                    ' The finish process flow runs only if the save succeeded. A failed save
                    ' leaves InternalError with the entity's LastError as the message.
                    SaveGEData(GE, Result)
                    If Result.Result <> ResultCode.InternalError Then
                        RunProcessFlow(WizardPage.Wizard, GE, Result, WizardPage.Wizard.FinishProcessFlowID, SelectedItems)
                        If Result.Result <> ResultCode.InternalError Then
                            Result.Result = ResultCode.FinishWizard
                        End If

                    End If
            End Select

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Result.Result = ResultCode.InternalError
            Result.UserMessage = ex.Message
        End Try
    End Sub

    Protected Overridable Function RunProcessFlow(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ProcessFlowID As Long) As Boolean
        Return RunProcessFlow(Wizard, GE, Result, ProcessFlowID, Nothing)
    End Function

    Protected Overridable Function RunProcessFlow(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal ProcessFlowID As Long, ByVal ParamArray SelectedItems() As Object) As Boolean
        Dim Context As Zallevia.Framework.Application.ZalleviaContext
        Dim PFResult As ProcessFlowResult
        Try
            Context = New Zallevia.Framework.Application.ZalleviaContext
            'Pass GE as "Entity" if called
            Context.Properties.AddProperty("Entity", GE)
            Context.Properties.AddProperty("Result", Result)
            Context.Properties.AddProperty("Application", Application)
            Context.Properties.AddProperty("DataAction", DataAction)
            ' The key is left out when no items were passed, so flows must not assume it is
            ' present.
            If Not IsNothing(SelectedItems) Then
                Context.Properties.AddProperty("SelectedItems", SelectedItems)
            End If
            PFResult = ProcessFlowEngine.ExecuteProcessFlow(Me.Application, ProcessFlowID, Nothing, Context, True)
            ' Or binds tighter than OrElse, so this reads (IsSuccess Or no ResultCode) OrElse
            ' empty ResultCode. A run counts as failed only when IsSuccess is False and a
            ' non-empty ResultCode is returned.
            If PFResult.IsSuccess Or IsNothing(PFResult.ResultCode) OrElse PFResult.ResultCode.ToString.Length <= 0 Then
                ' On success, a message from the flow replaces the user message, preferring
                ' UserErrorMessage over ErrorMessage. Result.Result is left as the flow set it.
                If Not PFResult.UserErrorMessage Is Nothing AndAlso PFResult.UserErrorMessage.Length > 0 Then
                    Result.UserMessage = PFResult.UserErrorMessage
                ElseIf Not PFResult.ErrorMessage Is Nothing AndAlso PFResult.ErrorMessage.Length > 0 Then
                    Result.UserMessage = PFResult.ErrorMessage
                End If
                Return True
            Else
                Result.Result = ResultCode.InternalError
                ' On failure the text is appended rather than replaced, so earlier messages stay
                ' in front.
                Result.UserMessage &= "  The Process Flow did not complete successfully.  Result Code: " & PFResult.ResultCode
                If Not PFResult.UserErrorMessage Is Nothing AndAlso PFResult.UserErrorMessage.Length > 0 Then
                    Result.UserMessage &= "  " & PFResult.UserErrorMessage
                ElseIf Not PFResult.ErrorMessage Is Nothing AndAlso PFResult.ErrorMessage.Length > 0 Then
                    Result.UserMessage &= "  " & PFResult.ErrorMessage
                End If
                Return False
            End If
        Catch ex As Exception
            ' An exception is published, and the function ends returning False with InternalError
            ' on Result.
            ExceptionManager.Publish(ex)
            Result.Result = ResultCode.InternalError
            Result.UserMessage &= "  " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Runs the process flow indicated by the wizard WizardID, setting the user message and proper result info
    ''' depending on its outcome
    ''' </summary>
    ''' <param name="Result"></param>
    ''' <param name="Type"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub RunWizardLevelProcessFlow(ByVal Wizard As Wizard, ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult, ByVal Type As WizardPage.PageMovementType)
        Dim PFID As Long
        Try
            ' Every type other than Finish, not only Cancel, uses CancelProcessFlowID.
            If Type = WizardPage.PageMovementType.Finish Then
                PFID = Wizard.FinishProcessFlowID
            Else
                PFID = Wizard.CancelProcessFlowID
            End If
            'successful PF execution, so indicate Cancel accordingly in the result
            If RunProcessFlow(Wizard, GE, Result, PFID) Then
                If Type = WizardPage.PageMovementType.Finish Then
                    Result.Result = ResultCode.FinishWizard
                Else
                    Result.Result = ResultCode.CancelWizard
                End If
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' GE must not be Nothing here. When Save returns False, the result is marked InternalError and
    ''' the user message is replaced with GE.LastError.
    ''' </summary>
    Protected Overridable Sub SaveGEData(ByVal GE As ZalleviaGenericEntityBase, ByVal Result As WizardPageResult)
        If GE.Save(False) Then
            Result.Result = ResultCode.FinishWizard
        Else
            Result.Result = ResultCode.InternalError
            Result.UserMessage = GE.LastError
        End If
    End Sub


    ''' <summary>
    ''' Execute the page level process flows and get the results.  Handle the different types of movement
    ''' </summary>
    ''' <param name="WizardPage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function RunPageLevelProcessFlow(ByVal WizardPage As WizardPage, ByVal ProcessFlow As WizardPageProcessFlow, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage) As WizardPageResult
        Return RunPageLevelProcessFlow(WizardPage, ProcessFlow, GE, GoToPage, Nothing)
    End Function

    Public Overridable Function RunPageLevelProcessFlow(ByVal WizardPage As WizardPage, ByVal ProcessFlow As WizardPageProcessFlow, ByVal GE As ZalleviaGenericEntityBase, ByRef GoToPage As WizardPage, ByVal ParamArray SelectedItems() As Object) As WizardPageResult
        Dim Res As WizardPageResult

        ' A fresh result on each call means before and after flows never see each other's codes or
        ' messages.
        Res = New WizardPageResult
        RunProcessFlow(WizardPage.Wizard, GE, Res, ProcessFlow.ProcessFlowID, SelectedItems)
        ' GoToPage is changed only when the flow asks for ContinueToSpecifiedPage. Otherwise the
        ' caller's value stays, so an after flow leaves the default navigation target in place.
        If Res.Result = Zallevia.Framework.GenericWizard.ResultCode.ContinueToSpecifiedPage Then
            GoToPage = WizardPage.Wizard.FindPage(Res.GoToPageCode)
        End If
        Return Res

    End Function


#End Region


End Class
