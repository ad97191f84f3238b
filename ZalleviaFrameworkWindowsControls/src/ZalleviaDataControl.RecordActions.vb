' Implements the record actions of a data control that binds the controls on its parent form to
' one generic entity record. Config, from credentials and a command line or from an existing
' entity, runs in this order: it registers the bound controls, calls ParseCommandLine to load a
' record or start a new one, sets up security, registers the UNLOAD and DATACONTROL message
' listeners, and marks the control initialized. The shared state is FormTemplateContext.GE, which
' holds the current record, and BoundControls, which holds the bound controls. NewRecord, DoLoad,
' save, delete, clone, print, notes and history all work through that state. HandleDestroyed
' removes the listeners that Config registered.
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.Reporting
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.Utility
Imports Zallevia.Framework.WindowsControls.BoundControls
Imports System.Drawing.Drawing2D
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class ZalleviaDataControl
    Inherits System.Windows.Forms.UserControl
    Implements IDataControl

#Region "Local Variables"


#End Region

    ''' <summary>
    ''' Raises BeforeNewRecord, then takes one of two paths: it reuses an existing entity through
    ''' GE.NewRecord, or, for a classic non-subtype form, loads a fresh entity object. If no entity
    ''' exists even after loading, it shows a message and exits, so no caption, toolbar or After
    ''' events follow.
    ''' </summary>
    Sub NewRecord()
        Dim bCancel As Boolean = False

        ' Handlers may set bCancel, but it is tested only after the parameter string is read and
        ' the template options are loaded, so those two steps run even when the action is
        ' cancelled.
        RaiseEvent BeforeNewRecord(bCancel)

        Dim sParamString As String = ""
        ' Only a PARAMS command carries a parameter string; any other command type leaves it
        ' empty, so SetupParams is skipped below.
        Select Case MyApplication.Command.CommandType
            Case "PARAMS" : sParamString = MyApplication.Command.ParameterString
        End Select
        '// Helper function that decides whether or not templates are relevant for the user
        LoadUserTemplateOptions()

        If bCancel = False Then
            ' An entity already exists, so it is reset in place instead of a new entity object
            ' being loaded.
            If Not FormTemplateContext Is Nothing AndAlso Not FormTemplateContext.GE Is Nothing Then
                'form is template-oriented but any usercontrols are strictly classic
                'do clean up, if necessary
                ClearBoundControls()

                'have template use newrecord
                FormTemplateContext.GE.NewRecord()

                ' Parameters are applied after GE.NewRecord so that the reset does not discard
                ' them, and before any template is applied.
                If sParamString <> "" Then SetupParams(sParamString)
                'If there's already been a template chosen (eg reloading via ellipsis), apply it.
                HandleNewRecordTemplate()

                Refresh()

            Else
                ' A subtype control does nothing in this branch, because its entity is supplied by
                ' Config(Ge, SubType). It still reaches the caption, toolbar and events below.
                If Not IsSubType Then
                    'classic form
                    ClearBoundControls()
                    ' -1 is the same "no record id" value that ParseCommandLine uses as its
                    ' default.
                    LoadEntityObject(-1)
                    'qa 452
                    If Not FormTemplateContext Is Nothing AndAlso Not FormTemplateContext.GE Is Nothing Then
                        ' Field configuration runs before parameters and templates are applied to
                        ' the newly loaded entity.
                        ConfigFields()
                        If sParamString <> "" Then SetupParams(sParamString)
                        HandleNewRecordTemplate()
                        Refresh()
                    Else
                        ' Reached when loading with -1 still left no generic entity. The user is
                        ' told to contact an administrator, and the exit skips every After step.
                        MsgBox(DataControlResourceString.ResourceManager.GetString("ConfigGE") & EntityDisplayNameWCulture & DataControlResourceString.ResourceManager.GetString("ContactSysAdmin"), MsgBoxStyle.OkOnly, _
                                DataControlResourceString.ResourceManager.GetString("DataBrowser") & " - " & EntityDisplayNameWCulture)
                        Exit Sub
                    End If
                End If
            End If
            ' Reached on both the template path and the classic path once a record has been
            ' created.
            SetParentCaption()
            'update toolbar state in case new record doesn't raise an event or change status
            EnableDisableToolBarButtons()
            RaiseEvent RefreshDisplay(IDataControl.RefreshReason.NewRecordLoaded)
            RaiseEvent AfterNewRecord()
        End If
    End Sub

#Region "PRIVATE METHODS & EVENT HANDLERS"

    'Sets various properties based upon the command-line passed in by the main routine
    Private Sub ParseCommandLine(ByVal CommandLine As String, Optional ByVal BypassNewOrLoad As Boolean = False)
        ' -1 means no record. Only OPEN and PRINT replace it, with the command's RecordID.
        Dim id As Long
        ' The caller's cursor is saved here and restored at the end of the normal path.
        Dim oCurrentCursor As Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The raw command line is only stored here. The entity name and command type are read from
        ' MyApplication rather than parsed from this string.
        Me.CommandLine = CommandLine
        Me.EntityName = MyApplication.GetEntityName

        ' With no entity name there is nothing to load, so the method ends before any record or
        ' toolbar work.
        If EntityName.Length = 0 Then Exit Sub

        EntityDisplayName = MyApplication.Entity(EntityName).DisplayName

        ' For example, a blank DisplayName with entity name Account gives the display name
        ' Account.
        If EntityDisplayName.Length = 0 Then EntityDisplayName = EntityName '// Default to EntityName if DisplayName is blank

        Dim sArguement As String = ""
        id = -1
        ' Reset on every call, so a TEMPLATE flag from an earlier Config does not carry over to a
        ' later one.
        m_bLoadTemplate = False         '/* Default to false to clear it out on subsequent calls */
        Select Case MyApplication.Command.CommandType
            Case "OPEN"
                id = MyApplication.Command.RecordID

            ' PRINT prints immediately when an id is given. The same id is then loaded below,
            ' because it is greater than zero.
            Case "PRINT"
                id = MyApplication.Command.RecordID
                If id <> -1 Then
                    MyApplication.PrintEntityRecord(EntityName, id)
                End If

            Case "PARAMS"
                sArguement = MyApplication.Command.ParameterString
            ' Only this case sets the template flag. It marks that the record type should be
            ' loaded through a template.
            Case "TEMPLATE"                                     '/* Indicates that this record type should be loaded via a template */
                m_bLoadTemplate = True
        End Select

        'Conditionally load a record if there's an ID passed in
        If Not BypassNewOrLoad AndAlso Not IsSubType Then

            ' A positive id loads that record. Any id of 0 or below, including the -1 default,
            ' starts a new record instead, so OPEN:0 yields a blank record.
            If id > 0 Then
                DoLoad(id)
                ConfigFields()
            Else
                NewRecord()
                ConfigFields()
            End If
        End If

        ' The toolbar is refreshed even when loading was bypassed, for example by a subtype
        ' Config.
        ShowHideButtons()
        System.Windows.Forms.Cursor.Current = oCurrentCursor
    End Sub

#End Region
#Region "PUBLIC METHODS & PROPERTIES"
    ''' <summary>
    ''' Main setup entry point. The credential is required; the application object is created only
    ''' if none exists yet.
    ''' </summary>
    Sub Config(ByVal UserCredential As UserCredentials, ByVal CommandLine As String)
        If UserCredential Is Nothing Then Throw New ArgumentNullException("UserCredential")
        If MyApplication Is Nothing Then
            MyApplication = New ZalleviaApplication(UserCredential)
        End If
        Me.UserCredential = UserCredential
        Me.CommandLine = CommandLine

        ' Registration happens before ParseCommandLine so that bound controls already point at
        ' this data control when a record is loaded or created.
        RegisterIBoundControls()

        'Set the properties and possibly call the Load method:
        ParseCommandLine(Me.CommandLine)

        ' Security is skipped at design time.
        If Not Me.DesignMode Then
            SetupSecurity()
        End If

        ' Each listener is created only once, so repeated Config calls, such as the reload done by
        ' LoadObject, do not register duplicates. HandleDestroyed clears these fields so a later
        ' Config can register again.
        If m_UnloadMessageObject Is Nothing Then
            m_UnloadMessageObject = New ZalleviaMessage
            m_UnloadMessageObject.AddFilter("UNLOAD")
            MyApplication.GlobalMessageCoordinator.RegisterListener(m_UnloadMessageObject)
        End If

        If Me.m_DataControlMessageObject Is Nothing Then
            m_DataControlMessageObject = New ZalleviaMessage
            m_DataControlMessageObject.AddFilter("DATACONTROL")
            ' The UNLOAD listener goes to the application-wide coordinator, while DATACONTROL
            ' messages come through the form template's own coordinator.
            FormTemplateContext.Coordinator.RegisterListener(m_DataControlMessageObject)
        End If


        ' Set only after loading, security and listener setup have finished.
        m_bIsInitialized = True

        CheckRequiredObjects()
    End Sub
    ''' <summary>
    ''' Composes a command line of the form EntityName|OPEN:ID, for example Name|OPEN:42, and
    ''' delegates to the credential overload.
    ''' </summary>
    Sub Config(ByVal EntityName As String, ByVal UserCredential As UserCredentials, ByVal ID As Long)

        Config(UserCredential, EntityName & "|OPEN:" & ID)
        CheckRequiredObjects()

    End Sub

    ''' <summary>
    ''' Setup for a control driven by an entity that is already loaded, typically a subtype embedded
    ''' in another form.
    ''' </summary>
    Sub Config(ByVal Ge As ZalleviaGenericEntityBase, ByVal SubType As Boolean)
        If Ge Is Nothing Then Throw New ArgumentNullException("GE")
        FormTemplateContext.GE = Ge
        IsSubType = SubType
        ' A subtype's edits run inside a transaction that is started on the supplied entity.
        If IsSubType Then Ge.BeginTransaction()
        If Me.MyApplication Is Nothing Then
            MyApplication = New ZalleviaApplication(UserCredential)
        End If
        UserCredential = UserCredential
        ' The command line is rebuilt from the entity, so ParseCommandLine sees the entity's own
        ' name and record id.
        CommandLine = Ge.EntityName & "|OPEN:" & Ge.RecordID
        RegisterIBoundControls()

        'Set the properties and possibly call the Load method:
        ParseCommandLine(CommandLine, True)

        ' A positive RecordID is treated as an existing record; anything else as a new one.
        If Ge.RecordID > 0 Then
            RaiseEvent AfterLoad()
        Else
            RaiseEvent AfterNewRecord()
        End If

        ConfigFields()

        Refresh()

        If Not Me.DesignMode Then
            SetupSecurity()
        End If

        If m_UnloadMessageObject Is Nothing Then
            m_UnloadMessageObject = New ZalleviaMessage
            m_UnloadMessageObject.AddFilter("UNLOAD")
            MyApplication.GlobalMessageCoordinator.RegisterListener(m_UnloadMessageObject)
        End If

        If Me.m_DataControlMessageObject Is Nothing Then
            m_DataControlMessageObject = New ZalleviaMessage
            m_DataControlMessageObject.AddFilter("DATACONTROL")
            FormTemplateContext.Coordinator.RegisterListener(m_DataControlMessageObject)
        End If

        m_bIsInitialized = True

        CheckRequiredObjects()


        'nothing has been set yet for title, so set it here.
        If Me.Text = vbNullString Then
            Try
                SetParentCaption()
            Catch ex As Exception
                Throw New ZalleviaBoundControlException("There was a problem setting the text for this form.", ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Asks each registered bound control to clear its displayed data. Callers run this before
    ''' resetting or reloading the entity.
    ''' </summary>
    Sub ClearBoundControls()
        CheckRequiredObjects()
        Dim oControl As ZalleviaControlBase
        For Each oControl In BoundControls
            oControl.ClearData()
        Next
    End Sub

#End Region
#Region "IBOUNDCONTROLS LOGIC"

    'Determines all zallevia bound controls on the form
    Private Sub RegisterIBoundControls()
        ' Only the parent form's direct children are visited, so bound controls nested inside
        ' containers are not reached by this loop.
        If Not Me.ParentForm Is Nothing AndAlso Not Me.ParentForm.Controls Is Nothing Then
            Dim oControl As Control
            For Each oControl In Me.ParentForm.Controls
                'If an IBoundControls, then set up values here
                If Not oControl.GetType.GetInterface("IZalleviaControlBase") Is Nothing Then
                    ' A control that already points at another data control keeps that link; only
                    ' unassigned controls are claimed.
                    If CType(oControl, IZalleviaControlBase).DataControl Is Nothing Then
                        CType(oControl, IZalleviaControlBase).DataControl = Me
                    End If
                End If
            Next
        End If
        ' Runs even when there is no parent form.
        BoundControls.LoadDataFields()
    End Sub

    ''' <summary>
    ''' Hands bound controls that point at this instance over to the first other data control on the
    ''' form, or to Nothing if there is none.
    ''' </summary>
    Private Sub UnRegisterIBoundControls()
        If Not Me.ParentForm Is Nothing AndAlso Not Me.ParentForm.Controls Is Nothing Then
            Dim oControl As Control
            Dim oTempDataControl As ZalleviaDataControl
            'Remove self from Ibound controls reference
            oTempDataControl = Nothing
            For Each oControl In Me.ParentForm.Controls
                ' The first other IDataControl found among the form's direct children becomes the
                ' new owner.
                If Not oControl.GetType.GetInterface("IDataControl") Is Nothing AndAlso Not oControl Is Me Then
                    oTempDataControl = oControl
                    Exit For
                End If
            Next

            For Each oControl In Me.ParentForm.Controls
                'If an IBoundControls, then set up values here
                If Not oControl.GetType.GetInterface("IZalleviaControlBase") Is Nothing Then
                    If CType(oControl, IZalleviaControlBase).DataControl Is Me Then
                        CType(oControl, IZalleviaControlBase).DataControl = oTempDataControl
                    End If
                End If
            Next

        End If

    End Sub
#End Region

#Region "PRIVATE METHODS & EVENT HANDLERS"
    ''' <summary>
    ''' Design-time only: the first time a handle is created, it docks a subtype at the bottom and a
    ''' classic control at the top, then records that the dock style was set.
    ''' </summary>
    Private Sub ZalleviaDataControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        If Me.DesignMode Then
            If Not m_bDockStyleSet Then
                If IsSubType Then
                    Me.Dock = System.Windows.Forms.DockStyle.Bottom
                Else
                    Me.Dock = System.Windows.Forms.DockStyle.Top
                End If
                m_bDockStyleSet = True
            End If
            'when the data control is being created, has handle created
            ' has to register IBoundControls, because HandleDestroyed
            ' unregisters
            RegisterIBoundControls()

            ' Runs after registration so the data source is set up with the bound controls already
            ' linked.
            DiscoverDataControl.SetDCDataSource(Me)
        End If
    End Sub
    ''' <summary>
    ''' At design time the bound controls are released first. Both message listeners are
    ''' unregistered and their fields cleared whenever they exist.
    ''' </summary>
    Private Sub ZalleviaDataControl_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        If Me.DesignMode Then
            'Bug 6889 - unregister IBoundControls to prevent crash if new dc is dragged onto the form
            'immediately after deleting a dc
            UnRegisterIBoundControls()
        End If
        If Not m_UnloadMessageObject Is Nothing Then
            MyApplication.GlobalMessageCoordinator.UnRegisterListener(m_UnloadMessageObject)
            m_UnloadMessageObject = Nothing
        End If
        If Not Me.m_DataControlMessageObject Is Nothing Then
            FormTemplateContext.Coordinator.UnRegisterListener(m_DataControlMessageObject)
            m_DataControlMessageObject = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Loads the toolbar state and lays out the buttons. m_bToolbarLoading stays True while this
    ''' runs.
    ''' </summary>
    Private Sub ShowHideButtons()

        m_bToolbarLoading = True

        'qa 742
        LoadToolbarState()

        EnableDisableToolBarButtons()

        grpLine.Visible = m_bShowLine
        ' A classic control shows the toolbar; a subtype hides it and shows OK and Cancel buttons
        ' brought to the front instead.
        If Not IsSubType Then
            tbarMain.Visible = True
            Me.cmdOK.Visible = False
            Me.cmdCancel.Visible = False
        Else
            Me.tbarMain.Visible = False
            Me.cmdOK.Visible = True
            Me.cmdCancel.Visible = True
            Me.cmdOK.BringToFront()
            Me.cmdCancel.BringToFront()
        End If

        ' Calls the layout handler directly so the fixed height is applied right away.
        ZalleviaDataControl_Layout(Nothing, Nothing)

        m_bToolbarLoading = False
    End Sub
#End Region

#Region "PUBLIC METHODS AND PROPERTIES"
    Sub RetrieveDataFromObject()
        CheckRequiredObjects()
        ReadControl()
    End Sub

#Region "READ/WRITE TO CONTROL FUNCTIONS"
    ''' <summary>
    ''' Calls Refresh on the control of each bound component.
    ''' </summary>
    Private Sub ReadControl()
        Dim oTI As IFormComponent
        For Each oTI In Me.BoundControls
            oTI.Control.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Raises TransferingDataToObject, then asks every bound control to push its value into the
    ''' entity.
    ''' </summary>
    Private Sub WriteControl(ByRef Cancel As Boolean)
        Dim bErrorsExist As Boolean
        Dim boundcontrol As IFormComponent

        bErrorsExist = True
        RaiseEvent TransferingDataToObject(Cancel)
        ' bErrorsExist is set to False after the first pass, so the loop body runs at most once,
        ' and not at all if a handler has already set Cancel. A control that sets Cancel does not
        ' stop the remaining controls in that pass.
        Do Until Cancel Or bErrorsExist = False
            'qa 741
            For Each boundcontrol In Me.BoundControls
                boundcontrol.TransferDataToObject(Cancel)
            Next
            bErrorsExist = False

        Loop
    End Sub

#End Region

#Region ""
    ''' <summary>
    ''' Opens the find dialog for the current entity; a positive id means the user picked a record.
    ''' </summary>
    Private Sub DoFind()
        Dim lID As Long
        lID = MyApplication.DisplayEntityFindDialog(FormTemplateContext.GE.EntityName)
        If lID > 0 Then
            'we want okToHide to be performed correctly so that any dirty data
            'is saved/not saved properly AND so that the validate function is called.
            If OKToHide() Then
                ' The flag is raised only around Find, after OKToHide has handled any unsaved
                ' changes.
                m_bInOkToHide = True
                Find(lID)
                'please see comment in Form_Unload
                m_bInOkToHide = False
            End If
        End If
    End Sub

    Private Sub lblNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' BeforeClose is raised before saving, so a cancel from a handler still lets Save run and only
    ''' prevents the form from closing.
    ''' </summary>
    Private Sub DoSaveAndClose()
        Dim bCancel As Boolean

        RaiseEvent BeforeClose(bCancel)
        ' A failed save returns before any close or AfterClose.
        If Not Save(False) Then
            ' Save failed so we just return...
            Exit Sub
        End If
        If bCancel = False Then
            ' UnloadParent closes the parent form; every other close action only hides it.
            Select Case m_CloseAction   'qa 652
                Case CloseAction.UnloadParent
                    Me.ParentForm.Close()
                Case Else
                    Me.ParentForm.Hide()
            End Select
            RaiseEvent AfterClose()
        End If

    End Sub
    ''' <summary>
    ''' Saves, then starts a new record only if the save succeeded.
    ''' </summary>
    Private Sub DoSaveAndNew()
        If Not Save(False) Then
            'Save failed so we just return...
            Exit Sub
        End If
        NewRecord()
    End Sub
    ''' <summary>
    ''' Printing needs both an entity and a saved record, meaning a RecordID above zero.
    ''' </summary>
    Private Sub DoPrint()
        'qa 895
        If FormTemplateContext.GE Is Nothing Then
            Exit Sub
        End If
        Dim lRecordID As Long
        lRecordID = FormTemplateContext.GE.RecordID

        If lRecordID <= 0 Then
            Exit Sub
        End If
        ShowReportWizard()
    End Sub

    ''' <summary>
    ''' Builds a query over the entity's base view, filtered on the primary key equal to RecordID,
    ''' and shows a report wizard that is created by type name through InstanceCreator.
    ''' </summary>
    Private Sub ShowReportWizard()
        Dim wiz As IReportWizard = Nothing
        Dim sql As String

        Try
            Dim oField As FieldAndParamName
            oField = EntityObject.PrimaryKey
            sql = "SELECT * FROM " & m_sDatabase & ".." & m_oZalleviaApplication.GetEntityBaseView(EntityName) & " WHERE " & oField.Field & "=" & RecordID
            wiz = CType(InstanceCreator.CreateInstance("ZalleviaReportWizard", "Zallevia.Framework.BusinessLogic.Reporting.ReportWizardForm"), IReportWizard)
            wiz.Config(m_oZalleviaApplication, -1, -1, sql, FormTemplateContext.GE.EntityID, "", IZalleviaDataAction.DSLCacheSetting.UseCache)
            wiz.ShowDialog(Me)

        Finally
            If Not wiz Is Nothing Then
                CType(wiz, IDisposable).Dispose()
            End If

            'qa 703
            Dim frmChild As System.Windows.Forms.Form
            ' Iterates over a copy of OwnedForms because RemoveOwnedForm changes the collection
            ' during the loop. Each owned form whose type name contains "Crystal" is detached from
            ' the parent and selected.
            For Each frmChild In CType(Me.ParentForm.OwnedForms.Clone(), Array)
                ' !! qa for forms that dont close!
                If frmChild.GetType.Name.IndexOf("Crystal") >= 0 Then

                    Me.ParentForm.RemoveOwnedForm(frmChild)
                    frmChild.Select()
                End If

            Next


        End Try

    End Sub

    ''' <summary>
    ''' Public entry point that checks the required objects, then writes every bound control into
    ''' the entity; Cancel reports a refusal back to the caller.
    ''' </summary>
    Sub TransferDataToObject(ByRef Cancel As Boolean)

        CheckRequiredObjects()
        WriteControl(Cancel)
    End Sub

    ''' <summary>
    ''' When ShowLine is True, draws two lines near the bottom edge: one in the inactive-caption
    ''' color 3 pixels up and one in the window color 1 pixel up. With a height of 28 that means
    ''' rows 25 and 27.
    ''' </summary>
    Private Sub ZalleviaDataControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'qa 581
        If ShowLine Then
            e.Graphics.DrawLine(SystemPens.InactiveCaption, New Point(0, Me.Height - 3), New Point(Me.Width, Me.Height - 3))
            e.Graphics.DrawLine(SystemPens.Window, New Point(0, Me.Height - 1), New Point(Me.Width, Me.Height - 1))
        End If
    End Sub
    'FORM RESIZING
    Private Sub ZalleviaDataControl_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        'enusre that the height is always the correct amount.
        Me.Height = 28
    End Sub
    ''' <summary>
    ''' Asks every bound control to configure itself from the current entity; this also covers
    ''' controls with their own data sources, such as combos.
    ''' </summary>
    Private Sub ConfigFields()
        Dim ocontrol As IZalleviaControlBase
        'qa 1000 newrecord()
        'be sure any non-bound datasource (eg combo) controls are set properly from new information
        '1004 may slow down form setting
        'this gets called from OK_To_Hide().  possible that field needs to be config'd when controls gotfocus is called.
        For Each ocontrol In Me.BoundControls
            ocontrol.BoundControlConfig()
        Next
    End Sub
    ''' <summary>
    ''' A subtype control ignores this call. A positive id raises a cancellable BeforeLoad and then
    ''' loads the record; an id of 0 or below starts a new record instead.
    ''' </summary>
    Sub DoLoad(ByVal RecordID As Long)
        CheckRequiredObjects()
        If Not IsSubType Then
            Dim Cancel As Boolean
            If RecordID > 0 Then
                Cancel = False

                RaiseEvent BeforeLoad(Cancel)
                If Cancel = False Then
                    InnerDoLoad(RecordID)

                    RaiseEvent AfterLoad()
                End If
            Else
                NewRecord()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the entity and then refreshes the display, caption, note indicator and alerts, in that
    ''' order, before raising RefreshDisplay. Derived classes may override it.
    ''' </summary>
    Protected Overridable Sub InnerDoLoad(ByVal RecordID As Long)
        'qa 452
        LoadEntityObject(RecordID)
        If Not (Me.DesignMode OrElse FormTemplateContext.GE Is Nothing) Then
            Me.Refresh()
        End If

        SetParentCaption() 'qa 110
        'just after loading the record, check the count of any notes associated
        ' with the record and display the graphic and ToolTip if necesary 
        CheckRecordNoteCount() 'QA 113
        CheckForAlerts(False, False)

        RaiseEvent RefreshDisplay(IDataControl.RefreshReason.ExistingRecordLoaded)

    End Sub
    ''' <summary>
    ''' Shorthand for a non-forced load.
    ''' </summary>
    Private Sub LoadObject()

        LoadObject(False)

    End Sub
    Private Sub LoadObject(ByVal bReload As Boolean)

        'qa 398
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        'qa 670
        If Not IsSubType Then

            ' A forced reload, or a missing entity, reruns the full Config with a command line
            ' that carries the entity name and no command.
            If EntityName <> "" AndAlso (bReload Or m_oFormTemplateContext.GE Is Nothing) Then

                Config(Me.UserCredential, EntityName & "|")

            Else
                If Not m_oFormTemplateContext Is Nothing Then
                    ' Otherwise the current record is simply reloaded by its id.
                    DoLoad(m_oFormTemplateContext.GE.RecordID)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Linear search of the list. It returns False when the list is empty or no entry matches.
    ''' </summary>
    Private Function RecordInList(ByVal lListID As Long, ByVal arLists As ArrayList) As Boolean
        Dim i As Integer
        For i = 0 To arLists.Count - 1
            If lListID = arLists(i) Then
                Return True
            End If
        Next
    End Function
    ''' <summary>
    ''' Runs a stored procedure with the current RecordID appended to the SQL text. The first column
    ''' of each row is appended to the caller's list as a Long.
    ''' </summary>
    Private Sub PopulateListArray(ByVal arLists As ArrayList)
        Dim oRs As DataTable
        Dim sSql As String
        Dim oDA As DataAction

        oDA = New DataAction(Me.UserCredential)
        sSql = UserCredential.EntitiesDatabase & ".dbo.spGetListIDsFromListDetail " & FormTemplateContext.GE.RecordID
        oRs = oDA.GetDataTableParametrized(sSql, CommandType.Text, Nothing)

        If oRs Is Nothing = False Then
            If oRs.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To oRs.Rows.Count - 1
                    arLists.Add(CLng(oRs.Rows(i).Item(0)))
                Next i
            End If
            oRs.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Cloning applies only to an unsaved record: the user picks an existing record whose data is
    ''' copied into the current entity.
    ''' </summary>
    Private Sub DoClone()
        Dim lID As Long
        If (FormTemplateContext.GE.RecordID <= 0) Then

            lID = MyApplication.DisplayEntityFindDialog(EntityName)
            If lID > 0 Then

                Try
                    FormTemplateContext.GE.Clone(MyApplication.GetEntityObject(EntityName, lID))
                Catch ex As Exception
                    MsgBox(DataControlResourceString.ResourceManager.GetString("CloneFailed") & lID, MsgBoxStyle.Critical, DataControlResourceString.ResourceManager.GetString("DataBrowser"))

                    Exit Sub
                End Try
                Me.Refresh()
                RaiseEvent AfterClone()

            End If
        End If
    End Sub

    '************************************************************
    ' Procedure Name: DoDeleteRecord
    '
    ' Purpose: Deletes the current record
    '
    Private Sub DoDeleteRecord()
        Dim bCancel As Boolean
        Dim iDialogAnswer As MsgBoxResult
        Dim hCursor As Cursor
        Dim bAllowDelete As Boolean

        ' Unsaved records, with a RecordID of 0 or below, cannot be deleted.
        If FormTemplateContext.GE.RecordID <= 0 Then
            Exit Sub
        End If

        Dim sMsg As String = Nothing
        Dim oComps As EntityDependenciesBase

        bAllowDelete = True
        ' Handlers can cancel the delete outright, or set bAllowDelete to False. Clearing
        ' bAllowDelete skips the confirmation prompt and treats the answer as Yes, so the delete
        ' goes ahead.
        RaiseEvent BeforeDelete(bCancel, bAllowDelete)
        If bCancel = True Then
            Exit Sub
        End If
        If bAllowDelete = True Then
            iDialogAnswer = MsgBox(DataControlResourceString.ResourceManager.GetString("DeleteCheck"), MsgBoxStyle.YesNo, String.Format(DataControlResourceString.ResourceManager.GetString("DeleteCheckCaption"), EntityDisplayName))
        Else
            iDialogAnswer = MsgBoxResult.Yes
        End If

        'qa 987
        If iDialogAnswer = MsgBoxResult.Yes Then
            hCursor = Me.ParentForm.Cursor
            Try
                Cursor.Current = Cursors.WaitCursor

                ' On a refused delete, the entity's dependencies are looked up. If there are any,
                ' the user may view them; otherwise the failure message includes the text returned
                ' in sMsg.
                If Not m_oZalleviaApplication.DeleteEntityRecord(m_sEntityName, FormTemplateContext.GE.RecordID, sMsg) Then

                    'if dependencies keep us from deleting this guy, then handle it now.
                    'pull in all records that are dependent on us.
                    oComps = MyApplication.GetEntityDependencies(EntityName, FormTemplateContext.GE.RecordID)
                    If Not oComps Is Nothing AndAlso oComps.Count > 0 Then
                        'it appears we have dependencies on this component; ask the user if they would
                        'like to see the dependencies

                        If MsgBox(String.Format(DataControlResourceString.ResourceManager.GetString("DeleteFailedWithDependencies"), EntityDisplayName, FormTemplateContext.GE.RecordID.ToString), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, DataControlResourceString.ResourceManager.GetString("DeleteFailedCaption")) = MsgBoxResult.Yes Then
                            m_oZalleviaApplication.ShowEntityDependencies(oComps)
                        End If
                    Else
                        MsgBox(String.Format(DataControlResourceString.ResourceManager.GetString("DeleteFailed"), EntityDisplayName, FormTemplateContext.GE.RecordID.ToString, sMsg), MsgBoxStyle.Question, DataControlResourceString.ResourceManager.GetString("DeleteFailedCaption"))

                    End If
                Else
                    ' After a successful delete the control moves to a blank new record.
                    NewRecord()
                End If

            Catch ex As Exception
                ' Exceptions are published rather than rethrown, and the previous cursor is
                ' restored either way.
                ExceptionManager.Publish(ex)
            Finally
                Cursor.Current = hCursor
            End Try
        End If


    End Sub

    'Executes when the user presses the notes toolbar button
    Private Sub DoNotes()
        ' Shows the notes dialog for the current record. Its view is removed from BoundControls
        ' once the dialog closes, and then the note indicator is refreshed.
        Notes = New frmNotes
        Notes.Config(Me, FormTemplateContext.GE.EntityID, EntityName, FormTemplateContext.GE.RecordID)
        Notes.ShowDialog()
        BoundControls.Remove(Notes.ntView)
        Notes.Dispose()
        CheckRecordNoteCount()
    End Sub

    'QA 385: Temporary inclusion of DoRecordHistory routine until code moved to business layer
    Private Sub DoRecordHistory()
        Dim hCursor As Cursor

        ' An unsaved record only gets an informational message. When ShowRecordHistory returns
        ' True, the record is reloaded so that changes made in the history window show up.
        hCursor = Me.ParentForm.Cursor
        If FormTemplateContext.GE Is Nothing Then
            Exit Sub
        End If
        If (FormTemplateContext.GE.RecordID <= 0) Then
            MsgBox(DataControlResourceString.ResourceManager.GetString("RecordHistoryAfterSave"), MsgBoxStyle.Information, DataControlResourceString.ResourceManager.GetString("DataBrowser"))
        Else
            'user must have clicked cancel if the function returns false
            If MyApplication.ShowRecordHistory(EntityName, FormTemplateContext.GE.RecordID) Then
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                'QA Bug#609.
                'Document history was not getting refresh on Data Browser after doing
                'uncheck out in document history.
                'So we need to call doLoad
                DoLoad(FormTemplateContext.GE.RecordID)
                Cursor.Current = hCursor
            End If
        End If
    End Sub

    'Executes when the user presses the record history toolbar button
    Private Sub DoRecordHistoryButton()
        ' Handlers of BeforeRecordHistory can cancel before the history window opens.
        Dim bCancel As Boolean
        RaiseEvent BeforeRecordHistory(bCancel)
        If bCancel = False Then
            DoRecordHistory()
        End If
    End Sub

#End Region


#End Region

End Class
