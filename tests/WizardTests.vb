Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.GenericWizard
Imports Zallevia.Example

Public Class WizardTests

    Private ReadOnly m_App As ZalleviaApplication
    Private ReadOnly m_Processor As WizardProcessor

    Public Sub New()
        TestDatabase.Fresh()
        m_App = New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
        m_Processor = New WizardProcessor With {.Application = m_App}
        ' The finish flow's message box would wait for a user.
        Dim da As New DataAction(m_App.UserCredentials)
        ' Every step property named DisplayUserMessage is turned off in the database.
        da.ExecuteNonQuery("UPDATE ProcessFlowStepProperties SET Value = 'False' WHERE Name = 'DisplayUserMessage'")
        ' The cache is refreshed so that wizards loaded from now on carry the changed property.
        WizardMetadataCache.Instance(m_App).Refresh()
    End Sub

    <Fact>
    Public Sub MetadataHoldsThePagesInOrderAndIsRefreshedByAWizardsMessage()
        Dim wiz As Wizard = WizardMetadataCache.Instance(m_App)(1)
        Assert.Equal({"NAME", "ADDRESS", "CONFIRM"}, wiz.Pages.Select(Function(p) p.Code))
        ' FindPage matches "address" to the page coded "ADDRESS", and each page refers back to its
        ' wizard.
        Assert.Same(wiz, wiz.FindPage("address").Wizard)
        Assert.NotNull(wiz.Pages(0).GetProcessFlow(WizardPageProcessFlow.WizardPageProcessFlowType.BeforeHelp))
        ' Until a message arrives, the cache hands out the same Wizard object.
        Assert.Same(wiz, WizardMetadataCache.Instance(m_App)(1))
        ' A message on "Wizards" naming database Zallevia and wizard 1 drops that cached entry, so
        ' the next read builds a new object.
        m_App.GlobalMessageCoordinator.SendMessage(Nothing, "Wizards", "Zallevia;1;")
        Assert.NotSame(wiz, WizardMetadataCache.Instance(m_App)(1))
    End Sub

    <Fact>
    Public Sub NextAndBackMoveThroughThePagesByEveryWayOfNamingThem()
        Dim result As WizardPageResult = Nothing
        Dim ge As ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", -1)
        ' HandlePageChange takes the current page as a wizard ID with a page code, a page ID
        ' alone, a wizard ID with a page ID, or a WizardPage. It fills result ByRef.
        Dim page As WizardPage = m_Processor.HandlePageChange(1L, "NAME", ge, WizardPage.PageMovementType.Next, result)
        Assert.Equal("ADDRESS", page.Code)
        Assert.Equal(ResultCode.ContinueToSpecifiedPage, result.Result)
        Assert.Equal("NAME", m_Processor.HandlePageChange(page.ID, ge, WizardPage.PageMovementType.Back, result).Code)
        Dim last As WizardPage = m_Processor.HandlePageChange(1L, page.ID, ge, WizardPage.PageMovementType.Next, result)
        Assert.Equal("CONFIRM", last.Code)
        ' Next on the last page gives Nothing and leaves the wizard where it is.
        Assert.Null(m_Processor.HandlePageChange(last, ge, WizardPage.PageMovementType.Next, result))
        Assert.Equal(ResultCode.NoPageChange, result.Result)
    End Sub

    <Fact>
    Public Sub CancelEndsTheWizardWhenTheWindowAgrees()
        ' This handler plays the window's part and agrees to the cancel by setting ok to True.
        AddHandler m_Processor.ProcessGUIEvent, Sub(t As WizardPage.PageMovementType, ByRef ok As Boolean) ok = True
        Dim result As WizardPageResult = Nothing
        Dim ge As ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", -1)
        Dim first As WizardPage = WizardMetadataCache.Instance(m_App)(1).Pages(0)
        Assert.Null(m_Processor.HandlePageChange(first, ge, WizardPage.PageMovementType.Cancel, result))
        Assert.Equal(ResultCode.CancelWizard, result.Result)
    End Sub

    <Fact>
    Public Sub CancelAnsweredNoKeepsTheWizardWindowOnItsPage()
        Using form As New WizardForm(m_App, 1)
            form.Show()
            Dim page As WizardPage = form.CurrentPage
            ' The first cancel's message box is answered No and the second one Yes.
            Answer(AddressOf AnswerNo, AddressOf AnswerYes)
            form.MovePage(WizardPage.PageMovementType.Cancel)
            Assert.True(form.Visible)
            Assert.Same(page, form.CurrentPage)
            form.MovePage(WizardPage.PageMovementType.Cancel)
            ' After the Yes, the form ends with DialogResult Cancel.
            Assert.Equal(DialogResult.Cancel, form.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownWizardIsNothing()
        ' Wizard 99 does not exist, so the cache gives Nothing.
        Assert.Null(m_Processor.MetadataCache(99))
        ' A cache whose database call fails gives Nothing too, instead of asking again without end.
        Dim failing As New CacheWithoutDatabase(m_App)
        Assert.Null(failing(1))
    End Sub

    ''' <summary>A wizard cache whose database cannot be reached.</summary>
    Private Class CacheWithoutDatabase
        Inherits WizardMetadataCache

        Public Sub New(ByVal App As ZalleviaApplication)
            MyBase.New(App)
        End Sub

        ''' <summary>
        ''' Every read of DataAction throws, so each load the cache tries fails.
        ''' </summary>
        Public Overrides ReadOnly Property DataAction() As DataAction
            Get
                Throw New InvalidOperationException("The database cannot be reached.")
            End Get
        End Property
    End Class

    ''' <summary>A wizard processor whose flows cannot reach the database.</summary>
    Private Class ProcessorWithoutDatabase
        Inherits WizardProcessor

        ''' <summary>
        ''' With this override, every flow the processor runs fails with an exception.
        ''' </summary>
        Public Overrides ReadOnly Property DataAction() As DataAction
            Get
                Throw New InvalidOperationException("The database cannot be reached.")
            End Get
        End Property
    End Class

    <Fact>
    Public Sub SavingAWizardsRecordReloadsTheCache()
        Assert.Equal("New Contact Wizard", m_Processor.MetadataCache(1).Name)
        Dim ge As ZalleviaGenericEntityBase = m_App.GetEntityObject("Wizards", 1)
        ge.SetValue("Name", "Add a Contact")
        Assert.True(ge.Save(True))
        ' No Refresh is called, yet the next read shows the saved name.
        Assert.Equal("Add a Contact", m_Processor.MetadataCache(1).Name)
    End Sub

    ''' <summary>Answers a message box No.</summary>
    Private Shared Sub AnswerNo(ByVal Dialog As Form)
        ' Setting DialogResult on a modal form closes it with that answer.
        Dialog.DialogResult = DialogResult.No
    End Sub

    ''' <summary>Answers a message box Yes.</summary>
    Private Shared Sub AnswerYes(ByVal Dialog As Form)
        Dialog.DialogResult = DialogResult.Yes
    End Sub

    <Fact>
    Public Sub FinishSavesTheRecordAndRunsTheFinishFlow()
        Dim result As WizardPageResult = Nothing
        Dim ge As ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", -1)
        ge.SetValue("Name", "Wanda Wizard")
        Dim confirm As WizardPage = WizardMetadataCache.Instance(m_App)(1).FindPage("CONFIRM")
        ' Finish on the last page returns Nothing, with FinishWizard in result.
        Assert.Null(m_Processor.HandlePageChange(confirm, ge, WizardPage.PageMovementType.Finish, result))
        Assert.Equal(ResultCode.FinishWizard, result.Result)
        ' The finish flow still fills UserMessage, although DisplayUserMessage was turned off in
        ' the constructor.
        Assert.Equal("The new contact has been saved.", result.UserMessage)
        ' The record began with ID -1, so an ID above zero shows that it was saved.
        Assert.True(ge.RecordID > 0)
        Assert.Equal("Wanda Wizard", m_App.GetEntityRecordName("Contacts", ge.RecordID))
        ' A finish flow that fails with an exception is an error, not a finished wizard.
        Dim failing As New ProcessorWithoutDatabase With {.Application = m_App}
        ge = m_App.GetEntityObject("Contacts", -1)
        ge.SetValue("Name", "Walt Wizard")
        Assert.Null(failing.HandlePageChange(confirm, ge, WizardPage.PageMovementType.Finish, result))
        Assert.Equal(ResultCode.InternalError, result.Result)
    End Sub

    <Fact>
    Public Sub SetWizardResultCopiesItsSettingsIntoThePageResult()
        Dim stepObject As New SetWizardResult()
        stepObject.Config(m_App)
        ' With no properties set, the step fails.
        Assert.Equal(CONST_STR_FAILURE, stepObject.Run())
        Dim wpr As New WizardPageResult()
        With stepObject.Properties
            .AddProperty("Result", wpr)
            ' The ResultCode text is matched to ContinueToSpecifiedPage despite its mixed case and
            ' surrounding spaces.
            .AddProperty("ResultCode", " continue to Specified Page ")
            .AddProperty("DisplayUserMessage", "False")
            .AddProperty("UserMessage", "Skipping ahead")
            .AddProperty("GoToPageCode", "CONFIRM")
        End With
        Assert.Equal(CONST_STR_SUCCESS, stepObject.Run())
        Assert.Equal(ResultCode.ContinueToSpecifiedPage, wpr.Result)
        Assert.Equal("CONFIRM", wpr.GoToPageCode)
        Assert.Equal("Skipping ahead", wpr.UserMessage)
    End Sub

    <Fact>
    Public Sub ProcessFlowRunsItsStepsWithTheContextAndStopsOnFailure()
        Dim context As New ZalleviaContext()
        Dim wpr As New WizardPageResult()
        context.Properties.AddProperty("Result", wpr)
        ' Flow 2 finds its WizardPageResult under the context property "Result" and writes the
        ' help text into it.
        Dim ok As ProcessFlowResult = ProcessFlowEngine.ExecuteProcessFlow(m_App, 2, Nothing, context, True)
        Assert.True(ok.IsSuccess)
        Assert.Equal("Type the name and e-mail address of the new contact, then press Next.", wpr.UserMessage)
        ' A context without a "Result" property makes the same flow fail with the failure code.
        Dim failed As ProcessFlowResult = ProcessFlowEngine.ExecuteProcessFlow(m_App, 2, Nothing, New ZalleviaContext(), True)
        Assert.False(failed.IsSuccess)
        Assert.Equal(CONST_STR_FAILURE, failed.ResultCode)
    End Sub

End Class
