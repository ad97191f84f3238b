Imports System.IO
Imports System.Text

Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.Alerts

Partial Public Class ZalleviaDataControl
    Inherits System.Windows.Forms.UserControl
    Implements IDataControl

    Private Sub EnableDisableToolBarButtons()
        Dim bEnable As Boolean
        ' Any failure is published, and tools not yet reached keep their previous state.
        Try
            ' use try catch block the add-to-list code does not work with mono.
            Me.SetupSecurity()

            ' Only enable the address, notes, dependenciy code for a standalone object and not with Zallevia GUI tool
            If Not (m_oZalleviaApplication Is Nothing) AndAlso Not (IsSubType) Then

                bEnable = False
                ' A RecordID above zero marks a saved record. Clone and template apply only to
                ' unsaved records; the rest apply only to saved ones.
                If FormTemplateContext.GE.RecordID > 0 Then
                    bEnable = True
                End If

                tbarMain.Tools("CLONE").SharedProps.Enabled = Not bEnable
                tbarMain.Tools("NEW_FROM_TEMPLATE").SharedProps.Enabled = Not bEnable

                tbarMain.Tools("PRINT").SharedProps.Enabled = bEnable
                tbarMain.Tools("RECORD_HISTORY").SharedProps.Enabled = bEnable
                tbarMain.Tools("SHOW_CHANGES_SINCE_LAST_SAVE").SharedProps.Enabled = bEnable
                tbarMain.Tools("REVERT_TO_SAVED").SharedProps.Enabled = bEnable
                tbarMain.Tools("SHOW_DEPENDENCIES").SharedProps.Enabled = bEnable
                tbarMain.Tools("ADD_TO_LIST").SharedProps.Enabled = bEnable
                tbarMain.Tools("NOTES").SharedProps.Enabled = bEnable

                If bEnable Then
                    ' If form is in edit mode, get latest alert list
                    Me.CheckForAlerts(True, True)
                Else
                    ' If form is in New mode, alert does not need refresh.
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub LoadUserToolBarConfig()
        Dim ms As New MemoryStream

        Try
            Dim sToolBarConfig As String = Me.GetUserValue(-1, -1, "DATA_CONTROL_TOOLBAR_CONFIG", "")
            Dim i As Integer

            If (sToolBarConfig <> String.Empty) Then
                ' The layout is written back as the UTF-8 bytes that SaveUserToolBarConfig
                ' decoded it from, so non-ASCII text such as localized captions survives.
                Dim abConfig As Byte() = Encoding.UTF8.GetBytes(sToolBarConfig)
                For i = 0 To abConfig.Length - 1
                    ms.WriteByte(abConfig(i))
                Next
                If ms.Capacity > 0 Then
                    ' The stream is rewound after writing, or LoadFromXml would start reading
                    ' at the end.
                    ms.Position = 0
                    Me.tbarMain.LoadFromXml(ms)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
            ms.Close()
        End Try
    End Sub

    Private Function SaveUserToolBarConfig() As String
        Dim ms As New MemoryStream, sb As New StringBuilder, sr As StreamReader

        Try
            ' Turn off the alert functionality before saving the profile
            Me.tbarMain.Tools("SHOW_ALERTS").SharedProps.Enabled = False
            Me.tbarMain.Tools("SHOW_ALERTS").SharedProps.ToolTipText = ("No Alerts Present")

            Me.tbarMain.SaveAsXml(ms, True)

            If ms.Capacity > 0 Then
                ' The stream is rewound after SaveAsXml so the reader starts at the beginning.
                ms.Position = 0
                sr = New StreamReader(ms)
                sb.Append(sr.ReadToEnd)

                Return sb.ToString()
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
            If Not sr Is Nothing Then sr.Close()
            ms.Close()
        End Try
    End Function

    Private Sub PersistToolbarState()
        Try
            ' Nothing is stored while m_bToolbarLoading is set or for a subtype control.
            ' LoadToolbarState also skips subtypes, so they keep the designer layout.
            If Not (m_bToolbarLoading) AndAlso Not (Me.IsSubType) Then
                SetUserValue(-1, -1, "DATA_CONTROL_TOOLBAR_CONFIG", Me.SaveUserToolBarConfig)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub LocalizeTools()
        Try
            Dim cm As CommandMetaData
            Dim cs As CultureStringMetadataSingleton = CultureStringMetadataSingleton.Instance
            Dim cmc As CommandMetadataCache = CommandMetadataCache.Instance(m_oZalleviaApplication)
            Dim sCaption As String
            Dim toolItem As Infragistics.Win.UltraWinToolbars.ToolBase
            Dim pm As CultureStringMetaData

            For Each toolItem In tbarMain.Tools
                ' The caption is captured before localization so the tooltip check below can
                ' tell whether the tooltip only echoed the old caption.
                sCaption = toolItem.SharedProps.Caption
                ' Tools are matched to commands by "DATACONTROL_" plus the tool key. A tool
                ' with no command keeps its designer caption and tooltip.
                cm = cmc.Commands("DATACONTROL_" & toolItem.Key, False)
                If Not (cm Is Nothing) Then
                    If cm.CultureStringID > 0 Then
                        pm = cs.CultureStringMetaData(cm.CultureStringID, m_oZalleviaApplication.UserCredentials)

                        If Not (pm Is Nothing) Then
                            ' The Tag also receives the localized caption. For SHOW_ALERTS,
                            ' CheckForAlerts uses that Tag as a format string with {0} as the
                            ' alert count.
                            toolItem.SharedProps.Tag = pm.GetCultureLocalString(cm.CultureStringID, m_oZalleviaApplication.UserCredentials.CultureID)
                            toolItem.SharedProps.Caption = pm.GetCultureLocalString(cm.CultureStringID, m_oZalleviaApplication.UserCredentials.CultureID)
                        End If
                    End If

                    ' load the local string for the tooltip text using CommandMetadata.ToolTipCultureStringID
                    If cm.ToolTipCultureStringID > 0 Then
                        pm = cs.CultureStringMetaData(cm.ToolTipCultureStringID, m_oZalleviaApplication.UserCredentials)

                        If Not (pm Is Nothing) Then
                            toolItem.SharedProps.ToolTipText = pm.GetCultureLocalString(cm.ToolTipCultureStringID, m_oZalleviaApplication.UserCredentials.CultureID)
                        End If
                    Else
                        ' The tooltip is replaced only when it is empty or equals the old
                        ' caption without "&" (case-insensitive), so a custom tooltip
                        ' survives. For example, caption "&Save" with tooltip "Save" becomes
                        ' tooltip "Guardar" when the caption becomes "&Guardar".
                        If Len(toolItem.SharedProps.ToolTipText) = 0 OrElse (String.Compare(toolItem.SharedProps.ToolTipText, sCaption.Replace("&", ""), True) = 0) Then
                            toolItem.SharedProps.ToolTipText = toolItem.SharedProps.Caption.Replace("&", "")
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub LoadToolbarState()
        Dim bShow As Boolean
        Try
            If Not (m_oZalleviaApplication Is Nothing) AndAlso Not (Me.IsSubType) Then
                Dim t As Infragistics.Win.UltraWinToolbars.ToolBase
                Dim enumerator As Infragistics.Win.UltraWinToolbars.ToolEnumerator
                Dim sKey As String

                ' The saved layout is applied first, so the m_bShow flags below override any
                ' visibility the user saved.
                Me.LoadUserToolBarConfig()

                ' Handle Toolbar settings that have been saved and reloaded
                enumerator = Me.tbarMain.Toolbars(0).Tools.GetEnumerator

                ' Only tools on the first toolbar are visited. Other toolbars keep whatever
                ' the saved layout gives them.
                Do While enumerator.MoveNext()
                    t = enumerator.Current
                    sKey = t.Key

                    Select Case sKey
                        Case "SAVE"
                            bShow = m_bShowSave
                        Case "SAVE_AND_CLOSE"
                            bShow = m_bShowSaveClose
                        Case "SAVE_AND_NEW"
                            bShow = m_bShowSaveNew
                        Case "PRINT"
                            bShow = m_bShowPrint
                        Case "FIND"
                            bShow = Me.m_bShowFind
                        Case "CLOSE"
                            bShow = m_bShowClose
                        Case Else
                            ' Tools not listed here are always shown, even if the saved layout
                            ' hid them.
                            bShow = True
                    End Select

                    If bShow Then
                        t.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                    Else
                        t.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    End If
                Loop
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Function GetUserValue(ByVal lAppID As Long, ByVal lSequence As Long, ByVal sName As String, ByVal sDefault As String) As String
        Dim dt As DataTable
        Dim sSQL As String
        Dim sTemp As String

        ' Only a positive application with a non-negative sequence, or the -1/-1 per-user
        ' pair, is queried. Any other pair returns Nothing.
        If (lAppID > 0 And lSequence >= 0) Or (lAppID = -1 And lSequence = -1) Then
            sSQL = m_sDatabase & ".dbo.spGetUserValue @USERID=" & Me.m_oZalleviaApplication.UserCredentials.ZalleviaUserID & _
                    ",@ApplicationID=" & lAppID & ",@Sequence=" & lSequence & ",@Name='" & Replace(sName, "'", "''") & "'"

            dt = Me.m_oDataAction.GetDataTable(sSQL)

            If (dt.Rows.Count > 0) Then
                ' The toolbar layout is read from TextValue because SetUserValue stores it
                ' there and puts only a marker in Value. The name string must match in both
                ' methods.
                If (sName = "DATA_CONTROL_TOOLBAR_CONFIG") Then
                    sTemp = Trim(CStr(dt.Rows(0).Item("TextValue")))
                Else
                    sTemp = Trim(CStr(dt.Rows(0).Item("Value")))
                End If

                ' An empty or whitespace-only stored value yields sDefault, the same as a
                ' missing row.
                If (sTemp = "") Then
                    GetUserValue = sDefault
                Else
                    GetUserValue = sTemp
                End If
            Else
                GetUserValue = sDefault
            End If
        Else
            ' "AppID and/or Sequence values invalid"
        End If
    End Function

    Public Function SetUserValue(ByVal lAppID As Long, ByVal lSequence As Long, ByVal sName As String, ByVal sValue As String) As Boolean
        Dim dt As DataTable
        Dim sSQL As String
        Dim lUserValueID As Long
        Dim goUV As ZalleviaGenericEntityBase

        ' An empty value is never stored, and the function then returns False.
        If String.Compare(sValue, String.Empty) <> 0 Then
            ' check if record already exists
            lUserValueID = -1

            sSQL = m_sDatabase & ".dbo.spGetUserValue @USERID=" & Me.m_oZalleviaApplication.UserCredentials.ZalleviaUserID & _
              ",@ApplicationID=" & lAppID & ",@Sequence=" & lSequence & ",@Name='" & Replace(sName, "'", "''") & "'"

            dt = Me.m_oDataAction.GetDataTable(sSQL)

            ' When a row exists, its Id is used to open the entity. Otherwise lUserValueID
            ' stays -1.
            If dt.Rows.Count > 0 Then
                lUserValueID = CInt(dt.Rows(0)("Id"))
            End If

            ' open the entity object for UserValue record
            goUV = Me.m_oZalleviaApplication.GetEntityObject("UserValues", lUserValueID)
            If (Not goUV Is Nothing) Then
                goUV.SetValue("UserID", Me.m_oZalleviaApplication.UserCredentials.ZalleviaUserID)
                'If a toolbar is changed from splitbutton to buttonmenu and the user's personal preference was
                'saved previously, saveasxml will try convert buttonmenu to splitbutton and cause the crash while reload it.
                'so let's force the TOOLBAR setting always set as TEXTVALUE.
                If (sName = "DATA_CONTROL_TOOLBAR_CONFIG") Then
                    goUV.SetValue("TextValue", sValue)
                    goUV.SetValue("Value", "TEXTVALUE")
                Else
                    goUV.SetValue("Value", sValue)
                End If
                goUV.SetValue("Name", sName)
                goUV.SetValue("Sequence", lSequence)
                goUV.SetValue("ApplicationID", lAppID)
                ' Returns the Save result. It is False when the entity object could not be
                ' obtained.
                SetUserValue = goUV.Save(True)
            Else
                SetUserValue = False
            End If
        End If
    End Function

    Private Sub DoSaveAsPending()
        Dim dlg As New SaveAsPendingDialog()
        With dlg
            .TopMost = True
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog()
            If .IsOK Then
                SaveAsPending(.PendingChangeTypeID, .ScheduledDate)
            End If
        End With
    End Sub

    ''' <summary>
    ''' When no date is supplied, 1/1/1900 is passed through unchanged. DoSaveAsPending always
    ''' supplies the dialog's date.
    ''' </summary>
    Private Function SaveAsPending(ByVal lPCTypeID As Long, Optional ByVal dScheduledDate As Date = #1/1/1900#) As Boolean
        Dim bReturn As Boolean
        CheckRequiredObjects()
        Dim handled As Boolean = False

        ' A RecordID below 1 is an unsaved record and is always rejected.
        If RecordID < 1 Then
            bReturn = False
            MsgBox("New records cannot be saved as Pending Changes.")
        ElseIf handled = False Then
            Dim oldCursor As Cursor = Me.ParentForm.Cursor

            Cursor.Current = Cursors.WaitCursor
            Dim bCancel As Boolean = False
            ' Allow anything that needs to be written to be written to the GE
            WriteControl(bCancel)
            If Not bCancel Then
                If Not FormTemplateContext.GE.SaveAsPendingChange(lPCTypeID, dScheduledDate, "", ZalleviaGenericEntityBase.PendingChangeUpdateType.All, -1) Then
                    Cursor.Current = oldCursor
                    bReturn = False
                Else
                    Me.Refresh()
                    SetParentCaption()
                    Cursor.Current = oldCursor
                    ' Dirty flags are cleared only after a successful pending save, so closing
                    ' afterwards does not prompt about these edits.
                    Me.FormTemplateContext.GE.ClearDirtyFlags()

                    Me.CheckForAlerts(True, True)

                    bReturn = True
                End If
            Else
                bReturn = False
            End If
        Else
            bReturn = False

        End If

        Return bReturn

    End Function

    Private Sub m_ParentForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles m_ParentForm.FormClosing
        ' When the parent form is being closed
        ' check to see if the form can be closed if the form is not complete.
        ' can also display a prompt (Undo/Close/Save/Cancel)

        If Not (Me.FormTemplateContext.GE Is Nothing) Then
            ' A modal form whose DialogResult is already set closes without the DoClose
            ' prompt.
            If Me.m_ParentForm.Modal AndAlso Me.m_ParentForm.DialogResult <> DialogResult.None Then
                e.Cancel = False
            Else
                ' For Subtyped
                If (Me.FormTemplateContext.GE.SubTypeLevel = 0) Then
                    If Not Me.DoClose(True) Then
                        ' if we shouldn't close, then cancel the application close.
                        e.Cancel = True
                    Else
                        ' A user close with HideParent is cancelled even after DoClose agrees,
                        ' so the form instance is kept. Other close reasons go ahead.
                        If e.CloseReason = CloseReason.UserClosing AndAlso Me.CloseAction = CloseAction.HideParent Then
                            e.Cancel = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the current alerts for the this data control.  If bUpdateButton is true, then the alerts button will
    ''' be updated with the correct current status.
    ''' </summary>
    ''' <param name="bUpdateButton"></param>
    ''' <remarks></remarks>
    Private Sub CheckForAlerts(Optional ByVal bUpdateButton As Boolean = False, Optional ByVal bRefresh As Boolean = False)
        Try
            ' A new AlertManager replaces the previous one on every call, so DoShowAlerts
            ' works from the latest check.
            m_oAlertManager = New AlertManager(m_oZalleviaApplication, True, _
               m_oZalleviaApplication.GetEntityID(EntityName), _
               RecordID)
            If bUpdateButton Then

                With tbarMain.Tools("SHOW_ALERTS").SharedProps
                    If m_oAlertManager.AlertCount > 0 Then
                        .Enabled = True
                        If Not .Tag Is Nothing Then
                            ' For example, a Tag of "Alerts: {0}" with 3 alerts gives "Alerts:
                            ' 3". A Tag with malformed braces throws, and the catch then
                            ' disables the button.
                            .ToolTipText = String.Format(.Tag.ToString, (m_oAlertManager.AlertCount))
                        Else
                            .ToolTipText = "Alerts Present: " & m_oAlertManager.AlertCount
                        End If
                    Else
                        .Enabled = False
                        If Not .Tag Is Nothing Then
                            .ToolTipText = String.Format(.Tag.ToString, 0)
                        Else
                            .ToolTipText = "No Alerts Present"
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            Dim exCustom = New Exception("An error occurred when retrieving Alerts.", ex)
            ExceptionManager.Publish(ex)

            'I want the button to disable because there prob was an error recieving the data....
            tbarMain.Tools("SHOW_ALERTS").SharedProps.Enabled = False
        End Try
    End Sub

    Private Sub DoShowAlerts()
        ' A manager is created only if no check has run yet. Otherwise the count from the last
        ' CheckForAlerts is reused.
        If m_oAlertManager Is Nothing Then
            m_oAlertManager = New AlertManager(m_oZalleviaApplication, True, _
                m_oZalleviaApplication.GetEntityID(EntityName), _
                RecordID)
        End If
        If m_oAlertManager.AlertCount > 0 Then
            m_oAlertManager.ShowListDialog()
        Else
            MsgBox("No Alerts were found linked to the current record.", MsgBoxStyle.OkOnly, "Zallevia Alerts")
        End If
    End Sub


#Region "GEChanged() event"
    Protected Overridable Sub GEChanged(ByVal e As ZalleviaFormTemplateContext.GEChangedArgs)
        ' Button states are updated before the warning handler moves to the new GE.
        EnableDisableToolBarButtons()
        If Not e.OldGE Is Nothing Then
            ' The old GE is detached so its warnings no longer raise dialogs on this control.
            ' Each GE keeps one handler only if every switch goes through here.
            RemoveHandler e.OldGE.Warning, AddressOf GE_Warning
        End If
        AddHandler e.NewGE.Warning, AddressOf GE_Warning
    End Sub
    ''' <summary>
    ''' cause dialog boxes to show if a transaction is not in progress.
    ''' </summary>
    ''' <param name="sender">ZalleviaFormTemplateContext</param>
    ''' <param name="e">WarningEventArgs </param>
    ''' <remarks></remarks>
    Protected Overridable Sub GE_Warning(ByVal sender As ZalleviaGenericEntityBase, ByVal e As WarningEventArgs)
        ' if the event has not already been handled, and the sender of the event is the
        ' current Zallevia Object on this form, then show the message box unless there is currently
        ' a transaction in progress for the GE or ZalleviaDataAction.
        If Not e.Handled AndAlso (sender IsNot Nothing And sender Is Me.FormTemplateContext.GE) Then
            ' Inside a GE or data-action transaction, no dialog is shown and e stays
            ' unhandled, so the raiser decides what to do.
            If sender.CurrentTransactionCount = 0 AndAlso Not m_oDataAction.InTransaction() Then
                ' The user's choice is returned to the raiser through e.Result.
                e.Result = ZalleviaMessageBox.ShowMsgBox(e.Message, e.Style, e.Title)
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub m_oFormTemplateContext_GEChanged(ByVal sender As Object, ByVal e As ZalleviaFormTemplateContext.GEChangedArgs) Handles m_oFormTemplateContext.GEChanged
        Try
            ' pass the event to the protected method which can be overriden
            ' This will allow this code to occur BEFORE derived classes respond to 
            ' custom GEChanged events.
            GEChanged(e)
        Catch ex As Exception
            ' Exceptions from GEChanged or its overrides are published here and not passed
            ' back to the context that raised the event.
            ExceptionManager.Publish(ex)
        End Try
    End Sub
#End Region 'Gechanged event

End Class
