Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars
Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

''' <summary>
''' The record toolbar's save, close, changes, clone, help, layout and message jobs, on a form that holds a
''' ZalleviaDataControl and two field controls, as a record form does; tools are clicked on the toolbar.
''' </summary>
Public Class RecordToolbarTests
    Implements IDisposable

    ''' <summary>
    ''' ReadOnly fixes only the reference; a test may still change its properties, as the culture
    ''' test does before Open.
    ''' </summary>
    Private ReadOnly m_Cred As New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "Zallevia"}
    Private ReadOnly m_Form As New Form
    Private ReadOnly m_DC As New ZalleviaDataControl
    ''' <summary>
    ''' Name and City are placed below the data control's toolbar; Top is in pixels.
    ''' </summary>
    Private ReadOnly m_Name As New ZalleviaTextBox With {.DataField = "Name", .Top = 40}
    Private ReadOnly m_City As New ZalleviaTextBox With {.DataField = "City", .Top = 70}
    ''' <summary>Each dialog answered: "title: text".</summary>
    Private ReadOnly m_Dialogs As New List(Of String)

    Public Sub New()
        TestDatabase.Fresh()
        ' The data control finds its field controls among the form's controls, so all three share
        ' the same parent.
        m_Form.Controls.AddRange({m_Name, m_City, m_DC})
    End Sub

    ''' <summary>
    ''' Disposing the form also disposes the three controls it holds.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
    End Sub

    Private Sub Open(ByVal CommandLine As String)
        ' The data control is configured before the form is shown, so it loads the record first.
        m_DC.Config(m_Cred, CommandLine)
        m_Form.Show()
    End Sub

    ''' <summary>Clicks the tool's button on the data control's toolbar.</summary>
    Friend Shared Sub Click(ByVal DC As ZalleviaDataControl, ByVal Key As String)
        ' The first ToolStrip in depth-first order is the one the data control's toolbar is drawn
        ' with.
        Dim strip As ToolStrip = Descendants(DC).OfType(Of ToolStrip)().First()
        strip.Items.Cast(Of ToolStripItem)().First(Function(i) TypeOf i.Tag Is ToolBase AndAlso CType(i.Tag, ToolBase).Key = Key).PerformClick()
    End Sub

    Private Sub Click(ByVal Key As String)
        Click(m_DC, Key)
    End Sub

    Private Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
        ' Yields each child before its own descendants, to any depth.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    ''' <summary>Raises a protected Control event method (OnClick, OnKeyDown…), as a user's click or key would.</summary>
    Private Shared Sub Raise(ByVal c As Control, ByVal Method As String, ByVal e As EventArgs)
        ' GetMethod finds protected members only with NonPublic. An unknown Method name makes it
        ' return Nothing, and Invoke then throws.
        GetType(Control).GetMethod(Method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    ''' <summary>
    ''' Runs Action while answering each dialog it shows by clicking the control with the next of Answers as its text,
    ''' and notes each dialog's title and text (a message box draws its text, so that is read from its field).
    ''' </summary>
    Private Sub Answering(ByVal Action As Action, ByVal ParamArray Answers() As String)
        Dim handlers As New List(Of Action(Of Form))
        For Each reply As String In Answers
            ' Each lambda captures its own copy of the answer text.
            Dim text As String = reply
            handlers.Add(Sub(f) ClickAnswer(f, text))
        Next
        ' The titles of the answered windows; only their count is checked below.
        Dim seen As List(Of String) = Answer(handlers.ToArray())
        Try
            Action()
        Finally
            ' Stops answering even when Action throws, so no leftover handler answers a later
            ' window.
            StopAnswering()
        End Try
        ' Fails when fewer windows showed than answers were given.
        Assert.Equal(Answers.Length, seen.Count)
    End Sub

    Private Sub ClickAnswer(ByVal Dialog As Form, ByVal Reply As String)
        ' Drops "&" mnemonic markers, so "&Yes" matches "Yes". First throws if no visible button
        ' or link has that text.
        Dim button As Control = Descendants(Dialog).First(Function(x) (TypeOf x Is Button OrElse TypeOf x Is LinkLabel) AndAlso x.Visible AndAlso x.Text.Replace("&", "") = Reply)
        ' Only forms with a private "msgbox_text" field yield text here; any other form gives
        ' Nothing, and its label and text box texts are joined instead.
        Dim text As Object = Dialog.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)?.GetValue(Dialog)
        m_Dialogs.Add(Dialog.Text & ": " & If(text, String.Join(" ", Descendants(Dialog).Where(Function(x) TypeOf x Is Label OrElse TypeOf x Is TextBoxBase).Select(Function(x) x.Text))))
        ' OnClick works for both Button and LinkLabel, where PerformClick exists only on Button.
        Raise(button, "OnClick", EventArgs.Empty)
    End Sub

    Private Function Query(ByVal SQL As String) As DataTable
        Return New DataAction(m_Cred).GetDataTable(SQL)
    End Function

    Private Function ContactName(ByVal ID As Long) As String
        ' Rows(0) throws when no contact has this ID.
        Return CStr(Query("SELECT Name FROM Zallevia..Contacts WHERE ID = " & ID).Rows(0)(0))
    End Function

    ''' <summary>Makes Help.ShowHelp's viewer (Mono runs MONO_HELP_VIEWER) write what it was asked to open to a file.</summary>
    Private Shared Function HelpViewerLog() As String
        ' Two temporary files: the log the viewer writes to, and the viewer script itself.
        Dim log As String = Path.GetTempFileName()
        Dim viewer As String = Path.GetTempFileName()
        ' The script writes all of its arguments, that is what it was asked to open, into the log.
        File.WriteAllText(viewer, "#!/bin/sh" & vbLf & "echo ""$@"" > " & log & vbLf)
        ' The script must be executable before the help call can run it.
        Process.Start("chmod", "+x " & viewer).WaitForExit()
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
        Return log
    End Function

    Private Shared Function Opened(ByVal Log As String) As String
        ' The viewer runs as a separate process, so the log is polled every 50 ms for up to 10
        ' seconds. After that it is read as it stands, possibly empty.
        Dim until As Date = Date.Now.AddSeconds(10)
        Do While New FileInfo(Log).Length = 0 AndAlso Date.Now < until
            Threading.Thread.Sleep(50)
        Loop
        Return File.ReadAllText(Log).Trim()
    End Function

    <Fact>
    Public Sub SaveWritesTheNewRecordRaisesItsEventsAndRetitlesTheForm()
        ' A command line with no command after "|" opens a new record.
        Open("Contacts|")
        Dim events As New List(Of String)
        AddHandler m_DC.BeforeSave, Sub(ByRef Cancel As Boolean) events.Add("BeforeSave")
        AddHandler m_DC.AfterSave, Sub(o) events.Add("AfterSave")
        Assert.Equal("New Contact Record", m_Form.Text)
        m_Name.Value = "Dora Diaz"
        Click("SAVE")
        ' The first contact added to the fresh data gets ID 4.
        Assert.Equal("Dora Diaz", ContactName(4))
        Assert.Equal({"BeforeSave", "AfterSave"}, events)
        Assert.Equal("Contact - Record ID 4", m_Form.Text)
        Assert.True(m_DC.tbarMain.Tools("RECORD_HISTORY").SharedProps.Enabled)
        ' After the save, history is available while Clone is not.
        Assert.False(m_DC.tbarMain.Tools("CLONE").SharedProps.Enabled)
    End Sub

    <Fact>
    Public Sub SaveAndNewStartsABlankRecordAndSaveAndCloseClosesTheForm()
        Open("Contacts|OPEN:1")
        m_Name.Value = "Ann Jones"
        ' Saves record 1, then clears the form for a new record (-1) with empty fields.
        Click("SAVE_AND_NEW")
        Assert.Equal("Ann Jones", ContactName(1))
        Assert.Equal(-1L, m_DC.RecordID)
        Assert.Equal("", m_Name.Value)
        m_Name.Value = "Eve Stone"
        Click("SAVE_AND_CLOSE")
        Assert.Equal("Eve Stone", ContactName(4))
        ' Save and Close disposes the form, not just hides it.
        Assert.True(m_Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub SaveAsPendingStoresTheEditsForTheChosenDateInsteadOfSaving()
        Open("Contacts|OPEN:1")
        m_Name.Value = "Ann Jones"
        ' The pending-change dialog is answered with OK, which keeps its proposed date, checked
        ' below as today.
        Answering(Sub() Click("SAVE_AS_PENDING"), "OK")
        Assert.StartsWith("Save As Pending Change Dialog", m_Dialogs(0))
        Dim change As DataRow = Query("SELECT ID, EntityID, RecordID, ScheduledDate FROM Zallevia..PendingChanges").Rows(0)
        Assert.Equal(1L, CLng(change("RecordID")))
        Assert.Equal(Date.Today, CDate(change("ScheduledDate")).Date)
        Assert.Equal("Ann Jones", Query("SELECT Value FROM Zallevia..PendingChangeValues WHERE FieldName = 'Name'").Rows(0)(0))
        ' The stored record is untouched, yet the entity is no longer dirty and the form is
        ' re-enabled.
        Assert.Equal("Ann Smith", ContactName(1))
        Assert.False(m_DC.EntityObject.IsDirty)
        Assert.True(m_Form.Enabled)
    End Sub

    <Fact>
    Public Sub SaveAsPendingRefusesANewRecord()
        Open("Contacts|")
        m_Name.Value = "Dora Diaz"
        ' Two windows: the pending dialog, then the refusal message read from m_Dialogs(1).
        Answering(Sub() Click("SAVE_AS_PENDING"), "OK", "OK")
        Assert.EndsWith("New records cannot be saved as Pending Changes.", m_Dialogs(1))
        Assert.Equal(0, Query("SELECT ID FROM Zallevia..PendingChanges").Rows.Count)
    End Sub

    <Fact>
    Public Sub PrintAfterASaveShowsTheSavedValues()
        Open("Contacts|OPEN:2")
        ' Each print preview needs its own Answer, because the handler stops after one window.
        Answer(AddressOf ReadPrintedName)
        Click("PRINT")
        m_Name.Value = "Bruno Renamed"
        Click("SAVE")
        Answer(AddressOf ReadPrintedName)
        Click("PRINT")
        Assert.Equal({"Print Contact: Bruno Weber", "Print Contact: Bruno Renamed"}, m_Dialogs)
    End Sub

    ''' <summary>Notes the name that the print dialog's preview shows, then closes it.</summary>
    Private Sub ReadPrintedName(ByVal Dialog As Form)
        For Each line As String() In ToolbarDialogsTests.ReportLines(Dialog)
            ' ReportLines gives label/value pairs, and only the "Name" line is noted.
            If line(0) = "Name" Then m_Dialogs.Add(Dialog.Text & ": " & line(1))
        Next
        Dialog.Close()
    End Sub

    <Fact>
    Public Sub CloseAsksToSaveTheChangesAndCancelKeepsTheFormOpen()
        Open("Contacts|OPEN:1")
        m_Name.Value = "Ann Jones"
        ' Cancel on the save prompt keeps the form open with its edits.
        Answering(Sub() Click("CLOSE"), "Cancel")
        Assert.True(m_Form.Visible)
        ' A BeforeSave handler that throws lets the exception escape Click through Answering,
        ' whose Finally still stops answering.
        Dim refuse As IDataControl.BeforeSaveEventHandler = Sub(ByRef Cancel As Boolean) Throw New InvalidOperationException("Refused")
        AddHandler m_DC.BeforeSave, refuse
        Assert.Throws(Of InvalidOperationException)(Sub() Answering(Sub() Click("CLOSE"), "Yes"))
        RemoveHandler m_DC.BeforeSave, refuse
        Answering(Sub() Click("CLOSE"), "Yes")
        ' m_Dialogs(0) is the prompt from the first, cancelled close.
        Assert.StartsWith("Contact Record 1 - Save Changes?: This record has changed", m_Dialogs(0))
        Assert.Equal("Ann Jones", ContactName(1))
        Assert.True(m_Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub ClosingTheFormWithHideParentDiscardsOnNoAndHidesIt()
        Open("Contacts|OPEN:1")
        m_DC.CloseAction = CloseAction.HideParent
        m_Name.Value = "Ann Jones"
        ' With HideParent, No discards the edits and hides the form without disposing it.
        Answering(Sub() m_Form.Close(), "No")
        Assert.False(m_Form.IsDisposed)
        Assert.False(m_Form.Visible)
        Assert.Equal("Ann Smith", ContactName(1))
    End Sub

    <Fact>
    Public Sub ShowChangesListsTheEditsSinceTheLastSave()
        Open("Contacts|OPEN:1")
        m_Name.Value = "Ann Jones"
        Answering(Sub() Click("SHOW_CHANGES_SINCE_LAST_SAVE"), "OK")
        ' The changes window shows a header, a blank line, then one "Field: 'old' -> 'new'" line
        ' per edit.
        Assert.Equal("Contact - Record ID 1: Changes since the last save:" & vbCrLf & vbCrLf & "Name: 'Ann Smith' -> 'Ann Jones'", m_Dialogs(0))
    End Sub

    <Fact>
    Public Sub RevertToSavedReloadsTheSavedRecordWhenTheUserAgrees()
        Open("Contacts|OPEN:1")
        m_Name.Value = "Ann Jones"
        ' No keeps the edit in the control.
        Answering(Sub() Click("REVERT_TO_SAVED"), "No")
        Assert.Equal("Ann Jones", m_Name.Value)
        Answering(Sub() Click("REVERT_TO_SAVED"), "Yes")
        Assert.Equal("Ann Smith", m_Name.Value)
        ' Yes reloads the stored values and clears the dirty flag.
        Assert.False(m_DC.EntityObject.IsDirty)
    End Sub

    <Fact>
    Public Sub CloneCopiesTheRecordPickedInTheFindDialogIntoTheNewRecord()
        Open("Contacts|")
        Dim cloned As Boolean
        AddHandler m_DC.AfterClone, Sub() cloned = True
        ' OK on the find dialog clones its selected record into the new one, whose RecordID stays
        ' -1.
        Answering(Sub() Click("CLONE"), "OK")
        Assert.StartsWith("Find Contact", m_Dialogs(0))
        Assert.True(cloned)
        Assert.Equal({"Ann Smith", "Redmond"}, {m_Name.Value, m_City.Value})
        Assert.Equal(-1L, m_DC.RecordID)
        ' The clone also copies the record's two phones.
        Assert.Equal(2, m_DC.EntityObject.SubTypes("Contact Phones").Count)
    End Sub

    <Fact>
    Public Sub HelpOpensTheEntitysHelpObjectAtItsTopic()
        Dim log As String = HelpViewerLog()
        Open("Contacts|OPEN:1")
        Click("HELP")
        Dim help As String = Opened(log)
        ' The viewer receives "file::/topic"; the part before "::" must be a readable HTML file.
        Assert.EndsWith(Path.DirectorySeparatorChar & "ContactsHelp.htm::/contacts", help)
        Assert.Contains("<html>", File.ReadAllText(help.Substring(0, help.IndexOf("::"))))
    End Sub

    <Fact>
    Public Sub HelpOpensTheDefaultHelpObjectForAnEntityWithoutOne()
        Dim log As String = HelpViewerLog()
        ' A separate form, because the Companies entity has no help object of its own.
        Using f As New Form, dc As New ZalleviaDataControl
            f.Controls.Add(dc)
            dc.Config(m_Cred, "Companies|OPEN:1")
            f.Show()
            Click(dc, "HELP")
        End Using
        Assert.Contains("Zallevia Help", File.ReadAllText(Opened(log)))
    End Sub

    <Fact>
    Public Sub ShiftF1InAFieldShowsItsHelpWhoseLinkOpensTheHelpFile()
        Dim log As String = HelpViewerLog()
        Open("Contacts|OPEN:1")
        ' Configures the field from the template context so it has its help text, before Shift+F1
        ' is raised on its inner text box.
        CType(m_Name, IFormComponent).FormComponentConfig(m_DC.FormTemplateContext)
        Answering(Sub() Raise(m_Name.txtInner, "OnKeyDown", New KeyEventArgs(Keys.F1 Or Keys.Shift)), "Open Help File")
        ' The help window's labels and text box are joined: the help text, the field name, and the
        ' link caption that is clicked.
        Assert.Equal("Zallevia Field Context Help: The contact's full name. Name Open Help File", m_Dialogs(0))
        Assert.EndsWith("ContactsHelp.htm::/contacts", Opened(log))
        Assert.True(m_Form.Enabled)
    End Sub

    <Fact>
    Public Sub ToolbarLayoutIsKeptPerUser()
        Open("Contacts|OPEN:1")
        Dim bar As UltraToolbar = m_DC.tbarMain.Toolbars(0)
        ' Moving HELP to the front and closing stores the layout for user 1 under
        ' DATA_CONTROL_TOOLBAR_CONFIG.
        bar.Tools.Remove("HELP")
        bar.Tools.Insert(0, New ButtonTool("HELP"))
        Click("CLOSE")
        Assert.Equal("TEXTVALUE", Query("SELECT Value FROM Zallevia..UserValues WHERE UserID = 1 AND Name = 'DATA_CONTROL_TOOLBAR_CONFIG'").Rows(0)(0))
        For Each user As Long In {1, 2}
            Using f As New Form, dc As New ZalleviaDataControl
                f.Controls.Add(dc)
                dc.Config(New UserCredentials With {.ZalleviaUserID = user, .CultureID = 1033, .EntitiesDatabase = "Zallevia"}, "Contacts|OPEN:1")
                ' User 1 gets the stored layout with HELP first, while user 2 keeps the default
                ' with SAVE first.
                Assert.Equal(If(user = 1, "HELP", "SAVE"), dc.tbarMain.Toolbars(0).Tools(0).Key)
            End Using
        Next
        ' A Spanish user's layout holds non-ASCII captions ("Mostrar cambios desde el último guardado").
        Dim spanish As New UserCredentials With {.ZalleviaUserID = 2, .CultureID = 3082, .EntitiesDatabase = "Zallevia"}
        ' The first pass stores a Spanish layout by moving HELP first and closing. The second pass
        ' reopens it and expects HELP first.
        For Each reopen As Boolean In {False, True}
            Using f As New Form, dc As New ZalleviaDataControl
                f.Controls.Add(dc)
                dc.Config(spanish, "Contacts|OPEN:1")
                f.Show()
                If reopen Then
                    Assert.Equal("HELP", dc.tbarMain.Toolbars(0).Tools(0).Key)
                Else
                    dc.tbarMain.Toolbars(0).Tools.Remove("HELP")
                    dc.tbarMain.Toolbars(0).Tools.Insert(0, New ButtonTool("HELP"))
                    Click(dc, "CLOSE")
                End If
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ToolCaptionsAndTooltipsFollowTheUsersCulture()
        ' Changed on the shared credentials before Open, so the toolbar is built in Spanish.
        m_Cred.CultureID = 3082
        Open("Contacts|OPEN:1")
        With m_DC.tbarMain.Tools
            Assert.Equal("&Guardar", .Item("SAVE").SharedProps.Caption)
            Assert.Equal("Guardar el registro", .Item("SAVE").SharedProps.ToolTipText)
            Assert.Equal("Guardar y cerrar", .Item("SAVE_AND_CLOSE").SharedProps.ToolTipText)
            Assert.Equal("Mostrar dependencias", .Item("SHOW_DEPENDENCIES").SharedProps.Caption)
        End With
    End Sub

    <Fact>
    Public Sub GlobalUnloadAsksToSaveAndHoldsTheUnloadWhileSaving()
        Open("Contacts|OPEN:1")
        Dim root As New List(Of String)
        Dim listener As New ZalleviaMessage
        listener.AddFilter("ROOT")
        ' Notes every message the coordinator sends to "ROOT" listeners.
        AddHandler listener.MessageReceived, Sub(f, m) root.Add(m)
        Dim coordinator As ZalleviaMessageCoordinator = New ZalleviaApplication(m_Cred).GlobalMessageCoordinator
        coordinator.RegisterListener(listener)
        Try
            m_Name.Value = "Ann Jones"
            ' A global unload asks to save the edits; Yes saves and closes the form.
            Answering(Sub() coordinator.SendMessage(Nothing, "UNLOAD", "GLOBAL_UNLOAD"), "Yes")
        Finally
            ' Unregisters the listener even if the unload fails, so it does not outlive this test.
            coordinator.UnRegisterListener(listener)
        End Try
        ' The unload is held with STOP_UNLOAD while the save runs, then resumed with START_UNLOAD.
        Assert.Equal({"STOP_UNLOAD", "START_UNLOAD"}, root)
        Assert.Equal("Ann Jones", ContactName(1))
        Assert.True(m_Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub DataControlMessagesRunTheTools()
        Open("Contacts|OPEN:1")
        m_Name.Value = "Ann Jones"
        ' The message only copies the controls into the entity; nothing is stored yet.
        m_DC.FormTemplateContext.Coordinator.SendMessage(Nothing, "DATACONTROL", "TransferDataToObject")
        Assert.Equal("Ann Jones", m_DC.EntityObject.GetValue("Name"))
        ' "SAVE&CLOSE" saves the record and disposes the form, as the Save and Close tool does.
        m_DC.FormTemplateContext.Coordinator.SendMessage(Nothing, "DATACONTROL", "SAVE&CLOSE")
        Assert.Equal("Ann Jones", ContactName(1))
        Assert.True(m_Form.IsDisposed)
    End Sub

End Class
