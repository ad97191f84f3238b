#Region " Imports Statements "
Imports Zallevia.Framework
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.WindowsControls.BoundControls
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.GenericEntity.ComponentModel
Imports Infragistics.Win.UltraWinToolbars
#End Region
Partial Public Class ZalleviaDataControl
    Inherits UserControl
    Implements IDataControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'EVENT DECLARATIONS used in both DataControl.vb and FIeldControls.vb
    'they can handle all of the events that can happen on records (to keep IDataControl implementation smooth when we implement
    'multiple interfaces
    #Region "EventDeclarations"
    Public Event AfterCancel As IDataControl.AfterCancelEventHandler Implements IDataControl.AfterCancel
    Public Event BeforeCancel As IDataControl.BeforeCancelEventHandler Implements IDataControl.BeforeCancel
    Public Event BeforeClose As IDataControl.BeforeCloseEventHandler Implements IDataControl.BeforeClose
    Public Event BeforeNewRecord As IDataControl.BeforeNewRecordEventHandler Implements IDataControl.BeforeNewRecord
    Public Event BeforeOK As IDataControl.BeforeOKEventHandler Implements IDataControl.BeforeOK
    Public Event BeforeParams As IDataControl.BeforeParamsEventHandler Implements IDataControl.BeforeParams
    Public Event BeforeRecordHistory As IDataControl.BeforeRecordHistoryEventHandler Implements IDataControl.BeforeRecordHistory
    Public Event BeforeSave As IDataControl.BeforeSaveEventHandler Implements IDataControl.BeforeSave
    Public Event BeforeShowChanges As IDataControl.BeforeShowChangesEventHandler Implements IDataControl.BeforeShowChanges

    Public Event TransferingDataToObject As IDataControl.TransferingDataToObjectEventHandler Implements IDataControl.TransferingDataToObject


    'The reason we did not have a BeforeTransferingDataToObject event, and then an AfterTransferingDataToObject event
    'is due to the fact that the transfer of control data to the entity object can take place inside the FieldControl's ValueChanged event.
    'These 2 events bracket a field_changed event from the front-end. Therefore, the EntityObject.PropertyChanged event will soon get fired due to the
    'setting of the value on the object following this. This event will in turn effect the DisplayLoses/GainsFocus on the FieldControls. When a 
    'FieldControl's DisplayGainsFocus event is called, it displays the value on the FieldControl from the corresponding property on the object. Thus,
    'the Before/After events would have been added for no reason similarly handled by all other events in the Zallevia hierarchy EntityObject.PropertyChanged
    #End Region

    'event handlers for DataControl Events
#Region "EventHandlers"
    ''' <summary>
    ''' Toolbar state is saved before the parent form is closed or hidden.
    ''' </summary>
    Private Sub DoInnerClose()
        'We now just hide the form if it's not an MDI form. This is consistent with how the Outlook clients usually work.
        'Also, by doing this, we don't get any SBox errors where the form does not respond to being closed (due to some error)
        PersistToolbarState()
        ' UnloadParent, the default, closes the parent form. Any other CloseAction only hides it,
        ' so the form can be shown again.
        If CloseAction = CloseAction.UnloadParent Then
            Me.ParentForm.Close()
        Else
            Me.ParentForm.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Closes the parent form unless a BeforeClose handler cancels. Returns True when the close
    ''' went ahead and False when it was cancelled. A call made while another DoClose is running
    ''' does nothing and returns True.
    ''' </summary>
    Private Function DoClose(ByVal Check As Boolean) As Boolean
        Dim bCancel As Boolean
        ' m_bInside blocks re-entry, for example when hiding or closing the form triggers another
        ' close request.
        If Not m_bInside Then
            m_bInside = True
            ' Cleared in Finally, so a close that throws does not block every later close.
            Try
                RaiseEvent BeforeClose(bCancel)
                If Not bCancel Then

                    ' With Check False the save prompt is skipped, so pending changes are neither
                    ' offered for saving nor kept.
                    If Check Then
                        If OKToHide() Then
                            ' Held True while the form closes, so any OKToHide call made during the
                            ' close returns True at once instead of prompting a second time.
                            m_bInOkToHide = True
                            DoInnerClose()
                            m_bInOkToHide = False
                        Else
                            bCancel = True
                        End If
                    Else
                        ' Let the cancel happen for unloading
                        m_bInOkToHide = True
                        DoInnerClose()
                        m_bInOkToHide = False
                    End If

                    ' AfterClose is raised only when neither BeforeClose nor the save prompt
                    ' cancelled.
                    If Not bCancel Then
                        RaiseEvent AfterClose()
                    End If
                End If
            Finally
                m_bInside = False
            End Try

        End If
        Return Not bCancel

    End Function
    ''' <summary>
    ''' Runs OKToHide first, so unsaved changes on the current record are offered for saving before
    ''' another record replaces them. If the user cancels, nothing is loaded.
    ''' </summary>
    Private Sub Find(ByVal ID As Long)

        If (OKToHide()) Then

            ' Held True during the load, so OKToHide calls made while loading return at once.
            m_bInOkToHide = True

            Dim bCancel As Boolean = False
            RaiseEvent BeforeLoad(bCancel)
            If (Not bCancel) Then

                Try
                    ' Before we look for a record, start off with a blank slate
                    ' Note:  We had a problem with saving on Finds, so make sure
                    ' there's no data lying around from the last record

                    FormTemplateContext.GE.NewRecord()
                    ' NewRecord clears the entity before loading, so no values from the previous
                    ' record are left to be saved with the found one.
                    InnerDoLoad(ID)
                Catch ex As Exception
                    ' The exception is rethrown, so AfterLoad is raised only after a load that did
                    ' not throw. The Finally still clears m_bInOkToHide.
                    Throw
                Finally
                    m_bInOkToHide = False
                End Try

                RaiseEvent AfterLoad()

            End If

        End If


    End Sub
    Private Sub Initialize()
        ReadControl()

    End Sub
#End Region

    'public interface functions and methods and properties
#Region "Interface"

    ''' <summary>
    ''' Checks to see if the control has valid, pending changes that must be saved or discarded before the control is closed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' This function consists of 3 built in calls:
    ''' 1) A security check to ensure that required objects are available
    ''' 2) An call to write all control values onto the underlying Zallevia entity object.  This causes the Dirty Flag on the 
    '''    underlying object to be set to reflect if any changes have been made in the user interface.
    ''' 3) A call to SaveChanges on the underlying Zallevia Entity object to ensure that all changes are transmitted to the database.
    '''    for insert or update cases.
    ''' </remarks>
    Public Function OKToHide() As Boolean
        CheckRequiredObjects()

        ' Inside a close or load that is already running, this returns True with no prompt and no
        ' write to the entity.
        If m_bInOkToHide Then
            Return True

        End If
        m_bInOkToHide = True

        ' With no GenericEntity loaded, nothing can be checked, and the result is False.
        If Not FormTemplateContext.GE Is Nothing Then
            Dim bCancel As Boolean = False
            Dim bOK As Boolean = False
            ' Get all the current field information and set it into the
            ' GenericEntity object
            WriteControl(bCancel)
            ' If WriteControl reports a cancel, the result is True with no prompt, so the control
            ' may hide without saving.
            If Not bCancel Then
                ' Now that we've written out all the control data
                ' into the GenericEntity object, we can determine
                ' the "dirty" status of the GE object and decide if
                ' we need to display a message or not. (The SetAddValue during
                ' WriteControl causes the dirty flag to be set as needed.)
                If FormTemplateContext.GE.IsDirty Then
                    ' Yes returns whatever Save reports, No discards the changes, and Cancel keeps
                    ' the control open. Any other result leaves bOK False.
                    Select Case DisplayCloseMessage()
                        Case MsgBoxResult.Yes
                            Try
                                bOK = Save()

                            Catch ex As Exception
                                m_bInOkToHide = False
                                Throw

                            End Try

                        Case MsgBoxResult.No
                            bOK = True

                        Case MsgBoxResult.Cancel
                            m_bInOkToHide = False
                            ' Must be Cancel or close 'X'...do not hide the control
                            bOK = False

                    End Select

                Else
                    bOK = True

                End If

            Else
                bOK = True

            End If
            If bOK Then
                ' the dialog was hidden or closed, dump the toolbar state
                ' since we're not persisting it on this dialog
                PersistToolbarState()

            End If
            ' Reset on every path that returns from here.
            m_bInOkToHide = False
            Return bOK
        End If
        m_bInOkToHide = False
        Return False

    End Function

    ''' <summary>
    ''' A set accessor for the Zallevia Data Control.  This set accessor allows users to set values on the underlying Zallevia Entity
    ''' object without having to reference the field control on the Zallevia Data Control.  (The underlying Zallevia object is 
    ''' dynamically instantiated at run time, so there isn't an easy way to reference it directly.)  If a field control is visible in
    ''' the corresponding Zallevia Data Control, it will reflect the change that was set on the underlying object.
    ''' </summary>
    ''' <param name="Field">
    ''' A string representing the Zallevia field that is to be set on the underlying Zallevia Entity object
    ''' </param>
    ''' <remarks>
    ''' This accessor calls the SetAddValue method of the Zallevia Generic SDE object that is used to access data
    ''' for the bound Zallevia Entity 
    ''' </remarks>
    Public Default Property Value(ByVal Field As String) As Object
        Get
            Return GetValue(Field)
        End Get
        Set(ByVal Value As Object)
            SetValue(Field, Value)
        End Set
    End Property

    ''' <summary>
    ''' A bound control that implements IZalleviaDataFieldControlBase is read first, because it may
    ''' hold a value not yet written to the entity. Otherwise the entity is read.
    ''' </summary>
    Public Function GetValue(ByVal Field As String) As Object
        CheckRequiredObjects()
        Dim ctrlBound As Control = BoundControls(Field)
        If ctrlBound Is Nothing Then
            ' Attempt to see if this is a valid field first..check GE object
            If FormTemplateContext.GE.Fields.IndexOf(Field) < 0 Then
                Throw New ZalleviaDataFieldDoesNotExist(String.Concat("The value for the ", Field, " field was requested, but the field does not exist on the [", EntityDisplayNameWCulture, "] entity."))
            End If
            Return FormTemplateContext.GE.GetValue(Field)

        Else
            ' GetInterface matches the interface by its name, so the control must implement an
            ' interface named exactly IZalleviaDataFieldControlBase.
            If Not ctrlBound.GetType().GetInterface("IZalleviaDataFieldControlBase") Is Nothing Then
                Return CType(ctrlBound, IZalleviaDataFieldControlBase).Value
            Else
                ' Attempt to see if this is a valid field first..check GE object
                If FormTemplateContext.GE.Fields.IndexOf(Field) < 0 Then
                    Throw New ZalleviaDataFieldDoesNotExist(String.Concat("The value for the ", Field, " field was requested, but the field does not exist on the [", EntityDisplayNameWCulture, "] entity."))
                End If
                Return FormTemplateContext.GE.GetValue(Field)
            End If
        End If
    End Function
    ''' <summary>
    ''' Unlike GetValue, this never checks that the field exists, because SetAddValue adds an
    ''' unknown field to the entity.
    ''' </summary>
    Public Sub SetValue(ByVal Field As String, ByVal Value As Object)
        CheckRequiredObjects()

        Dim ctrlBound As Control = BoundControls(Field)
        If ctrlBound Is Nothing Then
            ' Set the value on the GE object. This field was probably not available
            ' to be placed on the UI.  Can't perform validation, just set the value

            FormTemplateContext.GE.SetAddValue(Field, Value)

        Else
            ' The control is updated first so the new value shows at once. The entity is always
            ' set afterwards, whether or not the control took the value.
            If Not ctrlBound.GetType().GetInterface("IZalleviaDataFieldControlBase") Is Nothing Then
                ' Store the value in the UI control as well for immediate display on UI
                CType(ctrlBound, IZalleviaDataFieldControlBase).Value = Value

            End If

            ' Place the value on the object 
            FormTemplateContext.GE.SetAddValue(Field, Value)
        End If
    End Sub

    ''' <summary>
    ''' A BeforeParams handler can cancel the whole parameter string. Otherwise each parsed
    ''' parameter goes through SetValue, and AfterParams receives how many there were, for example 3
    ''' for three parameters.
    ''' </summary>
    Private Sub SetupParams(ByVal sParams As String)
        Dim bCancel As Boolean
        Dim oParam As CommandStringParameter

        RaiseEvent BeforeParams(sParams, bCancel)
        If Not bCancel Then
            MyApplication.CommandString = sParams
            ' Place each command line parameter on the object
            For Each oParam In MyApplication.Command.Parameters
                SetValue(oParam.Name, oParam.Value)
            Next
            RaiseEvent AfterParams(MyApplication.Command.Parameters.Count)
            MyApplication.CommandString = ""
        End If
    End Sub
#End Region

    'functions and methods concerned with the navigation of the system
#Region "NavigationRegion"

#End Region
    'functions and methods that deal with the UI that shows the user the information
#Region "GUI"

    ''' <summary>
    ''' Does nothing until m_bIsInitialized is set, nor once the form is closed. The entity must
    ''' be loaded first, because RecordID decides between the new-record and existing-record rules.
    ''' </summary>
    Private Sub SetupSecurity()
        If Not m_bIsInitialized OrElse IsDisposed Then
            Exit Sub
        End If

        LocalizeTools()

#Region "Security Check"
        ' Don't bother doing a security check if an ID is not passed in 
        If Equality.Equals(EntityName, String.Empty, True, True, False) Then
            Throw New ZalleviaBoundControlException("An entity name was not provided to the DataControl.")
        End If

        ' Check for 'Create' permission if not an existing record
        ' Check for 'Read' permission if loading an existing record
        ' Perform security check in Load event rather than windows constructor
        ' due to the fact that we cannot return a '0' from the constructor to further
        ' bail out loading the window.
        ' If permission denied, then post message and switch to Search mode.
        ' (or Close window if in Search mode)
        m_Permissions = MyApplication.GetEntityPermissions(EntityName)

        ' Modify toolbar permissions based on create/edit/read permissions plus user input

        If FormTemplateContext.GE.RecordID <= 0 Then
            If m_Permissions.Create <> EntityPermissionType.Allow Then
                ' User cannot create records, so close the form
                MsgBox(DataControlResourceString.ResourceManager.GetString("CreatePermission"), CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, MsgBoxStyle), _
                        DataControlResourceString.ResourceManager.GetString("DataBrowser"))
                ' False skips the save prompt, because a new record the user may not create has
                ' nothing worth saving.
                DoClose(False)
                Return
            End If

            ' These keys must match the tool keys defined on tbarMain.
            TbarMain.Tools("DELETE_RECORD").SharedProps.Visible = False
            TbarMain.Tools("SAVE").SharedProps.Visible = True
            TbarMain.Tools("SAVE_AND_CLOSE").SharedProps.Visible = True
            TbarMain.Tools("SAVE_AS_PENDING").SharedProps.Enabled = True
            TbarMain.Tools("SAVE_AND_NEW").SharedProps.Visible = True

        Else

            If m_Permissions.Read <> EntityPermissionType.Allow Then
                ' User cannot read this record, and we could not open it on an Add. For now, close the form
                MsgBox(DataControlResourceString.ResourceManager.GetString("ReadPermission"), CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, MsgBoxStyle), _
                        DataControlResourceString.ResourceManager.GetString("DataBrowser"))
                DoClose()
                Return
            End If
            ' Since current user does not have permission to edit this record, disable the OK button.
            If (m_Permissions.Edit <> EntityPermissionType.Allow) AndAlso (m_oFormTemplateContext.GE.RecordID > 0) Then
                TbarMain.Tools("SAVE").SharedProps.Visible = False
                TbarMain.Tools("SAVE_AND_CLOSE").SharedProps.Visible = False
                TbarMain.Tools("SAVE_AS_PENDING").SharedProps.Enabled = False
            Else
                TbarMain.Tools("SAVE").SharedProps.Visible = True
                TbarMain.Tools("SAVE_AND_CLOSE").SharedProps.Visible = True
                TbarMain.Tools("SAVE_AS_PENDING").SharedProps.Enabled = True
            End If

            ' Save and new stays visible only when both Edit and Create are allowed.
            If (m_Permissions.Edit = EntityPermissionType.Allow) Then
                If m_Permissions.Create = EntityPermissionType.Allow Then
                    ' Must have create permission to enable new record
                    TbarMain.Tools("SAVE_AND_NEW").SharedProps.Visible = True

                Else
                    TbarMain.Tools("SAVE_AND_NEW").SharedProps.Visible = False

                End If
            Else
                If (m_oFormTemplateContext.GE.RecordID < 1) AndAlso _
                   (m_Permissions.Create = EntityPermissionType.Allow) Then
                    TbarMain.Tools("SAVE_AND_NEW").SharedProps.Visible = True
                Else
                    TbarMain.Tools("SAVE_AND_NEW").SharedProps.Visible = False

                End If
            End If
            ' Delete is offered only for existing records, and only with Delete permission.
            TbarMain.Tools("DELETE_RECORD").SharedProps.Visible = (m_Permissions.Delete = EntityPermissionType.Allow)

        End If

#End Region

    End Sub

    ''' <summary>
    ''' Does nothing when the control has no parent form. For an existing record 42, the caption is
    ''' the entity display name, then the RecordIDLabel text, then 42.
    ''' </summary>
    Private Sub SetParentCaption()
        If Not Me.ParentForm Is Nothing Then
            If IsSubType Then
                Me.ParentForm.Text = FormTemplateContext.GE.EntityDisplayNameWCulture & DataControlResourceString.ResourceManager.GetString("RecordCaption")
            Else
                If FormTemplateContext.GE.RecordID <= 0 Then
                    Me.ParentForm.Text = DataControlResourceString.ResourceManager.GetString("NewRecordCaption") & EntityDisplayNameWCulture & DataControlResourceString.ResourceManager.GetString("RecordCaption")
                Else
                    Me.ParentForm.Text = EntityDisplayNameWCulture & DataControlResourceString.ResourceManager.GetString("RecordIDLabel") & FormTemplateContext.GE.RecordID
                End If
            End If

            ' The license check ignores case, so "temporary" also adds the suffix.
            If m_oZalleviaApplication.UserCredentials.Parameters.Contains("LicenseType") AndAlso _
                String.Compare(m_oZalleviaApplication.UserCredentials.Parameters("LicenseType").ToString(), "Temporary", True) = 0 Then

                Me.ParentForm.Text &= " USING TEMPORARY LICENSE"
            End If
        End If
    End Sub
#End Region


    'public data properites used by the control
#Region "PublicProperties"
#End Region

    'private functions used by the control to handle the data that it works with
#Region "DataMethods"
    ''' <summary>
    ''' A ZalleviaGenericEntityException during the load is published and swallowed, so execution
    ''' continues at the fallback. Any other exception propagates.
    ''' </summary>
    Private Sub LoadEntityObject(ByVal RecordID As Long)

        Dim oBPO As ZalleviaGenericEntityBase
        If RecordID > 0 Then
            Try
                'Load Entity Object
                oBPO = MyApplication.GetEntityObject(EntityName, RecordID)
            Catch ex As ZalleviaGenericEntityException
                ExceptionManager.Publish(ex)
            End Try

            ' A missing record falls back to a blank new record, and the user is told the record
            ' no longer exists.
            If oBPO Is Nothing Then
                oBPO = MyApplication.GetEntityObject(EntityName, -1)
                If oBPO Is Nothing Then
                    ZalleviaMessageBox.ShowMsgBox(DataControlResourceString.ResourceManager.GetString("ConfigGE") & EntityDisplayNameWCulture & DataControlResourceString.ResourceManager.GetString("ContactSysAdmin"), _
                                                MsgBoxStyle.Exclamation, _
                                                DataControlResourceString.ResourceManager.GetString("DataBrowser") & " - " & EntityDisplayNameWCulture)
                    ' If even a blank record cannot be created, the form template context is left
                    ' unset and the caption is not updated.
                    Exit Sub
                Else
                    ' #23720:  Msg indicated that record no longer exists.
                    ZalleviaMessageBox.ShowMsgBox(DataControlResourceString.ResourceManager.GetString("RecordNoLongerExists"), _
                                                MsgBoxStyle.Information, _
                                                DataControlResourceString.ResourceManager.GetString("DataBrowser"))
                End If

            End If
            InitializeFormTemplateContext(oBPO)
        Else
            ' A subtype with no record ID does not create a blank object, so the existing context
            ' is kept.
            If Not IsSubType Then
                oBPO = MyApplication.GetEntityObject(EntityName, -1)
                InitializeFormTemplateContext(oBPO)
            End If

        End If

        SetParentCaption()

    End Sub


#End Region

    'constructors and destructurs found here
#Region "ConstructorsAndDestructors"

    ''' <summary>
    ''' Used by the designer. No entity is configured.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Config runs after InitializeComponent so the designer-created controls exist when it runs.
    ''' </summary>
    Public Sub New(ByVal EntityName As String, ByVal ID As Long, ByVal UserCredential As UserCredentials)
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call
        Config(EntityName, UserCredential, ID)

    End Sub
    Public Sub New(ByVal UserCredential As UserCredentials, ByVal CommandLine As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        '    Add any initialization after the InitializeComponent() call

        Config(UserCredential, CommandLine)

    End Sub
#End Region

    'global security attributes used in the control (local security to be placed in subsections as desired)
#Region "Security"
    ''' <summary>
    ''' Skipped in design mode, where there is no running application. If MyApplication is missing,
    ''' this closes the parent form but does not throw, so the caller continues.
    ''' </summary>
    Private Sub CheckRequiredObjects()
        If Me.DesignMode Then
            Exit Sub
        End If

        If MyApplication Is Nothing Then
            MsgBox(DataControlResourceString.ResourceManager.GetString("InitializeObject"), CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), _
                         DataControlResourceString.ResourceManager.GetString("DataBrowser"))
            Me.ParentForm().Close()

        End If

    End Sub
#End Region

    Private m_oBoundControls As BoundControlCollection = New BoundControlCollection

#Region "NestedDataControls"


    ''' <summary>
    ''' SetupSecurity does nothing until this is True.
    ''' </summary>
    Private m_bIsInitialized As Boolean = False
    Private m_bInside As Boolean = False

    ' Flag indicating if we are inside the OkToHide function.  If an exception
    ' occurs, then the DoClose function may be called again.  However, we want
    ' to avoid re-entrancy into the function, so use this flag to prevent it.
    Private m_bInOkToHide As Boolean = False
    ''' <summary>
    ''' The default closes the parent form instead of hiding it.
    ''' </summary>
    Private m_CloseAction As CloseAction = CloseAction.UnloadParent
    Private m_PromptUser As Boolean = True
    Private m_bIsSubType As Boolean = False
    Private m_bShowSave As Boolean = True
    Private m_bShowSaveClose As Boolean = True
    Private m_bShowSaveNew As Boolean = True
    Private m_bShowFind As Boolean = True
    Private m_bShowPrint As Boolean = True
    Private m_bShowClose As Boolean = True
    Private m_bShowLine As Boolean = True

    ' Set this to True when using the control on the Outlook bar or on another container
    ' control on an SBox Application. This prevents the control from
    ' setting focus to the form.
    '
    ' Note: SBox does not properly handle the focus setting during
    '       the callback, so we'll delay setting the initial focus until
    '       the idle time processing occurs.
    Private m_bDockStyleSet As Boolean = False
    Private m_StandAlone As Boolean = False

    ' Set to True when we are loading the toolbar status. This
    ' prevents the toolbar preferences from changing the toolbar state
    ' as it's being loaded
    Private m_bToolbarLoading As Boolean = True


#End Region


End Class
