Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

''' <summary>
''' Each test starts from fresh test data and a new application for user 1. It opens record forms
''' from command lines such as "Contacts|OPEN:1" or "Contacts|PARAMS(Name=…)". Any step that shows a
''' modal window is preceded by ModalDialogs.Answer. That window blocks the test until its handler,
''' run on Application.Idle inside the window's own loop, closes it.
''' </summary>
Public Class RecordFormTests

    ''' <summary>
    ''' The application every helper and test works through; a test may replace it to act as another
    ''' user.
    ''' </summary>
    Private m_App As ZalleviaApplication

    Public Sub New()
        ' Removes the Idle handler of an earlier test whose windows never showed, so its leftover
        ' actions cannot answer this test's windows.
        StopAnswering()
        ' The names, IDs and counts the tests assert, such as a new contact getting ID 4, assume
        ' the data this sets up.
        TestDatabase.Fresh()
        m_App = New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
    End Sub

    ''' <summary>The record form of the command line, shown.</summary>
    Private Function Open(ByVal CommandLine As String) As RecordForm
        Dim form As RecordForm = RecordForm.Create(m_App, CommandLine)
        form.Show()
        ' Lets the shown form handle its queued messages (load, layout, binding) before the test
        ' reads its controls.
        System.Windows.Forms.Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' The cast throws if the form's data control is of another type.
    ''' </summary>
    Private Shared Function DC(ByVal Form As RecordForm) As ZalleviaDataControl
        Return CType(Form.DataControl, ZalleviaDataControl)
    End Function

    ''' <summary>
    ''' Looks the control up by its template component name, not its data field name.
    ''' </summary>
    Private Shared Function Field(ByVal Form As RecordForm, ByVal Name As String) As ZalleviaDataFieldControlBase
        Return CType(Form.Components(Name), ZalleviaDataFieldControlBase)
    End Function

    Private Shared Sub Send(ByVal Form As RecordForm, ByVal Command As String)
        ' Puts Command on the form's message coordinator under "DATACONTROL", so the data control
        ' runs the tool as if the user chose it.
        DC(Form).FormTemplateContext.Coordinator.SendMessage(Nothing, "DATACONTROL", Command)
    End Sub

    ''' <summary>
    ''' Xlib calls used only by TypeKeys. XOpenDisplay with a null name opens the display named by
    ''' the DISPLAY environment variable.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XOpenDisplay(ByVal Name As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' RevertTo 2 is Xlib's RevertToParent, and a Time of zero is CurrentTime.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XSetInputFocus(ByVal Display As IntPtr, ByVal Window As IntPtr, ByVal RevertTo As Integer, ByVal Time As IntPtr) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XCloseDisplay(ByVal Display As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Types Keys (SendKeys' notation) into the control that has the focus of the form, which the display's keyboard
    ''' focus goes to first, as a window manager gives it; the keys then pass the form's message loop.
    ''' </summary>
    Private Shared Sub TypeKeys(ByVal Form As Form, ByVal Keys As String)
        ' The X connection is opened only for this one focus request and is closed again at once.
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' Without the keyboard focus on the form's window, the keystrokes SendKeys makes would go
        ' to whichever window the display had focused.
        XSetInputFocus(display, Form.Handle, 2, IntPtr.Zero)
        XCloseDisplay(display)
        SendKeys.Send(Keys)
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it and makes its ShowDialog return that value.
    ''' </summary>
    Private Shared Function Reply(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = Result
    End Function

    ''' <summary>Keeps the names listed by a list dialog (its "Name" or "Changes" column), then gives Result.</summary>
    Private Shared Function ListAndReply(ByVal Names As List(Of String), ByVal Result As DialogResult, Optional ByVal Pick As String = Nothing) As Action(Of Form)
        Return Sub(f)
                   ' Single throws if the dialog holds no grid or more than one, which makes a
                   ' wrong window fail the test.
                   Dim grid As DataGridView = f.Controls.OfType(Of DataGridView)().Single()
                   ' Find and dependency lists have a "Name" column; the record history list has
                   ' "Changes" instead.
                   Dim column As String = If(grid.Columns.Contains("Name"), "Name", "Changes")
                   For Each row As DataGridViewRow In grid.Rows
                       Names.Add(CStr(row.Cells(column).Value))
                       ' Moving the current cell to the Pick row is what lets OK return that
                       ' record; FindLoadsTheChosenRecord then sees record 2 loaded.
                       If CStr(row.Cells(column).Value) = Pick Then grid.CurrentCell = row.Cells(column)
                   Next
                   f.DialogResult = Result
               End Sub
    End Function

    <Fact>
    Public Sub CommandLineOpensTheRecordWithItsFieldsFilledAndTheUsersPermissions()
        ' User 2's rights are asserted below: Save is shown and Delete Record is hidden.
        m_App = New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 2, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
        Using form As RecordForm = Open("Contacts|OPEN:1")
            Assert.Equal("Ann Smith", Field(form, "txtName").Value)
            Assert.Equal("Redmond", Field(form, "txtCity").Value)
            ' The data control binds the "Name" field to the very txtName component of the form.
            Assert.Same(form.Components("txtName"), DC(form).BoundControls("Name"))
            Assert.EndsWith("1", form.Text)
            Assert.True(DC(form).tbarMain.Tools("SAVE").SharedProps.Visible)
            Assert.False(DC(form).tbarMain.Tools("DELETE_RECORD").SharedProps.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ParamsStartANewRecordWithTheirValuesThatIsSaved()
        Using form As RecordForm = Open("Contacts|PARAMS(Name=Ann|City=Oslo)")
            ' A PARAMS command line starts an unsaved record, whose RecordID is -1, with the given
            ' values filled in.
            Assert.Equal(-1L, DC(form).RecordID)
            Assert.Equal("Ann", Field(form, "txtName").Value)
            Assert.Equal("Oslo", Field(form, "txtCity").Value)
            Assert.True(DC(form).Save())
        End Using
        ' Read back through the application after the form is disposed, so the value comes from
        ' the stored record 4.
        Assert.Equal("Oslo", m_App.GetEntityObject("Contacts", 4).GetValue("City"))
    End Sub

    <Fact>
    Public Sub FindLoadsTheChosenRecord()
        Using form As RecordForm = Open("Companies|OPEN:1")
            Dim listed As New List(Of String)
            ' Must be registered before Send, because the find dialog is modal and Send does not
            ' return until it closes.
            Answer(ListAndReply(listed, DialogResult.OK, "Contoso Ltd"))
            Send(form, "FIND")
            ' The find list shows both companies, in this order, before "Contoso Ltd" is picked.
            Assert.Equal({"Contoso Ltd", "Northwind Traders"}, listed)
            Assert.Equal(2L, DC(form).RecordID)
            Assert.Equal("Contoso Ltd", Field(form, "txtName").Value)
        End Using
    End Sub

    <Fact>
    Public Sub FindPicksTheOnlyMatchAtOnceAndListsSeveralWithinTheHiddenFilter()
        Dim name As String = Nothing
        ' A search text with exactly one match returns its ID and name without showing a list.
        Assert.Equal(2L, m_App.DisplayEntityFindDialog("Contacts", "Bru", "", name))
        Assert.Equal("Bruno Weber", name)
        ' No match gives -1.
        Assert.Equal(-1L, m_App.DisplayEntityFindDialog("Contacts", "Zed", "", name))
        Dim listed As New List(Of String)
        Answer(ListAndReply(listed, DialogResult.Cancel))
        ' Several matches show the list, and Cancel gives 0. The filter hides partner contacts, so
        ' two names remain listed.
        Assert.Equal(0L, m_App.DisplayEntityFindDialog("Contacts", "", "ContactType <> 'Partner'", name))
        Assert.Equal({"Ann Smith", "Bruno Weber"}, listed)
    End Sub

    <Fact>
    Public Sub DeleteIsRefusedWithTheDependenciesShownWhileOtherRecordsReferToTheRecord()
        Dim listed As New List(Of String)
        Using form As RecordForm = Open("Companies|OPEN:1")
            ' Actions are used in order of appearance: two Yes confirmations, then OK on the
            ' dependency list.
            Answer(Reply(DialogResult.Yes), Reply(DialogResult.Yes), ListAndReply(listed, DialogResult.OK))
            Send(form, "DELETE")
        End Using
        ' Contact "Ann Smith" refers to company 1, so the delete is refused and the company stays.
        Assert.Equal({"Ann Smith"}, listed)
        Assert.NotNull(m_App.GetEntityObject("Companies", 1))
        Using form As RecordForm = Open("Contacts|OPEN:3")
            ' Contact 3 has no dependents, so one confirmation is enough. The form is then reset
            ' to an unsaved record (-1).
            Answer(Reply(DialogResult.Yes))
            Send(form, "DELETE")
            Assert.Equal(-1L, DC(form).RecordID)
        End Using
        Assert.Null(m_App.GetEntityObject("Contacts", 3))
        ' On the next start a new record gets a new ID, not the deleted one's.
        TestDatabase.Reopen()
        Using form As RecordForm = Open("Contacts|PARAMS(Name=Otto Next)")
            Assert.True(DC(form).Save())
            Assert.Equal(4L, DC(form).RecordID)
        End Using
    End Sub

    <Fact>
    Public Sub UnlinkedCompanyAndCurrencyAreNoChangeAndAreSavedAsNull()
        Using form As RecordForm = Open("Contacts|OPEN:3")
            ' Copies the controls into the entity without saving, so the change string shows what
            ' the form counts as edited.
            DC(form).TransferDataToObject(False)
            Assert.DoesNotContain("Company", DC(form).EntityObject.RecordChangeString())
            Assert.DoesNotContain("Currency", DC(form).EntityObject.RecordChangeString())
        End Using
        Using form As RecordForm = Open("Contacts|PARAMS(Name=Otto Berg)")
            ' The currency list's blank row.
            Field(form, "dcbCurrency").Value = 0
            Assert.True(DC(form).Save())
        End Using
        ' Counts the contacts with neither link; the new record must be among them for the count
        ' to reach 2.
        Assert.Equal(2, CInt(New DataAction(m_App.UserCredentials).ExecuteScalar("SELECT COUNT(*) FROM Zallevia..Contacts WHERE CompanyID IS NULL AND CurrencyTypeID IS NULL")))
        ' A link with a default value (a category's parent: -1 is the top) keeps the control's unlinked value.
        Using form As RecordForm = Open("Attachment Categories|OPEN:3")
            ' Clears the parent link the way the link box's menu would.
            CType(form.Components("lnkParent"), ZalleviaLinkBox).MenuItemClearLink.PerformClick()
            ' Registered after the clear but before Save, which shows a window that OK answers.
            Answer(Reply(DialogResult.OK))
            Assert.True(DC(form).Save())
            ' Drops the handler in case Save showed no window.
            StopAnswering()
        End Using
        ' The stored parent stays -1 rather than NULL.
        Assert.Equal(-1, CInt(New DataAction(m_App.UserCredentials).ExecuteScalar("SELECT ParentID FROM Zallevia..AttachmentCategories WHERE ID = 3")))
    End Sub

    <Fact>
    Public Sub RecordHistoryListsTheSavedChanges()
        Dim listed As New List(Of String)
        Using form As RecordForm = Open("Companies|OPEN:2")
            ' Sets the field through the data control, which updates its control; Save then
            ' records the change in the history.
            DC(form).SetValue("Name", "Contoso")
            Assert.True(DC(form).Save())
            Answer(ListAndReply(listed, DialogResult.Cancel))
            Send(form, "RECORDHISTORY")
        End Using
        ' The history list has no "Name" column, so ListAndReply reads "Changes", formatted as
        ' "Caption: 'old' -> 'new'".
        Assert.Equal({"Company Name: 'Contoso Ltd' -> 'Contoso'"}, listed)
        Answer(Reply(DialogResult.Cancel))
        ' The Idle handler Cancels the history window here, and ShowRecordHistory then returns
        ' False.
        Assert.False(m_App.ShowRecordHistory("Companies", 2))
    End Sub

    <Fact>
    Public Sub ShowDependenciesListsTheRecordsThatReferToTheRecord()
        Dim listed As New List(Of String)
        Using form As RecordForm = Open("Companies|OPEN:1")
            ' Searches the data control's children, grandchildren and great-grandchildren for the
            ' ToolStrip the toolbar is drawn with.
            Dim strip As ToolStrip = DC(form).Controls.OfType(Of Control)().SelectMany(Function(c) c.Controls.Cast(Of Control)()).SelectMany(Function(c) c.Controls.Cast(Of Control)().Concat({c})).OfType(Of ToolStrip)().First()
            Answer(ListAndReply(listed, DialogResult.OK))
            ' Each strip item carries its toolbar tool in Tag, so the tool is found by its key and
            ' clicked as a user would.
            strip.Items.Cast(Of ToolStripItem)().First(Function(i) TypeOf i.Tag Is Infragistics.Win.UltraWinToolbars.ToolBase AndAlso CType(i.Tag, Infragistics.Win.UltraWinToolbars.ToolBase).Key = "SHOW_DEPENDENCIES").PerformClick()
        End Using
        Assert.Equal({"Ann Smith"}, listed)
    End Sub

    <Fact>
    Public Sub FieldsAreReadAndWrittenByName()
        Using form As RecordForm = Open("Companies|OPEN:1")
            Dim dcForm As ZalleviaDataControl = DC(form)
            Assert.Equal("Northwind Traders", dcForm("Name"))
            dcForm.SetValue("Name", "Northwind")
            Assert.Equal("Northwind", Field(form, "txtName").Value)
            Field(form, "txtName").Value = "Northwind Inc"
            Assert.Equal("Northwind Inc", dcForm.GetValue("Name"))
            Assert.Equal("Northwind", dcForm.EntityObject.GetValue("Name"))
            dcForm.TransferDataToObject(False)
            Assert.Equal("Northwind Inc", dcForm.EntityObject.GetValue("Name"))
            dcForm.EntityObject.SetValue("WebSite", "http://northwind.example.org")
            dcForm.RetrieveDataFromObject()
            Assert.Equal("http://northwind.example.org", Field(form, "txtWebSite").Value)
            Assert.Throws(Of ZalleviaDataFieldDoesNotExist)(Function() dcForm.GetValue("Phone"))
        End Using
    End Sub

    <Fact>
    Public Sub TemplatePropertiesAndFieldSecurityConfigureTheFieldControls()
        Dim da As New DataAction(m_App.UserCredentials)
        ' Turns on field-level security for entity 3 and denies WebSite. It also adds a txtCopy
        ' component bound to Name with DisableGEDataTransfer, and gives component 301 a "Firm"
        ' caption and RunMode "New Only".
        da.ExecuteNonQuery("UPDATE Zallevia..Entities SET FieldLevelSecurity = 1 WHERE ID = 3; " &
                           "INSERT INTO Zallevia..EntityFieldPermissions (EntityID, FieldName, UserID, CanRead, CanEdit) VALUES (3, 'WebSite', 0, 0, 0); " &
                           "INSERT INTO Zallevia..FormTemplateComponents (ID, EntityID, Sequence, Name, TypeName, X, Y, Width, Height) VALUES (350, 3, 4, 'txtCopy', 'Zallevia.Framework.WindowsControls.ZalleviaTextBox', 8, 294, 420, 22); " &
                           "INSERT INTO Zallevia..FormTemplateProperties (ComponentID, Name, Value) VALUES (301, 'LabelCaption', 'Firm'), (301, 'RunMode', 'New Only'), " &
                           "(350, 'FieldName', 'Name'), (350, 'DisableGEDataTransfer', '1'), (350, 'LabelCaption', 'Copy')")
        Using form As RecordForm = Open("Companies|OPEN:1")
            Dim name As ZalleviaDataFieldControlBase = Field(form, "txtName")
            Assert.Equal("Firm", name.LabelText)
            ' With RunMode "New Only", the field stays required but its text box is disabled on an
            ' existing record.
            Assert.True(name.Required)
            Assert.False(name.Controls.OfType(Of TextBox)().Single().Enabled)
            ' The denied field is not readable and shows a visible label ending in its field name
            ' in place of the value.
            Assert.False(Field(form, "txtWebSite").Read)
            Assert.Contains(Field(form, "txtWebSite").Controls.OfType(Of Label)(), Function(l) l.Visible AndAlso l.Text.EndsWith("WebSite"))
            Dim copy As ZalleviaDataFieldControlBase = Field(form, "txtCopy")
            Assert.Equal("Copy", copy.LabelText)
            ' Appending "" makes a Nothing value compare equal to "", so either empty form passes.
            Assert.Equal("", copy.Value & "")
            copy.Value = "Other"
            DC(form).TransferDataToObject(False)
            ' The copy's edit is not transferred, so the entity keeps the stored name.
            Assert.Equal("Northwind Traders", DC(form).EntityObject.GetValue("Name"))
            ' Reconfiguring the same record must leave txtName, not txtCopy, as the bound control
            ' for "Name".
            DC(form).Config(m_App.UserCredentials, "Companies|OPEN:1")
            Assert.Same(name, DC(form).BoundControls("Name"))
            ' Detaching the copy from the data control must not unbind txtName either.
            copy.DataControl = Nothing
            Assert.Same(name, DC(form).BoundControls("Name"))
        End Using
    End Sub

    <Fact>
    Public Sub WarningsOfTheLoadedRecordReachTheUser()
        Dim titles As New List(Of String)
        Using form As RecordForm = Open("Companies|OPEN:1")
            ' An empty name is invalid, so Save shows one warning window, titled "Company", and
            ' returns False.
            DC(form).SetValue("Name", "")
            Answer(Sub(f)
                       titles.Add(f.Text)
                       f.DialogResult = DialogResult.OK
                   End Sub)
            Assert.False(DC(form).Save())
        End Using
        Assert.Equal({"Company"}, titles)
    End Sub

    <Fact>
    Public Sub NewFromTemplateShowsTheTemplatesEmail()
        Using form As RecordForm = Open("Contacts|OPEN:1")
            ' The save-as-template dialog is answered by NameTheTemplate, and the
            ' new-from-template dialog by PickTheTemplate.
            Answer(AddressOf NameTheTemplate)
            RecordToolbarTests.Click(DC(form), "SAVE_AS_TEMPLATE")
            ' The template is applied to a blank record, so the email shown must come from the
            ' template.
            DC(form).NewRecord()
            Answer(AddressOf PickTheTemplate)
            RecordToolbarTests.Click(DC(form), "NEW_FROM_TEMPLATE")
            Assert.Equal("ann.smith@example.com", CType(form.Components("emlContact").Controls("Email"), ZalleviaTextBox).Value)
        End Using
    End Sub

    Private Shared Sub NameTheTemplate(ByVal Dialog As Form)
        Dialog.Controls("txtName").Text = "Oslo prospect"
        ' Clicks the dialog's accept button, so the dialog closes the way its OK would.
        Dialog.AcceptButton.PerformClick()
    End Sub

    Private Shared Sub PickTheTemplate(ByVal Dialog As Form)
        For Each c As Control In Dialog.Controls
            ' FindStringExact gives -1 when the name is absent, which leaves nothing selected.
            If TypeOf c Is ListBox Then CType(c, ListBox).SelectedIndex = CType(c, ListBox).FindStringExact("Oslo prospect")
        Next
        Dialog.AcceptButton.PerformClick()
    End Sub

    <Fact>
    Public Sub ToolbarShortcutsHoldWhereverTheFocusIs()
        Using form As RecordForm = RecordForm.Create(m_App, "Contacts|OPEN:1")
            ' The form itself is the first modal window here. It is handed to
            ' PressSaveAndNewInThePhonesGrid, and the next window shown is cancelled.
            Answer(AddressOf PressSaveAndNewInThePhonesGrid, Reply(DialogResult.Cancel))
            ' Blocks until CloseForm sets the form's DialogResult.
            form.ShowDialog()
            ' Removes the handler should the second window never have shown.
            StopAnswering()
            ' -1 shows that Save and New ran and left an unsaved record, although the grid had the
            ' focus.
            Assert.Equal(-1L, DC(form).RecordID)
        End Using
    End Sub

    ''' <summary>Presses Save and New's Ctrl+N in the Phones grid, whose own menu has Ctrl+N too; then closes the form.</summary>
    Private Shared Sub PressSaveAndNewInThePhonesGrid(ByVal Form As Form)
        ' Page 2 is selected so the Phones grid is visible and can take the focus.
        CType(CType(Form, RecordForm).Components("tabContact"), System.Windows.Forms.TabControl).SelectedIndex = 2
        CType(CType(Form, RecordForm).Components("subPhones"), ZalleviaSubType).flexSubType.Focus()
        TypeKeys(Form, "^n")
        ' The timer ticks on the UI thread after 500 ms, which gives the keys time to be handled
        ' before the form closes. Tag carries the form to the shared handler.
        Dim closer As New Timer With {.Interval = 500, .Tag = Form}
        AddHandler closer.Tick, AddressOf CloseForm
        closer.Start()
    End Sub

    Private Shared Sub CloseForm(ByVal sender As Object, ByVal e As EventArgs)
        Dim closer As Timer = CType(sender, Timer)
        ' Disposing the timer stops it, so the form is closed only once.
        closer.Dispose()
        CType(closer.Tag, Form).DialogResult = DialogResult.Cancel
    End Sub

    <Fact>
    Public Sub RefusedCreateIsToldOnceAndGivesNoForm()
        ' Up to four windows are answered, but only one title is expected, so a refused create
        ' must tell the user just once.
        Dim titles As List(Of String) = Answer(Reply(DialogResult.OK), Reply(DialogResult.OK), Reply(DialogResult.OK), Reply(DialogResult.OK))
        ' A create that is refused gives Nothing in place of a form.
        Assert.Null(RecordForm.Create(m_App, "Currency Types|PARAMS(Name=GBP)"))
        StopAnswering()
        Assert.Equal({"Data Browser"}, titles)
    End Sub

    <Fact>
    Public Sub SubTypeRecordDialogKeepsTheChangesOnOKAndUndoesThemOnCancel()
        Dim phone As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", 1).SubTypes("Contact Phones")(0)
        ' Fills in the number, then presses OK for numbers starting with "1" and Cancel for
        ' others. "111" takes OK and "222" takes Cancel.
        Dim edit As Func(Of String, Action(Of Form)) = Function(Number) Sub(f)
                                                                            Field(CType(f, RecordForm), "txtNumber").Value = Number
                                                                            Dim buttons As ZalleviaDataControl = DC(CType(f, RecordForm))
                                                                            If Number.StartsWith("1") Then buttons.cmdOK.PerformClick() Else buttons.cmdCancel.PerformClick()
                                                                        End Sub
        Answer(edit("111"))
        ' OK keeps the edit on the phone entity.
        Assert.Equal(DialogResult.OK, m_App.DisplaySubTypeEntityRecordDialog(phone, "Phone", Nothing))
        Assert.Equal("111", phone.GetValue("Number"))
        Answer(edit("222"))
        ' Cancel undoes the "222" edit, so "111" remains.
        Assert.Equal(DialogResult.Cancel, m_App.DisplaySubTypeEntityRecordDialog(phone, "Phone", Nothing))
        Assert.Equal("111", phone.GetValue("Number"))
    End Sub

    <Fact>
    Public Sub RichTextKeepsItsStoredFormattingOnTheRecordFormAndWhenSaved()
        Using form As RecordForm = Open("Documents|OPEN:1")
            Dim box As RichTextBox = CType(form.Components("rtbBody"), ZalleviaRichTextBox).RichTextBox
            ' Selects the 9 characters of "Northwind" to test that the stored bold formatting was
            ' loaded.
            box.Select(box.Text.IndexOf("Northwind"), 9)
            Assert.True(box.SelectionFont.Bold)
            Field(form, "txtTitle").Value = "Welcome"
            Assert.True(DC(form).Save())
        End Using
        Dim body As String = CStr(m_App.GetEntityObject("Documents", 1).GetValue("Body"))
        ' After a save that changed only the title, the stored body must still hold its RTF font
        ' name and bold markers.
        Assert.Contains(New FontFamily("Arial").Name, body)
        Assert.Contains("\b", body)
    End Sub

End Class
