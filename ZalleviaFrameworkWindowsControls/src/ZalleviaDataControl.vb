' A data-entry user control that ties a hosting form to one generic entity held in a form template
' context and runs that record's save and close steps. Its properties choose which buttons show,
' whether the control acts as a subtype (docked at the bottom, no line), and which application,
' credentials and command line it uses. Several of them create their backing objects on first
' read. Saving runs BeforeSave, then WriteControl, saves the entity, optionally calls Refresh and
' RefreshDisplay, updates the parent caption, raises AfterSave and finally checks alerts. At
' design time a shared DataSource is filled with one table per entity for choosing EntityName.
Imports System.ComponentModel
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.Alerts
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.LoginServices
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.WindowsControls.BoundControls

<ToolboxItem(True), ToolboxBitmap(GetType(ZalleviaDataControl), "Zallevia.Framework.WindowsControls.ZalleviaDataControl.bmp")> _
Partial Public Class ZalleviaDataControl
    Inherits System.Windows.Forms.UserControl
    Implements IDataControl

#Region "Private Variables"
    ''' <summary>
    ''' Built on first read of ObjectRepository and then reused.
    ''' </summary>
    Private m_oObjRep As ZalleviaObjectRepository
    Private WithEvents m_UnloadMessageObject As ZalleviaMessage
    Private WithEvents m_DataControlMessageObject As ZalleviaMessage
    Private WithEvents m_oFormTemplateContext As ZalleviaFormTemplateContext
    ''' <summary>
    ''' Explicitly assigned credentials; while this is Nothing, UserCredential falls back to the
    ''' current entity's credentials.
    ''' </summary>
    Private m_oUserCredential As UserCredentials
    Private m_oZalleviaApplication As ZalleviaApplication
    ''' <summary>
    ''' Set together with m_sDatabase by the MyApplication setter from the same application's
    ''' credentials.
    ''' </summary>
    Private m_oDataAction As DataAction
    Private m_sDatabase As String
    Private m_oAlertManager As AlertManager
    Private m_sEntityName As String
    Private m_sEntityDisplayName As String
    Private m_sCommandLine As String
    Private m_frmNotes As frmNotes
    Private m_EntityDisplayNameWCulture As String
    Private m_Permissions As EntityPermissions
    Private m_bShowTemplateDialog As Boolean
    Private m_lDefaultRecordTemplateID As Long
    Private m_bLoadTemplate As Boolean
    Private WithEvents m_ParentForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Shared by every instance in the process, so a DataSource assigned on one control, or the
    ''' design-time schema built once, is seen by all the others.
    ''' </summary>
    Private Shared oDataSource As Object
    Private m_oFieldHelp As FieldHelp
#End Region

#Region "Windows Form Designer generated code "
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ttNotes As System.Windows.Forms.ToolTip
    Friend WithEvents tbarMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents ZalleviaDataControl_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _ZalleviaDataControl_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ZalleviaDataControl_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ZalleviaDataControl_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ZalleviaDataControl_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents ZalleviaDataControl_Fill_Panel_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents grpLine As System.Windows.Forms.GroupBox
#End Region

#Region "Properties"
    ''' <summary>
    ''' Created from whatever credentials UserCredential gives at the first read and then kept, so
    ''' credentials assigned later do not reach it. Any failure is published and Nothing is returned
    ''' instead of an exception.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property ObjectRepository() As ZalleviaObjectRepository
        Get
            Try
                If m_oObjRep Is Nothing Then m_oObjRep = New ZalleviaObjectRepository(UserCredential)
                Return m_oObjRep
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gives the entity's record ID when the context holds an entity; otherwise the function's
    ''' implicit Long return value, 0, comes back. Reading FormTemplateContext here creates an empty
    ''' context if there was none.
    ''' </summary>
    <Browsable(False), DefaultValue(-1)> _
    Public ReadOnly Property RecordID() As Long
        Get
            If FormTemplateContext IsNot Nothing Then
                If FormTemplateContext.GE IsNot Nothing Then
                    RecordID = FormTemplateContext.GE.RecordID
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Going through the FormTemplateContext property also creates an empty context when none
    ''' exists, so Nothing here only means no entity has been assigned yet.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property EntityObject() As ZalleviaGenericEntityBase
        Get
            If FormTemplateContext IsNot Nothing AndAlso FormTemplateContext.GE IsNot Nothing Then
                Return FormTemplateContext.GE
            Else
                Return Nothing
            End If
        End Get
    End Property

    <Browsable(True)> _
    Public Property StandAloneEXE() As Boolean
        Get
            Return m_StandAlone
        End Get
        Set(ByVal value As Boolean)
            m_StandAlone = value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the flag, it docks a subtype control at the bottom and a main control at the
    ''' top unless the dock style is already marked as set, then calls ShowHideButtons so the
    ''' buttons follow the new flag.
    ''' </summary>
    <Browsable(True), Category("Zallevia")> _
    Public Property IsSubType() As Boolean Implements IDataControl.IsSubType
        Get
            Return m_bIsSubType
        End Get
        Set(ByVal value As Boolean)
            m_bIsSubType = value
            If Not m_bDockStyleSet Then
                If value Then
                    Me.Dock = DockStyle.Bottom
                Else
                    Me.Dock = DockStyle.Top
                End If
            End If
            ShowHideButtons()
        End Set
    End Property

    ''' <summary>
    ''' Assigning an application builds a new DataAction from its credentials, caches its entities
    ''' database name and passes on any command line set earlier; assigning Nothing drops the
    ''' DataAction but leaves the cached database name.
    ''' </summary>
    Friend Property MyApplication() As ZalleviaApplication Implements IDataControl.MyApplication
        Get
            Return m_oZalleviaApplication
        End Get
        Set(ByVal value As ZalleviaApplication)
            m_oZalleviaApplication = value
            If value IsNot Nothing Then
                m_oDataAction = New DataAction(value.UserCredentials)
                m_sDatabase = m_oZalleviaApplication.UserCredentials.EntitiesDatabase
                ' Covers the case where CommandLine was set before the application; the
                ' CommandLine setter covers the opposite order.
                If CommandLine IsNot Nothing AndAlso CommandLine.Length > 0 Then
                    m_oZalleviaApplication.CommandString = CommandLine
                End If
            Else
                m_oDataAction = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Explicit credentials win, then the current entity's, else Nothing. The field is read
    ''' directly rather than through FormTemplateContext so this getter never creates an empty
    ''' context.
    ''' </summary>
    Friend Property UserCredential() As UserCredentials Implements IDataControl.UserCredential
        Get
            If m_oUserCredential Is Nothing Then
                If m_oFormTemplateContext IsNot Nothing AndAlso m_oFormTemplateContext.GE IsNot Nothing Then
                    Return m_oFormTemplateContext.GE.UserCredentials
                Else
                    Return Nothing
                End If
            Else
                Return m_oUserCredential
            End If
        End Get
        Set(ByVal value As UserCredentials)
            m_oUserCredential = value
        End Set
    End Property

    ''' <summary>
    ''' Each Show* setter stores its flag and at once calls ShowHideButtons, so a change made at run
    ''' time takes effect without reloading the control.
    ''' </summary>
    <Category("Zallevia"), Browsable(True)> _
    Public Property ShowSave() As Boolean
        Get
            Return m_bShowSave
        End Get
        Set(ByVal value As Boolean)
            m_bShowSave = value
            ShowHideButtons()
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property ShowSaveClose() As Boolean
        Get
            Return m_bShowSaveClose
        End Get
        Set(ByVal value As Boolean)
            m_bShowSaveClose = value
            ShowHideButtons()
        End Set
    End Property

    <Category("Zallevia"), Browsable(True)> _
    Public Property ShowSaveNew() As Boolean
        Get
            Return m_bShowSaveNew
        End Get
        Set(ByVal value As Boolean)
            m_bShowSaveNew = value
            ShowHideButtons()
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property ShowFind() As Boolean
        Get
            Return m_bShowFind
        End Get
        Set(ByVal value As Boolean)
            m_bShowFind = value
            ShowHideButtons()
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property ShowPrint() As Boolean
        Get
            Return m_bShowPrint
        End Get
        Set(ByVal value As Boolean)
            m_bShowPrint = value
            ShowHideButtons()
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property ShowClose() As Boolean
        Get
            Return m_bShowClose
        End Get
        Set(ByVal value As Boolean)
            m_bShowClose = value
            ShowHideButtons()
        End Set
    End Property

    ''' <summary>
    ''' A subtype control always reports False here whatever was stored, so the stored value only
    ''' counts while IsSubType is off; the setter still records it.
    ''' </summary>
    <Category("Zallevia"), Browsable(True)> _
    Public Property ShowLine() As Boolean
        Get
            If Not IsSubType Then
                Return m_bShowLine
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            m_bShowLine = value
            ShowHideButtons()
        End Set
    End Property

    ''' <summary>
    ''' Never returns Nothing: an empty context is created on first read and kept, and because the
    ''' field is declared WithEvents, any handlers bound to it follow that instance.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property FormTemplateContext() As ZalleviaFormTemplateContext Implements IDataControl.FormTemplateContext
        Get
            If m_oFormTemplateContext Is Nothing Then m_oFormTemplateContext = New ZalleviaFormTemplateContext()
            Return m_oFormTemplateContext
        End Get
    End Property

    ''' <summary>
    ''' When False, DisplayCloseMessage answers No without showing any dialog.
    ''' </summary>
    <Category("Zallevia"), Browsable(True)> _
    Public Property PromptUser() As Boolean Implements IDataControl.PromptUser
        Get
            Return m_PromptUser
        End Get
        Set(ByVal value As Boolean)
            m_PromptUser = value
        End Set
    End Property

    <Browsable(False)> _
    Private Property Notes() As frmNotes
        Get
            Return m_frmNotes
        End Get
        Set(ByVal value As frmNotes)
            m_frmNotes = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing field (both equal "" in VB string comparison) falls back to the current
    ''' entity's own culture display name, read afresh each time until a value is stored.
    ''' </summary>
    <Browsable(False)> _
    Private ReadOnly Property EntityDisplayNameWCulture() As String
        Get
            If m_EntityDisplayNameWCulture = "" Then
                Return EntityObject.EntityDisplayNameWCulture
            Else
                Return m_EntityDisplayNameWCulture
            End If
        End Get
    End Property

    ''' <summary>
    ''' In design mode the first read logs in, lists every entity and builds a DataSet with one
    ''' table per entity and one string column per field; an entity with fields A and B becomes a
    ''' table named after it with columns A and B. The result is cached in the shared field. At run
    ''' time the getter just returns the last assigned value.
    ''' </summary>
    <Category("Data"), TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design"), RefreshProperties(RefreshProperties.All), Browsable(False)> _
    Public Property DataSource() As Object Implements IDataControl.DataSource
        Get
            If Me.DesignMode Then
                If oDataSource Is Nothing Then
                    Dim oLogin As New ZalleviaLogin()
                    Dim oCredentials As UserCredentials = oLogin.Login()
                    Dim oApp As New ZalleviaApplication(oCredentials)
                    Dim ds As New DataSet()
                    Dim sEntities() As String = oApp.GetEntityList
                    ' A Nothing entity list leaves the DataSet with no tables, and a Nothing field
                    ' list below adds that table with no columns, instead of failing.
                    If sEntities IsNot Nothing Then
                        For Each sEntity As String In sEntities
                            Dim dt As New DataTable(sEntity)
                            Dim sFields() As String = oApp.GetEntityFieldList(sEntity)
                            If sFields IsNot Nothing Then
                                For Each sField As String In sFields
                                    dt.Columns.Add(New DataColumn(sField))
                                Next
                            End If
                            ds.Tables.Add(dt)
                        Next
                    End If
                    oDataSource = ds
                End If
            End If
            Return oDataSource
        End Get
        Set(ByVal value As Object)
            oDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the name; the designer's data member editor offers the members of DataSource,
    ''' which in design mode are the entity table names built there.
    ''' </summary>
    <Browsable(True), Category("Zallevia"), Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor)), DefaultValue("")> _
    Public Property EntityName() As String
        Get
            Return m_sEntityName
        End Get
        Set(ByVal value As String)
            m_sEntityName = value
        End Set
    End Property

    Private Property EntityDisplayName() As String
        Get
            Return m_sEntityDisplayName
        End Get
        Set(ByVal value As String)
            m_sEntityDisplayName = value
        End Set
    End Property

    <Category("Zallevia"), Browsable(False)> _
    Public Property CloseAction() As CloseAction
        Get
            Return m_CloseAction
        End Get
        Set(ByVal value As CloseAction)
            m_CloseAction = value
        End Set
    End Property

    ''' <summary>
    ''' Becomes True when InitializeFormTemplateContext runs.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property IsInitialized() As Boolean Implements IDataControl.IsInitialized
        Get
            Return m_bIsInitialized
        End Get
    End Property

    ''' <summary>
    ''' Nothing is turned into "" only when an application is attached; without one the raw value is
    ''' kept and handed over later by the MyApplication setter, which skips a Nothing or empty
    ''' value.
    ''' </summary>
    <Category("Zallevia"), DefaultValue(""), Browsable(True)> _
    Public Property CommandLine() As String
        Get
            Return m_sCommandLine
        End Get
        Set(ByVal value As String)
            m_sCommandLine = value
            If MyApplication IsNot Nothing Then
                If m_sCommandLine Is Nothing Then m_sCommandLine = ""
                MyApplication.CommandString = m_sCommandLine
            End If
        End Set
    End Property

    <Browsable(False), Category("Zallevia")> _
    Public ReadOnly Property BoundControls() As BoundControlCollection Implements IDataControl.BoundControls
        Get
            Return m_oBoundControls
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' ReadControl runs before the base refresh, so every refresh, including the one Save performs
    ''' after a successful save, goes through it first.
    ''' </summary>
    Public Overrides Sub Refresh()
        ReadControl()
        MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Marks the control initialized before the entity is assigned, so IsInitialized is already
    ''' True while that assignment is processed.
    ''' </summary>
    Private Sub InitializeFormTemplateContext(ByVal Ge As ZalleviaGenericEntityBase)
        m_bIsInitialized = True
        ' Set through the property, so GEChanged attaches the warning handler to the first
        ' entity too; an existing context is reused and keeps its WithEvents handlers.
        FormTemplateContext.GE = Ge
    End Sub

    ''' <summary>
    ''' Save the main part of the form.  This function should not be called by subtype controls - only by the parent Form control.
    ''' </summary>
    Public Overloads Function Save(ByVal RefreshForm As Boolean) As Boolean
        ' The steps run in a fixed order and each can stop the save: a BeforeSave handler setting
        ' its flag, or WriteControl setting its own, ends in False with nothing saved.
        CheckRequiredObjects()

        Dim bCancel As Boolean = False
        RaiseEvent BeforeSave(bCancel)
        If Not bCancel Then
            ' The cursor to restore is read from the parent form, so the control must be hosted on
            ' a form when Save runs.
            Dim oldCursor As Cursor = Me.ParentForm.Cursor
            Cursor.Current = Cursors.WaitCursor
            Dim bWriteCancel As Boolean = False
            Me.WriteControl(bWriteCancel)
            If Not bWriteCancel Then
                ' A False result from the entity save restores the cursor and returns False, so
                ' RefreshDisplay, AfterSave and the alert check only follow a successful save.
                If FormTemplateContext.GE.Save(True) = False Then
                    Cursor.Current = oldCursor
                    Return False
                End If
                If RefreshForm Then
                    Me.Refresh()
                    RaiseEvent RefreshDisplay(IDataControl.RefreshReason.RecordSaved)
                End If
                ' Runs whether or not RefreshForm was set, so the parent caption is updated after
                ' every successful save.
                SetParentCaption()
                Cursor.Current = oldCursor
                ' AfterSave gets Nothing as its argument, and alerts are checked only after its
                ' handlers have returned.
                RaiseEvent AfterSave(Nothing)

                'check for alerts.
                CheckForAlerts(True, True)

                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Save the main part of the form.  This function should not be called by subtype controls - only by the parent Form control.
    ''' </summary>
    Public Overloads Function Save() As Boolean Implements IDataControl.Save
        ' The parameterless form always refreshes the control after saving.
        Return Save(True)
    End Function

    Public Sub DoClose() Implements IDataControl.DoClose
        ' Checks the required objects first, then hands over to the overload taking a Boolean with
        ' False.
        CheckRequiredObjects()
        DoClose(False)
    End Sub

    ''' <summary>
    ''' Wording depends on RecordID: 0 or less counts as a new record and the title wraps the entity
    ''' display name, while a saved record's title joins the display name and its ID, so ID 42 puts
    ''' "42" between the two title resource strings.
    ''' </summary>
    Private Function DisplayCloseMessage() As MsgBoxResult
        Dim sMessage As String
        Dim sTitle As String
        If FormTemplateContext.GE.RecordID <= 0 Then
            sMessage = DataControlResourceString.ResourceManager.GetString("NewRecordLineOne") + vbCrLf + vbCrLf + DataControlResourceString.ResourceManager.GetString("NewRecordLineTwo") + vbCrLf + DataControlResourceString.ResourceManager.GetString("NewRecordLineThree") + vbCrLf + DataControlResourceString.ResourceManager.GetString("NewRecordLineFour")

            sTitle = DataControlResourceString.ResourceManager.GetString("NewRecordTitlePreEnttiyName") + EntityDisplayNameWCulture + DataControlResourceString.ResourceManager.GetString("NewRecordTitlePostEnttiyName")
        Else
            sMessage = DataControlResourceString.ResourceManager.GetString("ExistingRecordLineOne") + vbCrLf + vbCrLf + DataControlResourceString.ResourceManager.GetString("ExistingRecordLineTwo") + vbCrLf + DataControlResourceString.ResourceManager.GetString("ExistingRecordLineThree") + vbCrLf + DataControlResourceString.ResourceManager.GetString("ExistingRecordLineFour")
            sTitle = EntityDisplayNameWCulture + DataControlResourceString.ResourceManager.GetString("ExistingRecordTitlePreRecordID") + FormTemplateContext.GE.RecordID.ToString() + DataControlResourceString.ResourceManager.GetString("ExistingRecordTitlePostRecordID")
        End If

        ' A minimized parent is set back to Normal first; this happens even when PromptUser is
        ' False and no dialog is shown.
        If Me.ParentForm.WindowState = FormWindowState.Minimized Then
            Me.ParentForm.WindowState = FormWindowState.Normal
        End If

        ' now see if the user wants to save the changes
        If PromptUser Then
            ' The dialog offers Yes, No and Cancel.
            Return MsgBox(sMessage, MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, sTitle)
        Else
            ' Without prompting, the result is the same value the dialog returns for its No
            ' button.
            Return MsgBoxResult.No
        End If

    End Function
#End Region

#Region "Events"
    ''' <summary>
    '''  Occurs before any record Delete action
    ''' </summary>
    Public Event BeforeDelete As IDataControl.BeforeDeleteEventHandler Implements IDataControl.BeforeDelete
    ''' <summary>
    '''  Occurs after a record is cloned then re-activated
    ''' </summary>
    Public Event AfterClone As IDataControl.AfterCloneEventHandler Implements IDataControl.AfterClone
    ''' <summary>
    ''' Occurs after the control has been closed
    ''' </summary>
    Public Event AfterClose As IDataControl.AfterCloseEventHandler Implements IDataControl.AfterClose
    ''' <summary>
    ''' Occurs before any record is loaded
    ''' </summary>
    Public Event BeforeLoad As IDataControl.BeforeLoadEventHandler Implements IDataControl.BeforeLoad
    ''' <summary>
    ''' Occurs when the control's content has been successfully loaded 
    ''' </summary>
    Public Event AfterLoad As IDataControl.AfterLoadEventHandler Implements IDataControl.AfterLoad
    ''' <summary>
    ''' Occurs when a new record button is pressed and the new record has been loaded
    ''' </summary>
    Public Event AfterNewRecord As IDataControl.AfterNewRecordEventHandler Implements IDataControl.AfterNewRecord
    ''' <summary>
    ''' occurs after the OK button is pressed and the form has closed
    ''' </summary>
    Public Event AfterOK As IDataControl.AfterOKEventHandler Implements IDataControl.AfterOK
    ''' <summary>
    ''' Occurs after parameters have been applied to the entity object
    ''' </summary>
    Public Event AfterParams As IDataControl.AfterParamsEventHandler Implements IDataControl.AfterParams
    ''' <summary>
    ''' Refreshes the display
    ''' </summary>
    Public Event RefreshDisplay As IDataControl.RefreshDisplayEventHandler Implements IDataControl.RefreshDisplay
    ''' <summary>
    ''' Occurs when the record has been saved
    ''' </summary>
    Public Event AfterSave As IDataControl.AfterSaveEventHandler Implements IDataControl.AfterSave
#End Region

End Class
