' Copies a wizard page's outcome from the pipeline's property bag onto the WizardPageResult object
' stored in that same bag. Config must give the application before Run, because the message box
' and its title lookup read the application's user credentials. Run reports success only when the
' result object is present; any exception is published and reported as failure.
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Public Class SetWizardResult
    Implements IProcessComponent

    Dim m_app As ZalleviaApplication
    Private m_props As New ZalleviaProperties()
    Public Sub Config(ApplicationObject As ZalleviaApplication) Implements IProcessComponent.Config
        m_app = ApplicationObject
    End Sub

    Public ReadOnly Property Properties() As ZalleviaProperties Implements IProcessComponent.Properties
        Get
            Return m_props
        End Get
    End Property

    Public Function Run() As String Implements IProcessComponent.Run


        Try
            Dim wpr As WizardPageResult = DirectCast(Properties.GetProperty(ENTITY_WIZARDS_WIZARDPAGERESULT), WizardPageResult)
            If Not wpr Is Nothing Then
                ' The result-code text is trimmed, stripped of inner spaces and matched to a
                ' ResultCode name ignoring case, so " Abc Def " is parsed as "AbcDef"; a name that
                ' matches no member throws, and the catch returns failure.
                wpr.Result = CType([System].Enum.Parse(GetType(ResultCode), Trim(CStr(Properties.GetProperty(ENTITY_WIZARDS_RESULTCODE))).Replace(" ", ""), True), ResultCode)
                wpr.DisplayUserMessage = CBool(Properties.GetProperty(ENTITY_WIZARDS_DISPLAYUSERMESSAGE))
                wpr.UserMessage = CStr(Properties.GetProperty(CONST_ENTITY_USERMESSAGE))
                If wpr.DisplayUserMessage = True Then
                    Dim strTitle As String
                    ' The title comes from a culture lookup for the current user, with a default
                    ' text when none is found.
                    strTitle = CultureUtility.GetCultureLocal(ENTITY_WIZARDS_TABLE_TITLE, ENTITY_WIZARDS_TABLE_TITLE_DEFAULT, m_app.UserCredentials)
                    ZalleviaMessageBox.CultureMsgBox(wpr.UserMessage, m_app.UserCredentials, MsgBoxStyle.Information, strTitle, Nothing)
                End If
                wpr.GoToPageCode = CStr(Properties.GetProperty(ENTITY_WIZARDS_GOTOPAGECODE))
                Return CONST_STR_SUCCESS
            End If
            ' No WizardPageResult in the bag means nothing was set.
            Return CONST_STR_FAILURE
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return CONST_STR_FAILURE
        End Try

    End Function
End Class
