Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

''' <summary>The link box (F8), the sub-type grid (F9) and the attachments control (F10) on a form, bound to sample records.</summary>
Public Class LinkSubTypeAttachmentTests
    Implements IDisposable

    Private ReadOnly m_App As ZalleviaApplication
    ''' <summary>
    ''' One form per test instance; components are docked onto it and Dispose releases it after each
    ''' test, since xUnit disposes the instance.
    ''' </summary>
    Private ReadOnly m_Form As New Form With {.ClientSize = New Size(640, 400)}

    Public Sub New()
        TestDatabase.Fresh()
        ' SQLLogin is set for this application only; the other applications built below for users
        ' 2 and 3 go without it.
        m_App = New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "Zallevia", .SQLLogin = "tester"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form also disposes the controls still on it, so each test's components go
        ' with it.
        m_Form.Dispose()
    End Sub

    ''' <summary>Puts the component on the form and configures it on the record with the template's properties (name, value, …).</summary>
    Private Function Host(Of T As {Control, IFormComponent})(ByVal Component As T, ByVal GE As ZalleviaGenericEntityBase, ByVal ParamArray Properties() As String) As T
        Component.Dock = DockStyle.Fill
        m_Form.Controls.Add(Component)
        Dim context As New ZalleviaFormTemplateContext(GE)
        ' Properties come as name, value pairs taken two at a time, so an odd count would read
        ' past the end of the array.
        For i As Integer = 0 To Properties.Length - 1 Step 2
            context.Properties.AddProperty(Properties(i), Properties(i + 1))
        Next
        ' Configuration runs only after every pair is in the context, together with the record.
        Component.FormComponentConfig(context)
        Return Component
    End Function

    ''' <summary>Shows the form and lets it paint until the condition holds.</summary>
    Private Sub ShowUntil(ByVal Condition As Func(Of Boolean))
        m_Form.Show()
        Dim until As Date = Date.Now.AddSeconds(10)
        ' DoEvents pumps the form's message queue so queued work can run; after 10 seconds the
        ' loop ends anyway and the following asserts fail instead.
        Do Until Condition() OrElse Date.Now > until
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Shared Function CallPrivate(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        ' Calls non-public instance methods such as OnKeyDown or event handlers by name; GetMethod
        ' by name alone throws if the name is overloaded, and a missing name leaves Nothing to
        ' invoke.
        Return Target.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, Args)
    End Function

    ''' <summary>The key pressed in the control.</summary>
    Private Shared Sub Press(ByVal Target As Control, ByVal Key As Keys)
        ' Only OnKeyDown is raised, with no KeyPress or KeyUp, so only key handling done there
        ' runs.
        CallPrivate(Target, "OnKeyDown", New KeyEventArgs(Key))
    End Sub

    Private Function Payments(ByVal GE As ZalleviaGenericEntityBase) As String
        ' Sequence is joined with & rather than CStr, so Nothing becomes an empty string.
        Return String.Join(",", GE.SubTypes("Contact Payments").Select(Function(p) p.GetValue("Sequence") & "=" & CStr(p.GetValue("Reference"))))
    End Function

    <Fact>
    Public Sub LinkBoxClearsResolvesATypedIdThroughTheHiddenFilterAndFollowsTheLinkedRecord()
        Dim ge As ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", 1)
        ' Company 2 exists (Contoso Ltd) yet is refused below while company 1 is accepted, so the
        ' hidden filter narrows which typed IDs resolve.
        Dim link As ZalleviaLinkBox = Host(New ZalleviaLinkBox, ge, "FieldName", "CompanyID", "EntityName", "Companies", "HiddenFilter", "WebSite IS NOT NULL")
        link.BoundControlConfig()
        m_Form.Show()
        Assert.Equal("Northwind Traders", link.txtLink.Text)
        ' Delete in the text box clears the link to -1.
        Press(link.txtLink, Keys.Delete)
        Assert.Equal(-1L, link.RecordID)

        link.txtLink.Text = "2"
        Dim message As List(Of String) = Answer(Sub(f) f.Close())
        Press(link.txtLink, Keys.Enter)
        Assert.Equal({"No Record Found"}, message)
        Assert.Equal(-1L, link.RecordID)
        link.txtLink.Text = "1"
        Press(link.txtLink, Keys.Enter)
        Assert.Equal(1L, link.RecordID)

        ' Opens exactly one record form; the company is then renamed and saved through a separate
        ' object.
        link.MenuItemOpen.PerformClick()
        Dim opened As RecordForm = System.Windows.Forms.Application.OpenForms.OfType(Of RecordForm)().Single()
        Dim company As ZalleviaGenericEntityBase = m_App.GetEntityObject("Companies", 1)
        company.SetValue("Name", "Northwind Ltd")
        Assert.True(company.Save(True))
        opened.Dispose()
        ' Once the opened form is disposed the box shows the new name, and TransferDataToObject
        ' writes it into the record's CompanyID_Name.
        Assert.Equal("Northwind Ltd", link.txtLink.Text)
        link.TransferDataToObject(False)
        Assert.Equal("Northwind Ltd", ge.GetValue("CompanyID_Name"))

        ' Leaving the box with the pointer over Clear looks the text up later, on the form's thread.
        Press(link.txtLink, Keys.Delete)
        link.txtLink.Text = "1"
        Dim lookupThread As Integer = -1
        ' Keeps the ID of the thread that raised RecordIDChanged so the assert can check the
        ' delayed lookup ran on the test's own, form-owning thread.
        AddHandler link.RecordIDChanged, Sub(s, o, n) lookupThread = Threading.Thread.CurrentThread.ManagedThreadId
        CallPrivate(link.cmdClear, "OnMouseEnter", EventArgs.Empty)
        CallPrivate(link.txtLink, "OnLeave", EventArgs.Empty)
        ' Pumps messages until the delayed lookup sets ID 1.
        ShowUntil(Function() link.RecordID = 1L)
        Assert.Equal("Northwind Ltd", link.txtLink.Text)
        Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, lookupThread)
    End Sub

    <Fact>
    Public Sub LinkBoxFindLinksTheRecordChosenInTheFindDialog()
        Dim link As ZalleviaLinkBox = Host(New ZalleviaLinkBox, m_App.GetEntityObject("Contacts", 1), "FieldName", "CompanyID", "EntityName", "Companies")
        link.BoundControlConfig()
        m_Form.Show()
        ' The answer selects the Contoso Ltd row in the dialog's only grid and closes it with OK;
        ' F3 is what opens that dialog.
        Dim listed As List(Of String) = Answer(Sub(f)
                                                   Dim grid As DataGridView = f.Controls.OfType(Of DataGridView)().Single()
                                                   grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("Name").Value) = "Contoso Ltd").Cells(0)
                                                   f.DialogResult = DialogResult.OK
                                               End Sub)
        Press(link.txtLink, Keys.F3)
        Assert.Equal(2L, link.RecordID)
        Assert.Equal("Contoso Ltd", link.RecordName)
    End Sub

    <Fact>
    Public Sub SubTypeGridShowsMovesClonesEditsAndDeletesTheSubRecordsThatAreSavedWithTheRecord()
        Dim ge As ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", 1)
        Dim grid As ZalleviaSubType = Host(New ZalleviaSubType, ge, "SubTypeName", "Contact Payments")
        Dim flex As C1.Win.C1FlexGrid.C1FlexGrid = grid.flexSubType
        ' Waits for a data row; row 0 is the header row.
        ShowUntil(Function() flex.Rows.Count > 1)
        ' Skip(1) leaves out column 0, which holds no field.
        Assert.Equal({"Reference", "PaidOn", "Amount"}, flex.Cols.Skip(1).Select(Function(c) c.Name))
        Assert.Equal("INV-1001", flex(1, 1))
        ' Amount's format follows the record's currency type: setting CurrencyTypeID to 2 switches
        ' it to the euro format without reloading the grid.
        Assert.Equal("$#,##0.00", flex.Cols(3).Format)
        ge.SetValue("CurrencyTypeID", 2)
        Assert.Equal("#,##0.00 €", flex.Cols(3).Format)

        ' Row 1 holds INV-1001, so moving row 2 to the top leaves INV-1001 in row 2; the clone in
        ' row 3 becomes INV-1003 and deleting row 2 yields the saved 1=INV-1002,2=INV-1003.
        flex.Row = 2
        grid.mnuMoveToTop.PerformClick()
        grid.mnuClone.PerformClick()
        Assert.Equal("3 items", grid.sbarPanelCount.Text)
        grid.InPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode
        Assert.Equal(ZalleviaSubType.STInPlaceEditMode.AllowEditMode, grid.InPlaceEditMode)
        flex.Select(3, 1)
        flex.StartEditing()
        flex.Controls.OfType(Of TextBox).Single().Text = "INV-1003"
        flex.Row = 2
        grid.DoDelete(False)
        ' Pushes the grid's rows into the record so Save writes them.
        grid.TransferDataToObject(False)
        Assert.True(ge.Save(True))

        Assert.Equal("1=INV-1002,2=INV-1003", Payments(m_App.GetEntityObject("Contacts", 1)))

        ' An amount too large to set is reported and not kept queued for the next row.
        grid.InPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.AllowEditMode
        Dim reported As List(Of String) = Answer(Sub(f) f.Close())
        ' A 1 followed by thirty zeros is too large for Amount; leaving the row raises one report,
        ' and nothing may stay pending for row 2.
        TypeInCell(flex, 1, 3, "1" & New String("0"c, 30), False)
        flex.Row = 2
        Assert.Equal(1, reported.Count)
        Assert.Equal(0, grid.PendingChanges.Count)
        grid.InPlaceEditMode = ZalleviaSubType.STInPlaceEditMode.NoEditMode
        ' A row that a BeforeDelete handler keeps stays; the grid's own row delete leaves the deleting to DoDelete.
        Dim keep As ZalleviaSubType.BeforeDeleteEventHandler = Sub(ByRef i As Integer, ByRef cancel As Boolean, ByRef ask As Boolean) cancel = True
        AddHandler grid.BeforeDelete, keep
        flex.Row = 1
        grid.DoDelete(False)
        Assert.Equal("2 items", grid.sbarPanelCount.Text)
        RemoveHandler grid.BeforeDelete, keep
        ' OK answers the prompt from DoDelete; the grid's own deleting event is cancelled, and the
        ' payments drop by exactly one.
        Answer(Sub(f) f.DialogResult = DialogResult.OK)
        ' The flex grid is cast to DataGridView to build the row argument for its non-public
        ' OnUserDeletingRow.
        Dim own As New DataGridViewRowCancelEventArgs(CType(flex, DataGridView).Rows(0))
        CallPrivate(flex, "OnUserDeletingRow", own)
        Assert.True(own.Cancel)
        Assert.Equal(1, ge.SubTypes("Contact Payments").Count)

        ' A user who may not add payments cannot clone one with Ctrl+Shift+C.
        Call New DataAction(m_App.UserCredentials).ExecuteNonQuery("INSERT INTO EntityPermissions (EntityID, UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing) VALUES (162, 3, 0, 1, 1, 1, 1)")
        ' The first grid goes so the second takes the form alone.
        grid.Dispose()
        Dim viewer As New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 3, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
        Dim noCreate As ZalleviaSubType = Host(New ZalleviaSubType, viewer.GetEntityObject("Contacts", 1), "SubTypeName", "Contact Payments")
        ShowUntil(Function() noCreate.flexSubType.Rows.Count > 1)
        noCreate.flexSubType.Row = 1
        Dim refused As List(Of String) = Answer(Sub(f) f.Close())
        ' Ctrl+Shift+C clones the current row; here it yields exactly one refusal and the count
        ' stays at 2 items.
        Press(noCreate.flexSubType, Keys.Control Or Keys.Shift Or Keys.C)
        Assert.Equal(1, refused.Count)
        Assert.Equal("2 items", noCreate.sbarPanelCount.Text)
    End Sub

    <Fact>
    Public Sub PhonesGridEditsTheTypeInPlaceFromItsListButNotTheNumberThatFieldSecurityKeeps()
        Dim ge As ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", 1)
        Dim grid As ZalleviaSubType = Host(New ZalleviaSubType, ge, "SubTypeName", "Contact Phones")
        Dim flex As C1.Win.C1FlexGrid.C1FlexGrid = grid.flexSubType
        ShowUntil(Function() flex.Rows.Count > 1)
        Dim type As C1.Win.C1FlexGrid.Column = flex.Cols.Single(Function(c) c.Name = "PhoneType")
        ' PhoneType gets a drop-down from the field's values, and Number is not editable before
        ' edit mode is even switched on.
        Assert.Equal("|Home|Work|Mobile", type.ComboList)
        Assert.False(flex.Cols.Single(Function(c) c.Name = "Number").AllowEditing)
        ' Turns in-place editing on; the combo is set to Home, and moving to row 2 commits it to
        ' the first phone record.
        grid.tbarButtonInPlaceEdit.PerformClick()
        flex.Select(1, type.Index)
        flex.StartEditing()
        flex.Controls.OfType(Of ComboBox)().Single().Text = "Home"
        flex.Select(2, type.Index)
        Assert.Equal("Home", ge.SubTypes("Contact Phones")(0).GetValue("PhoneType"))
    End Sub

    ''' <summary>Shows the record form on the tab page of the sub-type grid and lets the grid load; gives the grid.</summary>
    Private Shared Function OpenGrid(ByVal Form As RecordForm, ByVal Page As String, ByVal Grid As String) As ZalleviaSubType
        Form.Show()
        ' Selecting the tab shows the page holding the grid; the loop then waits up to 10 seconds
        ' for a data row, spinning on DoEvents without sleeping.
        CType(Form.Components("tabContact"), System.Windows.Forms.TabControl).SelectedTab = CType(Form.Components(Page), TabPage)
        Dim subType As ZalleviaSubType = CType(Form.Components(Grid), ZalleviaSubType)
        Dim until As Date = Date.Now.AddSeconds(10)
        Do Until subType.flexSubType.Rows.Count > 1 OrElse Date.Now > until
            System.Windows.Forms.Application.DoEvents()
        Loop
        Return subType
    End Function

    ''' <summary>A field's values in contact 1's saved records of the sub-type, in their order.</summary>
    Private Function SavedValues(ByVal SubType As String, ByVal Field As String) As List(Of String)
        Dim values As New List(Of String)
        ' Loads contact 1 anew each call, so the values are the stored ones, not the open form's;
        ' InvariantCulture keeps the decimal point independent of the machine's culture.
        For Each record As ZalleviaGenericEntityBase In m_App.GetEntityObject("Contacts", 1).SubTypes(SubType)
            values.Add(Convert.ToString(record.GetValue(Field), Globalization.CultureInfo.InvariantCulture))
        Next
        Return values
    End Function

    ''' <summary>Fills the new phone's dialog with a second Work number (the type's default) and saves it.</summary>
    Private Shared Sub NewWorkPhone(ByVal Dialog As Form)
        ' Only the number is filled in; the type keeps its default.
        CType(CType(Dialog, RecordForm).Components("txtNumber"), ZalleviaDataFieldControlBase).Value = "425-555-0777"
        CType(CType(Dialog, RecordForm).DataControl, ZalleviaDataControl).cmdOK.PerformClick()
    End Sub

    ''' <summary>Types Text into the cell's editor; then Enter, as the keyboard's message reaches the editor, when asked.</summary>
    Private Shared Sub TypeInCell(ByVal Flex As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String, ByVal PressEnter As Boolean)
        Flex.Select(Row, Col)
        Flex.StartEditing()
        Dim editor As TextBox = Nothing
        ' The last TextBox among the grid's child controls is taken as the editor; if none is
        ' open, editor stays Nothing.
        For Each c As Control In Flex.Controls
            If TypeOf c Is TextBox Then editor = CType(c, TextBox)
        Next
        editor.Text = Text
        If Not PressEnter Then Return
        ' &H100 is WM_KEYDOWN; PreProcessMessage lets the editor handle Enter as the keyboard path
        ' would, and only if it does not is OnKeyDown called directly; either way Enter must close
        ' the editor.
        Dim key As Message = Message.Create(editor.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
        If Not editor.PreProcessMessage(key) Then CallPrivate(editor, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.True(editor.IsDisposed)
    End Sub

    <Fact>
    Public Sub PhonesSortedByTypeKeepEqualTypesInOrderSoDeleteRemovesThePhoneShown()
        ' The form opens from a command line like those parsed elsewhere, and Using disposes it
        ' before the saved values are read.
        Using form As RecordForm = RecordForm.Create(m_App, "Contacts|OPEN:1")
            Dim grid As ZalleviaSubType = OpenGrid(form, "pagePhones", "subPhones")
            Dim flex As C1.Win.C1FlexGrid.C1FlexGrid = grid.flexSubType
            ' The answer fills in and saves the new-phone dialog that the New menu item opens.
            Answer(AddressOf NewWorkPhone)
            grid.mnuNew.PerformClick()
            ' Type ascending, descending, ascending: the two Work phones are sorted as the records are.
            For i As Integer = 1 To 3
                ' Column 1 with row -1 is a header click on the type column.
                CallPrivate(flex, "OnColumnHeaderMouseClick", New DataGridViewCellMouseEventArgs(1, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
            Next
            For r As Integer = 1 To flex.Rows.Count - 1
                ' The new number's row is found after sorting, so DoDelete must remove that same
                ' record.
                If CStr(flex(r, 2)) = "425-555-0777" Then flex.Row = r
            Next
            grid.DoDelete(False)
            Assert.True(CType(form.DataControl, ZalleviaDataControl).Save())
        End Using
        Assert.Equal({"425-555-0199", "425-555-0100"}, SavedValues("Contact Phones", "Number"))
    End Sub

    <Fact>
    Public Sub EnterEndsAnEditInTheLastRowAndAnEditLeftOpenIsDroppedNotWrittenToAnotherRow()
        Using form As RecordForm = RecordForm.Create(m_App, "Contacts|OPEN:1")
            Dim grid As ZalleviaSubType = OpenGrid(form, "pagePayments", "subPayments")
            Dim flex As C1.Win.C1FlexGrid.C1FlexGrid = grid.flexSubType
            grid.tbarButtonInPlaceEdit.PerformClick()
            ' 83 is typed into row 2's Amount, committed with Enter and saved.
            TypeInCell(flex, 2, 3, "83", True)
            Assert.True(CType(form.DataControl, ZalleviaDataControl).Save())
            ' Edit In Place switched off while the editor is still open.
            grid.tbarButtonInPlaceEdit.PerformClick()
            ' 99 stays in an open editor while edit mode is toggled and the row moves to 1; it
            ' must neither be saved nor land in row 1, so Amounts stay 1250 and 83.
            TypeInCell(flex, 2, 3, "99", False)
            grid.tbarButtonInPlaceEdit.PerformClick()
            flex.Row = 1
            grid.tbarButtonInPlaceEdit.PerformClick()
            flex.Row = 2
            Assert.True(CType(form.DataControl, ZalleviaDataControl).Save())
        End Using
        Assert.Equal({"1250", "83"}, SavedValues("Contact Payments", "Amount"))
    End Sub

    <Fact>
    Public Sub AttachmentsShowTheRecordsFilesByCategoryAndTakeDroppedFilesIntoTheChosenCategory()
        ' No property pairs; the control works from the record alone.
        Dim control As ZalleviaAttachmentsControl = Host(New ZalleviaAttachmentsControl, m_App.GetEntityObject("Contacts", 1))
        ShowUntil(Function() control.lstMain.Items.Count > 0)
        Dim root As TreeNode = control.tvwCategory.Nodes(0)
        ' The root's children are the categories; with the root selected both files are listed,
        ' with Contracts only Agreement.txt.
        Assert.Equal({"Contracts", "Correspondence"}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal(2, control.lstMain.Items.Count)
        control.tvwCategory.SelectedNode = root.Nodes(0)
        Assert.Equal({"Agreement.txt"}, control.lstMain.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

        ' The GUID makes the name unique so Single below finds just the dropped file.
        Dim file As String = Path.Combine(Path.GetTempPath(), "Offer " & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "Our offer")
        Dim drop As New DataObject(DataFormats.FileDrop, New String() {file})
        ' Calls the drop handler directly with a FileDrop object while Contracts is selected, so
        ' the file lands in category 1.
        CallPrivate(control, "lstMain_DragDrop", control.lstMain, New DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        ' Deleting the source right after the drop shows its content was taken in during the drop.
        IO.File.Delete(file)

        ' Still 2 items because the list shows only Contracts: Agreement.txt and the new file.
        Assert.Equal(2, control.lstMain.Items.Count)
        Dim added As ListViewItem = control.lstMain.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = Path.GetFileName(file))
        Dim attachments As New ZalleviaAttachments(m_App, "Contacts", 1)
        Assert.Equal(1L, CLng(attachments.Attachments.Select("ID = " & CLng(added.Tag))(0)("CategoryID")))
        Dim saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' GetAttachmentFile writes to the path given and returns that same path.
        Assert.Equal(saved, attachments.GetAttachmentFile(CLng(added.Tag), saved))
        Assert.Equal("Our offer", IO.File.ReadAllText(saved))
        IO.File.Delete(saved)

        ' Content dropped as a virtual file (a mail's attachment) is kept byte for byte.
        Dim descriptor(591) As Byte
        ' The file name is copied into the descriptor buffer; with the FileContents stream this
        ' forms a drop of a file that exists on no disk.
        Text.Encoding.ASCII.GetBytes("Quote " & Guid.NewGuid().ToString("N") & ".txt").CopyTo(descriptor, 76)
        Dim virtualDrop As New DataObject()
        virtualDrop.SetData("FileGroupDescriptor", New MemoryStream(descriptor))
        virtualDrop.SetData("FileContents", New MemoryStream(Text.Encoding.ASCII.GetBytes("Our quote")))
        CallPrivate(control, "lstMain_DragDrop", control.lstMain, New DragEventArgs(virtualDrop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Dim quote As ListViewItem = control.lstMain.Items.Cast(Of ListViewItem).Single(Function(i) i.Text.Contains("Quote "))
        Assert.Equal(saved, New ZalleviaAttachments(m_App, "Contacts", 1).GetAttachmentFile(CLng(quote.Tag), saved))
        Assert.Equal("Our quote", IO.File.ReadAllText(saved))
        IO.File.Delete(saved)
    End Sub

    <Fact>
    Public Sub NewCategoryFromTheRecordDialogIsSavedUnderTheSelectedCategory()
        Dim control As ZalleviaAttachmentsControl = Host(New ZalleviaAttachmentsControl, m_App.GetEntityObject("Contacts", 1))
        ShowUntil(Function() control.lstMain.Items.Count > 0)
        ' Nodes(0).Nodes(1) is Correspondence, which already holds Letters, so the new category
        ' follows it.
        control.tvwCategory.SelectedNode = control.tvwCategory.Nodes(0).Nodes(1)
        Answer(Sub(f)
                   Dim dialog As RecordForm = CType(f, RecordForm)
                   CType(dialog.Components("txtName"), ZalleviaDataFieldControlBase).Value = "E-mails"
                   CType(dialog.DataControl, ZalleviaDataControl).cmdOK.PerformClick()
               End Sub)
        control.mnuNewCat.PerformClick()
        Assert.Equal({"Letters", "E-mails"}, control.tvwCategory.Nodes(0).Nodes(1).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        ' Stored with ParentID 2, the category that was selected.
        Dim saved As ZalleviaAttachmentCategory = New ZalleviaAttachments(m_App, "Contacts", 1).GetAllCategories()(1).Children(0)
        Assert.Equal("E-mails", saved.Name)
        Assert.Equal(2L, saved.ParentID)
    End Sub

    <Fact>
    Public Sub DeletePromptOnTheRecordFormDeletesTheAttachmentThatWasChosen()
        Using form As RecordForm = RecordForm.Create(m_App, "Contacts|OPEN:1")
            form.Show()
            CType(form.Components("tabContact"), System.Windows.Forms.TabControl).SelectedTab = CType(form.Components("pageAttachments"), TabPage)
            Dim control As ZalleviaAttachmentsControl = CType(form.Components("attContact"), ZalleviaAttachmentsControl)
            Dim until As Date = Date.Now.AddSeconds(10)
            Do Until control.lstMain.Items.Count > 1 OrElse Date.Now > until
                System.Windows.Forms.Application.DoEvents()
            Loop
            ' Only Thank you.txt is selected, so answering Yes to the prompt deletes that one
            ' file.
            For Each item As ListViewItem In control.lstMain.Items
                item.Selected = (item.Text = "Thank you.txt")
            Next
            Answer(Sub(f) f.DialogResult = DialogResult.Yes)
            control.mnuDeleteAttachment.PerformClick()
        End Using
        Assert.Equal({"Agreement.txt"}, New ZalleviaAttachments(m_App, "Contacts", 1).Attachments.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Name"))))
    End Sub

    <Fact>
    Public Sub UpdatingAnAttachmentOfACategoryThatTracksVersionsKeepsItsEarlierContent()
        Dim attachments As New ZalleviaAttachments(m_App, "Contacts", 1)
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "Second version")
        ' Both attachments get the same 14 bytes ('Second version' in UTF-8), yet only attachment
        ' 1 gets a version row, holding its earlier 52-byte content.
        Assert.True(attachments.UpdateFile(1, file))
        Assert.True(attachments.UpdateFile(2, file))
        IO.File.Delete(file)
        Dim versions As DataTable = New DataAction(m_App.UserCredentials).GetDataTable("SELECT AttachmentID, BlobSize FROM Zallevia..AttachmentVersions")
        Assert.Equal({"1=52"}, versions.Rows.Cast(Of DataRow)().Select(Function(r) r(0) & "=" & r(1)))
        Assert.Equal(14, CInt(attachments.Attachments.Select("ID = 1")(0)("BlobSize")))
    End Sub

    <Fact>
    Public Sub UserWhoMayOnlyReadAttachmentsIsOfferedOnlyOpenAndSave()
        Dim reader As New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 2, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
        Dim control As ZalleviaAttachmentsControl = Host(New ZalleviaAttachmentsControl, reader.GetEntityObject("Contacts", 1))
        ShowUntil(Function() control.lstMain.Items.Count > 0)
        ' OnPopup is raised by hand so the menu sets each item's visibility as when it opens.
        CallPrivate(control.cMnuList, "OnPopup", EventArgs.Empty)
        Assert.Equal({"Open Attachment", "Save Attachment"}, control.cMnuList.MenuItems.Cast(Of MenuItem)().Where(Function(m) m.Visible).Select(Function(m) m.Text))

        ' Nor may this user add attachments by dropping files.
        Dim file As String = Path.Combine(Path.GetTempPath(), "Offer " & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "Our offer")
        Dim refused As List(Of String) = Answer(Sub(f) f.Close())
        CallPrivate(control, "lstMain_DragDrop", control.lstMain, New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        IO.File.Delete(file)
        ' Exactly one refusal, and read as user 1 the record still has 2 attachments.
        Assert.Equal(1, refused.Count)
        Assert.Equal(2, New ZalleviaAttachments(m_App, "Contacts", 1).Attachments.Rows.Count)

        ' A user who may not read attachments cannot open one by double-clicking it.
        Call New DataAction(m_App.UserCredentials).ExecuteNonQuery("INSERT INTO EntityPermissions (EntityID, UserID, CanCreate, CanRead, CanEdit, CanDelete, AllowInPlaceEditing) VALUES (161, 3, 0, 0, 0, 0, 0)")
        control.Dispose()
        ' Where opening attachment 1 would put its copy; it is deleted first so its absence
        ' afterwards shows nothing was opened.
        Dim opened As String = Path.Combine(Path.GetTempPath(), "Zallevia Attachments", "1", "Agreement.txt")
        If IO.File.Exists(opened) Then IO.File.Delete(opened)
        Dim other As New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 3, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
        Dim blind As ZalleviaAttachmentsControl = Host(New ZalleviaAttachmentsControl, other.GetEntityObject("Contacts", 1))
        ShowUntil(Function() blind.lstMain.Items.Count > 0)
        Answer(Sub(f) f.Close())
        CallPrivate(blind, "lstMain_DoubleClick", blind.lstMain, EventArgs.Empty)
        StopAnswering()
        Assert.False(IO.File.Exists(opened))
    End Sub

End Class
