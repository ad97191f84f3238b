' Routes user commands on a record-editing user control to the operations on the current entity,
' FormTemplateContext.GE. Commands arrive as toolbar tool clicks, Ctrl+Shift shortcuts, OK/Cancel
' button clicks and text messages from the global message coordinator. Most operations first call
' TransferDataToObject so the entity holds what is on screen before its dirty state, change string
' or validation is read. Sub-type editing runs inside a transaction: OK commits it after
' validation and Cancel rolls it back. New records can start from a record template, picked in a
' dialog or taken from a default template ID loaded from the user's stored preferences. List
' membership and note counts go through stored procedures run by DataAction.
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.LoginServices
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors
Imports System.ComponentModel
Imports Zallevia.Framework.WindowsControls.BoundControls

Partial Public Class ZalleviaDataControl
    Inherits System.Windows.Forms.UserControl
    Implements IDataControl

#Region " Member Variables "
#End Region

#Region " Methods "


#Region " Toolbar / Menu Interaction"
    ''' <summary>
    ''' Reloads the current record by its RecordID, dropping unsaved edits. The user is asked to
    ''' confirm only when the entity returns a change string; when RecordChangeString is Nothing the
    ''' reload happens without a prompt.
    ''' </summary>
    Private Sub DoRevertToSaved()

        ' The parent form's cursor is kept so Cursor.Current can be restored after each wait
        ' period; ParentForm must not be Nothing here.
        Dim holdCursor As Cursor = Me.ParentForm.Cursor
        Dim cancel As Boolean
        Dim sMsg As String

        Cursor.Current = Cursors.WaitCursor

        cancel = False

        ' do this to *really* flag the changed column in the UI
        Me.TransferDataToObject(cancel)
        Cursor.Current = holdCursor

        ' The change string is read after the transfer above, so it also lists edits that were
        ' still only in the controls.
        If Not Me.FormTemplateContext.GE.RecordChangeString Is Nothing Then
            ' The prompt is built from the revert question, a changes heading and the change list,
            ' with blank lines between them.
            sMsg = DataControlResourceString.ResourceManager.GetString("RevertRecordQuestion") & ControlChars.NewLine & ControlChars.NewLine & _
                   DataControlResourceString.ResourceManager.GetString("RevertRecordChanges") & ControlChars.NewLine & ControlChars.NewLine & Me.FormTemplateContext.GE.RecordChangeString
            If ZalleviaMessageBox.ShowMsgBox(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, DataControlResourceString.ResourceManager.GetString("DataBrowser")) = MsgBoxResult.Yes Then
                Cursor.Current = Cursors.WaitCursor
                ' Answering No skips the reload, so the edits stay in the entity and on screen.
                Me.DoLoad(Me.FormTemplateContext.GE.RecordID)
                Cursor.Current = holdCursor
            End If
        Else
            Cursor.Current = Cursors.WaitCursor
            Me.DoLoad(Me.FormTemplateContext.GE.RecordID)
            Cursor.Current = holdCursor
        End If

    End Sub

    Public Overloads Sub LoadSubType(ByVal oSubType As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase) Implements IDataControl.LoadSubType
        Me.Config(oSubType, True)
    End Sub

    ''' <summary>
    ''' Cancel path for sub-type editing. The rollback and AfterCancel run only while cancel is
    ''' still False after BeforeCancel is raised.
    ''' </summary>
    Private Sub DoSubTypeSaveCancel()

        Dim cancel As Boolean

        RaiseEvent BeforeCancel(cancel)
        If Not cancel Then
            Me.FormTemplateContext.GE.RollbackTransaction()
            RaiseEvent AfterCancel()
        End If

    End Sub
    ''' <summary>
    ''' Save path for sub-type editing, with three gates in order: BeforeOK, then
    ''' TransferDataToObject, then the entity's Validate. The transaction is committed and AfterOK
    ''' raised only when all three pass. If validation fails, LastUserError and LastError are shown
    ''' and the transaction is neither committed nor rolled back, so the user can correct the data
    ''' and press OK again.
    ''' </summary>
    Private Sub DoSubTypeSave()

        Dim cancel As Boolean
        Dim editContext As ZalleviaGenericEntityBase

        RaiseEvent BeforeOK(cancel)
        If Not cancel Then
            With Me
                ' editContext is only a local alias for the entity; setting it to Nothing
                ' afterwards releases the local reference and nothing else.
                editContext = Me.FormTemplateContext.GE
                .TransferDataToObject(cancel)
                If Not cancel Then
                    If editContext.Validate Then
                        Me.FormTemplateContext.GE.CommitTransaction()
                        RaiseEvent AfterOK()
                    Else
                        ZalleviaMessageBox.Show(editContext.LastUserError, editContext.LastError, Me.ParentForm.Text)
                    End If
                End If
            End With
            editContext = Nothing
        End If

    End Sub
    ''' <summary>
    ''' The OK and Cancel buttons lead to the sub-type commit and rollback paths.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DoSubTypeSave()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DoSubTypeSaveCancel()
    End Sub

    ''' <summary>
    ''' The dependency view needs a loaded entity with a RecordID above zero; otherwise the command
    ''' does nothing and shows no message.
    ''' </summary>
    Private Sub DoShowDependencies()
        If Not Me.FormTemplateContext.GE Is Nothing Then
            If Me.FormTemplateContext.GE.RecordID > 0 Then
                Me.MyApplication.ShowEntityDependencies(Me.EntityName, Me.FormTemplateContext.GE.RecordID)
            End If
        End If
    End Sub
    ''' <summary>
    ''' BeforeShowChanges can cancel the display or supply extra change text. The entity's change
    ''' string, with Nothing treated as empty, is joined to the extra text by a newline. For
    ''' example, "Name changed" plus "Address added" gives two lines, while an empty entity string
    ''' plus "Address added" gives only that text with no leading newline. When both are empty, a
    ''' no-changes message is shown.
    ''' </summary>
    Private Sub ShowChangesSinceLastSaved()

        Dim cancel As Boolean = False
        Dim sAdditionalChanges As String = ""

        RaiseEvent BeforeShowChanges(cancel, sAdditionalChanges)
        If cancel Then
            Exit Sub
        End If

        Dim sChanges As String
        ' The same cancel flag is reused here, so a veto during the transfer suppresses any
        ' message.
        TransferDataToObject(cancel)
        If Not cancel Then
            If Not Me.FormTemplateContext.GE Is Nothing Then
                sChanges = Me.FormTemplateContext.GE.RecordChangeString()
                If sChanges Is Nothing Then sChanges = ""

                ' Specific Logic for Browser...show additional changes to record as well
                If Not sAdditionalChanges Is Nothing AndAlso sAdditionalChanges.Length > 0 Then
                    If sChanges.Length > 0 Then sChanges = sChanges & Environment.NewLine
                    sChanges = sChanges & sAdditionalChanges
                End If
                If sChanges.Length = 0 Then
                    ZalleviaMessageBox.ShowMsgBox(DataControlResourceString.ResourceManager.GetString("MenuShowChangeNoChange"), MsgBoxStyle.Information, Me.ParentForm.Text)
                Else
                    ZalleviaMessageBox.ShowMsgBox(DataControlResourceString.ResourceManager.GetString("MenuShowChangeChanges") & ControlChars.NewLine & _
                           ControlChars.NewLine & sChanges, MsgBoxStyle.Information, Me.ParentForm.Text)
                End If
            End If
        End If

    End Sub
#End Region
#Region "Open Alerts Window"

    ''' <summary>
    ''' Handles the application-wide unload broadcast, acting only on filter UNLOAD with message
    ''' GLOBAL_UNLOAD. Only a level-0 entity that is dirty after the transfer causes a Yes/No/Cancel
    ''' prompt; every other case closes the form at once.
    ''' </summary>
    Private Sub m_UnloadMessageObject_MessageReceived(ByVal Filter As String, ByVal Message As String) Handles m_UnloadMessageObject.MessageReceived

        '// Respond to unload requests only if the control's parent form is visible.
        '// This is important because otherwise, each of the other, open forms
        '// would respond and may ask the user if s/he wants to save changes -- a very
        '// bad thing. This way, only the visible form --- the one with focus at the time --- responds.
        If Not Me.ParentForm Is Nothing Then
            If Me.ParentForm.Visible Then
                ' UCase makes both comparisons case-insensitive, so "unload" and "Global_Unload"
                ' also match.
                If UCase(Filter) = "UNLOAD" And UCase(Message) = "GLOBAL_UNLOAD" Then
                    ' Sub-type controls (SubTypeLevel not 0) and controls without an entity close
                    ' without asking about saving.
                    If Not Me.FormTemplateContext.GE Is Nothing AndAlso Me.FormTemplateContext.GE.SubTypeLevel = 0 Then
                        Dim bCancel As Boolean
                        Dim Ret As MsgBoxResult
                        ' The transfer must come before IsDirty, or edits still held in the
                        ' controls would not count as changes.
                        Me.TransferDataToObject(bCancel)
                        If Me.FormTemplateContext.GE.IsDirty Then
                            Ret = Me.DisplayCloseMessage()
                            ' Yes saves and closes, No closes without saving, and any other answer
                            ' is treated as Cancel. Both Cancel and a failed save leave
                            ' STOP_UNLOAD in effect and keep the form open, because START_UNLOAD
                            ' is sent only after a successful save.
                            If Ret = MsgBoxResult.Yes Then
                                ' disable unload messages during save
                                Me.MyApplication.GlobalMessageCoordinator.SendMessage(Me.m_UnloadMessageObject, "ROOT", "STOP_UNLOAD")
                                If Me.Save Then
                                    Me.DoClose(False)
                                    'Reset unload flags that were being reset by the save operation  
                                    Me.MyApplication.GlobalMessageCoordinator.SendMessage(Me.m_UnloadMessageObject, "ROOT", "START_UNLOAD")
                                End If
                            ElseIf Ret = MsgBoxResult.No Then
                                '// Close, discarding changes
                                Me.DoClose(False)
                            Else
                                '// MsgBoxResult.Cancel processing
                                Me.MyApplication.GlobalMessageCoordinator.SendMessage(Me.m_UnloadMessageObject, "ROOT", "STOP_UNLOAD")
                            End If
                        Else
                            ' A record with no changes closes without a prompt.
                            Me.DoClose(False)
                        End If
                    Else
                        Me.DoClose(False)
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#End Region

#Region " Message Handler for Data Control Message Relay "

    ''' <summary>
    ''' Maps text commands sent under the DATACONTROL filter to the same operations as the toolbar.
    ''' Matching is case-insensitive and unknown messages are ignored. The message names differ from
    ''' the toolbar keys, for example "SAVE&amp;CLOSE" here and "SAVE_AND_CLOSE" on the toolbar.
    ''' </summary>
    Private Sub m_DataControlMessageObject_MessageReceived(ByVal Filter As String, ByVal Message As String) Handles m_DataControlMessageObject.MessageReceived
        If UCase(Filter) = "DATACONTROL" Then
            Select Case UCase(Message)
                Case "SAVE"
                    Me.Save()
                Case "SAVE&CLOSE"
                    Me.DoSaveAndClose()
                Case "SAVE&NEW"
                    Me.DoSaveAndNew()
                Case "DELETE"
                    Me.DoDeleteRecord()
                Case "CLOSE"
                    Me.DoClose(True)
                Case "FIND"
                    Me.DoFind()
                Case "CLONE"
                    Me.DoClone()
                Case "RECORDHISTORY"
                    Me.DoRecordHistoryButton()
                Case "PRINT"
                    Me.DoPrint()
                ' Lets another component push the screen values into the entity on request; the
                ' cancel result is not acted on.
                Case "TRANSFERDATATOOBJECT"
                    Dim bCancel As Boolean
                    Me.TransferDataToObject(bCancel)
            End Select
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The record's current list memberships are first collected into SMList, which also goes to
    ''' the selection dialog. For each selected list not already in SMList, one EXEC statement is
    ''' added, and the whole batch then runs in a single ExecuteNonQuery call. Nothing runs if the
    ''' dialog returns False.
    ''' </summary>
    Private Sub AddToList()
        Dim SMList As ArrayList
        SMList = New ArrayList
        Me.PopulateListArray(SMList)

        Dim oSelMultLists As SelMultLists
        oSelMultLists = New SelMultLists(Me.m_oZalleviaApplication.UserCredentials)

        If oSelMultLists.SelectMultipleLists(Me.EntityName, SMList, "", -1, -1, True, True, True) = True Then

            ' An entity can name its own add-to-list procedure in its metadata; a blank or
            ' whitespace-only name falls back to spCreateListDetail.
            Dim sSP As String = m_oZalleviaApplication.entity(EntityName).spAddToList
            If Trim(sSP) = "" Then sSP = "spCreateListDetail"

            ' {0} is filled with each list ID by String.Format below. Single quotes in RecordName
            ' are doubled, so O'Neil is written as O''Neil inside the literal. Each statement ends
            ' with a newline so the statements form one batch.
            Dim sTemplateStatement As String = "EXEC " & Me.UserCredential.EntitiesDatabase _
                                    & ".dbo." & sSP _
                                    & " @ListID={0},@EntityID=" & Me.FormTemplateContext.GE.EntityID.ToString() & _
                                    ",@RecordID = " & Me.FormTemplateContext.GE.RecordID & _
                                    ",@RecordName='" & Replace(Me.FormTemplateContext.GE.RecordName, "'", "''") & "'" & _
                                    ControlChars.NewLine

            Dim sb As New System.Text.StringBuilder
            Dim item As Integer
            For item = 0 To oSelMultLists.SelectedList.Count - 1
                ' Lists that already hold the record are skipped. For example, if lists 5 and 9
                ' are selected and the record is already in list 5, only the @ListID=9 statement
                ' is generated.
                If RecordInList(oSelMultLists.SelectedList(item), SMList) = False Then
                    sb.Append(String.Format(sTemplateStatement, CType(oSelMultLists.SelectedList(item), String)))
                End If
            Next

            Dim da As New DataAction(Me.UserCredential)
            Dim sSQLString As String
            sSQLString = sb.ToString()
            ' An empty batch means every chosen list already held the record, and in that case no
            ' message at all is shown.
            If sSQLString.Length > 0 Then
                Try
                    da.ExecuteNonQuery(sSQLString)
                Catch ex As System.Exception
                    MsgBox("There were problems adding the record to the list.  Please check the error log for details.", MsgBoxStyle.Information, "Add To Lists")
                    Exit Sub
                End Try
                MsgBox(Me.EntityDisplayNameWCulture & " Record " & Me.FormTemplateContext.GE.RecordID & " was successfully added to the lists.", MsgBoxStyle.Information, "Add To Lists")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs spGetNoteCountByRecord for the current RecordID and EntityID and returns the scalar
    ''' result. It returns -1 both when the result is Nothing and when the call throws; a thrown
    ''' exception is published first.
    ''' </summary>
    Public Function RecordNoteCount() As Long
        Dim da As New DataAction(Me.UserCredential)
        Dim sSQLString As String
        sSQLString = Me.UserCredential.EntitiesDatabase & ".dbo.spGetNoteCountByRecord @RecordID=" & Me.FormTemplateContext.GE.RecordID & ", @EntityID=" & Me.FormTemplateContext.GE.EntityID
        Dim Ret As Object
        Try
            Ret = da.ExecuteScalar(sSQLString)
            If Not Ret Is Nothing Then
                RecordNoteCount = Ret
            Else
                RecordNoteCount = -1
            End If
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            RecordNoteCount = -1
        End Try

    End Function

    ''' <summary>
    ''' Sets the NOTES tool tooltip from the note count: a count above 1 is shown in the text,
    ''' exactly 1 uses the singular wording, and 0 or the -1 error value use the no-notes wording.
    ''' m_bToolbarLoading is held True only while the tooltip is changed.
    ''' </summary>
    Private Sub CheckRecordNoteCount()
        Dim l As Long
        l = Me.RecordNoteCount
        m_bToolbarLoading = True
        If l > 0 Then
            If l > 1 Then
                tbarMain.Tools.Item("NOTES").SharedProps.ToolTipText = "There are " & l & " notes attached to this record, click on this icon to view the notes."
            Else
                tbarMain.Tools.Item("NOTES").SharedProps.ToolTipText = "There is 1 note attached to this record, click on this icon to view the note."
            End If
        Else
            tbarMain.Tools.Item("NOTES").SharedProps.ToolTipText = "There are no notes attached to this record, click this button to add notes to this record."
        End If
        m_bToolbarLoading = False
    End Sub

    Private Sub tbarMain_ToolKeyDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolKeyEventArgs) Handles tbarMain.ToolKeyDown
        Me.DoKeyDown(e.Control, e.Shift, e.KeyCode)
    End Sub

    ''' <summary>
    ''' Shared by the toolbar and the control's own KeyDown. Ctrl+Shift+F opens Find and
    ''' Ctrl+Shift+H opens record history. Because comparison binds tighter than And, each test
    ''' reads as Shift And (KeyCode = key).
    ''' </summary>
    Private Sub DoKeyDown(ByVal Control As Boolean, ByVal Shift As Boolean, ByVal KeyCode As System.Windows.Forms.Keys)
        If Control Then
            If Shift And KeyCode = Keys.F Then
                Me.DoFind()
            End If
            If Shift And KeyCode = Keys.H Then
                Me.DoRecordHistoryButton()
            End If
        End If

    End Sub
    Private Sub ZalleviaDataControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Me.DoKeyDown(e.Control, e.Shift, e.KeyCode)
    End Sub

    ''' <summary>
    ''' At run time in a standalone executable, the login dialog runs only when no credentials were
    ''' passed in and there is no entity context. The resulting credentials create the application
    ''' object. Config then runs with the credentials and command line whether or not a login
    ''' happened. The parent form is stored when there is one.
    ''' </summary>
    Private Sub ZalleviaDataControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Login As ZalleviaLogin
        If Not Me.DesignMode AndAlso Me.StandAloneEXE Then
            If m_oUserCredential Is Nothing Then
                ' If no data has been passed in, assume we must log in
                If m_oFormTemplateContext Is Nothing OrElse m_oFormTemplateContext.GE Is Nothing Then
                    Login = New ZalleviaLogin
                    m_oUserCredential = Login.Login
                    Me.MyApplication = New ZalleviaApplication(m_oUserCredential)
                End If
            End If
            Me.Config(m_oUserCredential, CommandLine)
        End If
        If Not Me.ParentForm Is Nothing Then
            m_ParentForm = Me.ParentForm
        End If
    End Sub

    Private Sub DoNewFromTemplate()

        ' call newrecord in the GE object immed so we don't get a previous record back to use as a template
        Me.FormTemplateContext.GE.NewRecord()
        ' Refresh and AfterNewRecord happen only when the template step succeeds; if it fails, the
        ' entity has already been reset by NewRecord but the screen is not refreshed.
        If Me.InnerNewFromTemplate() Then
            Me.Refresh()
            RaiseEvent AfterNewRecord()
        End If

    End Sub


    ''' <summary>
    ''' Pushes the screen values into the entity before the template save dialog reads EntityObject.
    ''' The last argument True lets the dialog set template properties.
    ''' </summary>
    Private Sub DoSaveAsTemplate()
        Dim d As Zallevia.Framework.RecordTemplate.ITemplateDialog
        d = New Zallevia.Framework.RecordTemplate.TemplateDialog

        Dim RecordID As Long
        Me.TransferDataToObject(False)
        d.Config(Me.MyApplication)
        ' pass true to allow template properties to be set
        If Not d.DisplaySaveDialog(Me.m_oZalleviaApplication.GetEntityID(Me.m_sEntityName), Me.EntityObject, RecordID, True) Then
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the user confirms the dialog and either the chosen template (ID above 0)
    ''' loads, or no template is chosen and a blank record is created. If the dialog is dismissed,
    ''' bRet keeps its default False.
    ''' </summary>
    Private Function InnerNewFromTemplate() As Boolean
        Dim bRet As Boolean
        Dim d As Zallevia.Framework.RecordTemplate.ITemplateDialog
        d = New Zallevia.Framework.RecordTemplate.TemplateDialog
        Dim TemplateID As Long
        d.Config(Me.MyApplication)
        If d.DisplayDialog(m_oZalleviaApplication.GetEntityID(Me.EntityName), TemplateID, True, "", "") Then
            If TemplateID > 0 Then
                bRet = DoLoadTemplate(TemplateID)
            Else
                m_oFormTemplateContext.GE.NewRecord()
                bRet = True
            End If
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Decides how a new record starts. If either template flag is set, the dialog path runs, with
    ''' the default arrow cursor while the dialog is open. Otherwise a default template ID above 0
    ''' is loaded silently. Otherwise the result is False. For example, with both flags False and a
    ''' default ID of 42, DoLoadTemplate(42) runs.
    ''' </summary>
    Private Function HandleNewRecordTemplate() As Boolean
        Dim bRet As Boolean
        Dim OrigCursor As System.Windows.Forms.Cursor

        If m_bLoadTemplate Or m_bShowTemplateDialog Then
            OrigCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            bRet = Me.InnerNewFromTemplate()
            System.Windows.Forms.Cursor.Current = OrigCursor
        ElseIf Me.m_lDefaultRecordTemplateID > 0 Then
            bRet = DoLoadTemplate(Me.m_lDefaultRecordTemplateID)
        End If

        Return bRet

    End Function

    ''' <summary>
    ''' Returns LoadTemplate's result after the template values are loaded into EntityObject.
    ''' </summary>
    Private Function DoLoadTemplate(ByVal lTemplateID As Long) As Boolean
        Dim bRet As Boolean
        Dim t As New Zallevia.Framework.RecordTemplate.TemplateObject
        t.Config(Me.MyApplication)
        bRet = t.LoadTemplate(lTemplateID, Me.EntityObject)
        Return bRet
    End Function
    ''' <summary>
    ''' Reads the user's template preferences for this entity through the cache and sets
    ''' m_bShowTemplateDialog and m_lDefaultRecordTemplateID, which HandleNewRecordTemplate uses.
    ''' Only the first row is read. With no rows, both fields keep their earlier values and True is
    ''' still returned. Exceptions are thrown again to the caller, and the table is disposed in
    ''' Finally.
    ''' </summary>
    Private Function LoadUserTemplateOptions() As Boolean
        Dim da As New Zallevia.Framework.DataServices.DataAction(Me.UserCredential)
        Dim dt As DataTable

        Dim sSQL As String
        Dim sDB As String
        sDB = Me.MyApplication.GetEntityBaseDatabase("Entities")
        sSQL = sDB & ".dbo.spGetUserEntityRecordTemplatePreferences @EntityID=" & Me.m_oZalleviaApplication.GetEntityID(Me.m_sEntityName)
        Try
            dt = da.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)
            If dt.Rows.Count > 0 Then

                ' Concatenating with "" turns a DBNull scope into an empty string before Trim. The
                ' dialog is then shown when ShowTemplateOnNew is true and the scope is exactly
                ' "Global", or when ShowTemplateOnNewEntity is also true and the scope is exactly
                ' "Service"; any other scope hides it.
                Dim sScope As String = Trim("" & dt.Rows(0)("ShowTemplateScope"))
                ' load "show" option
                If CType(dt.Rows(0)("ShowTemplateOnNew"), Boolean) Then
                    ' uses show setting, so do additional checking
                    If sScope = "Global" Then
                        Me.m_bShowTemplateDialog = True
                    ElseIf CType(dt.Rows(0)("ShowTemplateOnNewEntity"), Boolean) AndAlso sScope = "Service" Then
                        Me.m_bShowTemplateDialog = True
                    Else
                        Me.m_bShowTemplateDialog = False
                    End If
                Else
                    Me.m_bShowTemplateDialog = False
                End If
                ' Val on the text gives 0 for a null or non-numeric value, which stores -1 for no
                ' default template. For example, 17 is stored as 17, while DBNull becomes "" and
                ' then 0, which stores -1.
                If Val("" & dt.Rows(0)("DefaultTemplateID")) > 0 Then
                    Me.m_lDefaultRecordTemplateID = dt.Rows(0)("DefaultTemplateID")
                Else
                    Me.m_lDefaultRecordTemplateID = -1
                End If
            End If
            Return True
        Catch ex As Exception
            Throw ex
        Finally
            ' dt is still Nothing when GetDataTable itself threw, so it is checked before Dispose.
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Tool keys are upper-cased, so matching ignores case, and unknown keys are ignored. After
    ''' Save, Find, Save and New, New from Template, Clone and Delete, EnableDisableToolBarButtons
    ''' runs again so the buttons match the record's new state.
    ''' </summary>
    Private Sub tbarMain_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles tbarMain.ToolClick
        Dim s As String
        s = e.Tool.Key.ToUpper
        If s = "SAVE" Then
            Me.Save()
            Me.EnableDisableToolBarButtons()
        ElseIf s = "SAVE_AND_CLOSE" Then
            Me.DoSaveAndClose()
        ElseIf s = "SAVE_AS_PENDING" Then
            Me.DoSaveAsPending()
        ElseIf s = "PRINT" Then
            Me.DoPrint()
        ElseIf s = "FIND" Then
            Me.DoFind()
            Me.EnableDisableToolBarButtons()
        ElseIf s = "CLOSE" Then
            Me.DoClose(True)
        ElseIf s = "SAVE_AND_NEW" Then
            Me.DoSaveAndNew()
            Me.EnableDisableToolBarButtons()
        ElseIf s = "NEW_FROM_TEMPLATE" Then
            Me.DoNewFromTemplate()
            Me.EnableDisableToolBarButtons()
        ElseIf s = "SAVE_AS_TEMPLATE" Then
            Me.DoSaveAsTemplate()
        ElseIf s = "CLONE" Then
            Me.DoClone()
            Me.EnableDisableToolBarButtons()
        ElseIf s = "RECORD_HISTORY" Then
            Me.DoRecordHistoryButton()
        ElseIf s = "SHOW_DEPENDENCIES" Then
            Me.DoShowDependencies()
        ElseIf s = "SHOW_CHANGES_SINCE_LAST_SAVE" Then
            Me.ShowChangesSinceLastSaved()
        ElseIf s = "REVERT_TO_SAVED" Then
            Me.DoRevertToSaved()
        ElseIf s = "DELETE_RECORD" Then
            Me.DoDeleteRecord()
            Me.EnableDisableToolBarButtons()
        ElseIf s = "ADD_TO_LIST" Then
            Me.AddToList()
        ElseIf s = "NOTES" Then
            Me.DoNotes()
        ElseIf s = "SHOW_ALERTS" Then
            Me.DoShowAlerts()
        ElseIf s = "HELP" Then
            Me.DisplayHelp()
        End If

    End Sub

#Region " Help Related "
#Region " FieldHelp Service Object "
    ''' <summary>
    ''' This read-only Property is the interface to the underlying FieldHelp Service Object
    ''' </summary>
    Public ReadOnly Property FieldHelp() As FieldHelp Implements IDataControl.FieldHelp

        Get
            ' The shared FieldHelp instance is fetched on first access and kept in m_oFieldHelp.
            ' If fetching fails, the exception is published and Nothing is returned, and the field
            ' stays Nothing, so the next access tries again.
            Try
                If m_oFieldHelp Is Nothing Then
                    m_oFieldHelp = Zallevia.Framework.WindowsControls.FieldHelp.SharedInstance()
                End If
                Return m_oFieldHelp
            Catch ex As Exception
                Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
                Return Nothing
            End Try
        End Get

    End Property
#End Region

#Region " Display Help Related Events "
    ''' <summary>
    ''' The ByRef flag lets a BeforeDisplayHelp handler set bCancel to True, which skips both the
    ''' help display and AfterDisplayHelp.
    ''' </summary>
    Public Delegate Sub BeforeDisplayHelpEventHandler(ByRef bCancel As Boolean)
    Public Delegate Sub AfterDisplayHelpEventHandler()
    Public Event BeforeDisplayHelp As BeforeDisplayHelpEventHandler
    Public Event AfterDisplayHelp As AfterDisplayHelpEventHandler
#End Region
#End Region

    ''' <summary>
    ''' This method retrieves the specific form Help Object from the ObjectRepository object, and
    ''' launches the context-sensitive help page, if available.
    ''' </summary>
    Public Overridable Sub DisplayHelp()
        ' The help object name comes from entity metadata, falling back to GetDefaultHelpObject
        ' when it is blank; the topic URL has no fallback. The name is looked up in
        ' ObjectRepository to get the help location. If that lookup is blank, nothing is shown but
        ' AfterDisplayHelp still fires. Exceptions are published and not passed on to the caller.
        Try
            Dim sHelpObject As String = Nothing
            Dim sHelpObjectName As String = Nothing
            Dim sHelpURL As String = Nothing

            Dim bCancel As Boolean = False
            RaiseEvent BeforeDisplayHelp(bCancel)
            If (bCancel = False) Then
                ' Get the Form specific Help Object and Help URL
                sHelpObjectName = Me.GetEntitySpecificHelpObject()
                sHelpURL = Me.GetEntitySpecificHelpTopicURL()
                ' Set Default Help Object if Form specific Help Object is not available
                If (sHelpObjectName Is Nothing) OrElse (sHelpObjectName.Trim.Length = 0) Then
                    sHelpObjectName = Me.GetDefaultHelpObject()
                End If
                ' Get Help Object from Object Repository
                sHelpObject = Me.ObjectRepository.RetrieveObjectByName(sHelpObjectName)
                If (Not sHelpObject Is Nothing) AndAlso (sHelpObject.Trim.Length > 0) Then
                    If (sHelpURL IsNot Nothing AndAlso sHelpURL.Trim.Length > 0) Then
                        ' With a topic URL, the three-argument Help.ShowHelp passes it as the
                        ' keyword for that topic; without one, the help opens at its default page.
                        Help.ShowHelp(Me.ParentForm, sHelpObject, sHelpURL)
                    Else
                        Help.ShowHelp(Me.ParentForm, sHelpObject)
                    End If
                End If
                RaiseEvent AfterDisplayHelp()
            End If
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a derived control can supply its own help object name; the base version
    ''' reads it from the entity's metadata.
    ''' </summary>
    Public Overridable Function GetEntitySpecificHelpObject() As String
        Return Me.m_oZalleviaApplication.Entity(Me.EntityName).EntityMetaData.HelpObject
    End Function

    ''' <summary>
    ''' Same pattern as the help object: the topic URL comes from entity metadata and derived
    ''' controls may override it.
    ''' </summary>
    Public Overridable Function GetEntitySpecificHelpTopicURL() As String
        Return Me.m_oZalleviaApplication.Entity(Me.EntityName).EntityMetaData.HelpUrl
    End Function
    ''' <summary>
    ''' The fallback name is looked up in ObjectRepository like any entity-specific name, so help
    ''' appears only if the repository holds an entry under this name.
    ''' </summary>
    Public Overridable Function GetDefaultHelpObject() As String
        Return "Zallevia Shell.Zallevia Help"
    End Function

End Class
