Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.Reporting
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls

''' <summary>The record toolbar's print, template, list, notes and alerts tools, clicked on a contact's record form.</summary>
Public Class ToolbarDialogsTests
    Implements IDisposable

    ''' <summary>
    ''' The SQLLogin given here is the name that a note saved by these tests shows after "Created
    ''' By:". The same credentials feed the data control and the Query helper, so both work on the
    ''' one test database.
    ''' </summary>
    Private ReadOnly m_Credentials As New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "Zallevia", .SQLLogin = "tester"}
    Private ReadOnly m_Form As New Form With {.ShowInTaskbar = False, .Width = 900}
    Private ReadOnly m_DC As New ZalleviaDataControl With {.Dock = DockStyle.Top}

    Public Sub New()
        ' xUnit builds a new instance of this class for each Fact, so every test starts on its own
        ' freshly built database.
        TestDatabase.Fresh()
        m_Form.Controls.Add(m_DC)
        ' Each test begins with the data control placed on a shown form.
        m_Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form also disposes the controls on it, m_DC among them.
        m_Form.Dispose()
    End Sub

    ''' <summary>Runs Action; each modal window it opens goes to the next handler, which closes it.</summary>
    Private Shared Sub WithDialogs(ByVal Action As Action, ByVal ParamArray Handlers As Action(Of Form)())
        ' Answer is called before Action runs, so the handlers are in place when the first modal
        ' window opens.
        Dim seen As List(Of String) = Answer(Handlers)
        Try
            Action()
        Finally
            ' This sits in Finally so that a failing Action still stops the answering and no
            ' handler stays active into the next test.
            StopAnswering()
        End Try
        ' The test fails unless seen holds one entry per handler given. A dialog the action never
        ' opened is therefore caught here and does not pass silently.
        Assert.Equal(Handlers.Length, seen.Count)
    End Sub

    ''' <summary>Clicks the record toolbar's button for the tool, as the user does.</summary>
    Private Sub Click(ByVal Key As String)
        ' This takes the first ToolStrip met in a depth-first search of the data control's
        ' children.
        Dim strip As ToolStrip = Find(Of ToolStrip)(m_DC)
        ' Each strip item carries its toolbar tool in Tag, and the item is matched on that tool's
        ' Key. First throws if no item has the key, which fails the test at once.
        strip.Items.Cast(Of ToolStripItem)().First(Function(b) TypeOf b.Tag Is Infragistics.Win.UltraWinToolbars.ToolBase AndAlso CType(b.Tag, Infragistics.Win.UltraWinToolbars.ToolBase).Key = Key).PerformClick()
    End Sub

    ''' <summary>
    ''' The search is depth-first in Controls order. A child of type T is returned without looking
    ''' inside it; otherwise its own children are searched. It returns Nothing when no control
    ''' matches.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal Parent As Control) As T
        For Each c As Control In Parent.Controls
            Dim found As T = If(TypeOf c Is T, CType(c, T), Find(Of T)(c))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>The caption and value of each line that the report wizard's selected report prints.</summary>
    Friend Shared Function ReportLines(ByVal Wizard As Form) As List(Of String())
        ' This reads the non-public instance method ReportLines of ReportWizardForm by reflection,
        ' so Wizard must be that form or a type derived from it.
        Return CType(GetType(ReportWizardForm).GetMethod("ReportLines", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Wizard, Nothing), List(Of String()))
    End Function

    Private Function Query(ByVal SQL As String) As DataTable
        ' A new DataAction is made for each query, with the test credentials.
        Return New DataAction(m_Credentials).GetDataTable(SQL)
    End Function

    <Fact>
    Public Sub PrintShowsTheRecordInTheReportThatTheUserPicks()
        Dim lines As List(Of String()) = Nothing
        ' The PRINT:2 setting opens the report window straight away for record 2, with no toolbar
        ' click.
        WithDialogs(Sub() m_DC.Config(m_Credentials, "Contacts|PRINT:2"),
                    Sub(f)
                        lines = ReportLines(f)
                        f.Close()
                    End Sub)
        Assert.Contains(lines, Function(l) l(0) = "E-mail" AndAlso l(1) = "bruno@example.com")
        Assert.Equal(2L, m_DC.RecordID)

        ' Record 1 is opened first, so the toolbar's PRINT tool prints that record.
        m_DC.Config(m_Credentials, "Contacts|OPEN:1")
        WithDialogs(Sub() Click("PRINT"),
                    Sub(f)
                        Dim reports As ListBox = Find(Of ListBox)(f)
                        Assert.Equal({"Contact Details", "Contact Summary"}, reports.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
                        ' Index 1 is "Contact Summary", by the order asserted on the line above.
                        reports.SelectedIndex = 1
                        lines = ReportLines(f)
                        Assert.NotNull(Find(Of PictureBox)(f).Image)
                        f.Close()
                    End Sub)
        ' These are the summary report's captions in print order, and the first value is record
        ' 1's name.
        Assert.Equal({"Name", "E-mail", "Type", "City", "State", "Country"}, lines.Select(Function(l) l(0)))
        Assert.Equal("Ann Smith", lines(0)(1))
    End Sub

    <Fact>
    Public Sub NewFromTemplateFillsTheNewRecordAndSaveAsTemplateStoresIt()
        ' The control is opened on Contacts without OPEN, and the record that follows comes from
        ' the template that the user picks.
        m_DC.Config(m_Credentials, "Contacts")
        WithDialogs(Sub() Click("NEW_FROM_TEMPLATE"),
                    Sub(f)
                        Dim list As ListBox = Find(Of ListBox)(f)
                        Assert.Equal({"(Blank record)", "Berlin supplier", "US customer"}, list.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
                        ' Index 0 is the blank record, so index 1 picks "Berlin supplier".
                        list.SelectedIndex = 1
                        f.AcceptButton.PerformClick()
                    End Sub)
        Dim ge As ZalleviaGenericEntityBase = m_DC.FormTemplateContext.GE
        Assert.Equal({"Supplier", "Berlin", "Germany"}, {ge.GetValue("ContactType"), ge.GetValue("City"), ge.GetValue("Country")})
        ' The template also fills fields that the dialog does not show, such as the currency.
        Assert.Equal(2, ge.GetValue("CurrencyTypeID"))

        ' The city is changed before the save, so the stored template holds "Potsdam" and not
        ' "Berlin".
        ge.SetValue("City", "Potsdam")
        WithDialogs(Sub() Click("SAVE_AS_TEMPLATE"),
                    Sub(f)
                        f.Controls("txtName").Text = "Potsdam supplier"
                        f.AcceptButton.PerformClick()
                    End Sub)
        ' EntityID 4 is the Contacts entity throughout these tests. Rows(0) throws if the template
        ' was not stored.
        Dim id As Object = Query("SELECT ID FROM RecordTemplates WHERE Name = 'Potsdam supplier' AND EntityID = 4").Rows(0)(0)

        ' The user's preference names it as the template of new contacts.
        Dim da As New DataAction(m_Credentials)
        da.ExecuteNonQueryParametrized("UPDATE RecordTemplatePreferences SET DefaultTemplateID = @ID WHERE EntityID = 4", CommandType.Text, {da.GetDataParameter("@ID", SqlDbType.Int, id)})
        ' No dialog is expected here. The new record is filled from the default template set just
        ' above.
        m_DC.NewRecord()
        Assert.Equal({"Supplier", "Potsdam"}, {m_DC.FormTemplateContext.GE.GetValue("ContactType"), m_DC.FormTemplateContext.GE.GetValue("City")})
    End Sub

    <Fact>
    Public Sub AddToListPutsTheRecordOnTheListsTickedInTheListDialog()
        m_DC.Config(m_Credentials, "Contacts|OPEN:1")
        WithDialogs(Sub() Click("ADD_TO_LIST"),
                    Sub(f)
                        Dim dlg As frmMultipleSelectList = CType(f, frmMultipleSelectList)
                        ' The dialog opens listing lists 1 to 3, with list 1 already ticked for
                        ' record 1.
                        Assert.Equal({1L, 2L, 3L}, Enumerable.Range(0, dlg.udLists.Rows.Count).Select(Function(i) CLng(dlg.udLists.Rows(i)("ListID"))))
                        Assert.True(CBool(dlg.udLists.Rows(0)("Select")))
                        dlg.txtName.Text = "spring"
                        ' Find filters the grid by the typed name, which leaves a single list to
                        ' tick.
                        dlg.cmdFind.PerformClick()
                        Assert.Equal(1, dlg.udLists.Rows.Count)
                        dlg.udLists.Rows(0)("Select") = True
                        dlg.cmdOK.PerformClick()
                    End Sub,
                    Sub(f) f.Close())
        ' After OK, the record's lists in ListDetails are 1, 2 and 5. The second handler closes
        ' the window that follows the OK.
        Assert.Equal({1, 2, 5}, Query("SELECT ListID FROM ListDetails WHERE EntityID = 4 AND RecordID = 1 ORDER BY ListID").Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(0))))
        Assert.Equal("Ann Smith", Query("SELECT RecordName FROM ListDetails WHERE ListID = 2").Rows(0)(0))
        ' Sorted by name, the first row shown is Top suppliers (3): ticking it and unticking Newsletter adds list 3.
        WithDialogs(Sub() Click("ADD_TO_LIST"),
                    Sub(f)
                        ' The sort is done on the shown grid, so row indexes follow the sorted
                        ' order and not the order of the data.
                        Dim grid As DataGridView = CType(f, frmMultipleSelectList).ugLists
                        grid.Sort(grid.Columns("Name"), System.ComponentModel.ListSortDirection.Descending)
                        For Each r As Integer In {0, 2}
                            ' The Select flag is toggled on the bound DataRowView, because the
                            ' dialog reads its ticks from the data behind the grid.
                            Dim row As DataRowView = CType(grid.Rows(r).DataBoundItem, DataRowView)
                            row("Select") = Not CBool(row("Select"))
                        Next
                        CType(f, frmMultipleSelectList).cmdOK.PerformClick()
                    End Sub,
                    Sub(f) f.Close())
        ' The lists the record was already on stay in ListDetails, and list 3 is the only one
        ' added.
        Assert.Equal({1, 2, 3, 5}, Query("SELECT ListID FROM ListDetails WHERE EntityID = 4 AND RecordID = 1 ORDER BY ListID").Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(0))))
    End Sub

    <Fact>
    Public Sub NotesShowTheThreadsAndANoteSavedMeanwhile()
        m_DC.Config(m_Credentials, "Contacts|OPEN:1")
        WithDialogs(Sub() Click("NOTES"),
                    Sub(f)
                        Dim view As NoteView = CType(f, frmNotes).ntView
                        Assert.Equal({"Call back about the spring order", "Credit limit review"}, view.tvNotes.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                        ' Replies nest under their parent note, so the second reply in the first
                        ' thread is three levels down.
                        Assert.Equal("RE: RE: Call back about the spring order", view.tvNotes.Nodes(0).Nodes(0).Nodes(0).Text)
                        Assert.Contains("Subject:     " & vbTab & "Call back about the spring order", view.rtNote.Text)

                        ' ID -1 asks for a new Notes record. ParentID 4 makes it a reply, and
                        ' SourceEntityID 4 with SourceRecordID 1 attaches it to the open contact.
                        Dim reply As ZalleviaGenericEntityBase = m_DC.MyApplication.GetEntityObject("Notes", -1)
                        reply.SetValue("Subject", "RE: Credit limit review")
                        reply.SetValue("Body", "Raised to 6,000.")
                        reply.SetValue("ParentID", 4)
                        reply.SetValue("SourceEntityID", 4)
                        reply.SetValue("SourceRecordID", 1)
                        Assert.True(reply.Save(True))
                        ' The reply is saved while the dialog is still open, and the dialog
                        ' selects it and shows its body without being reopened.
                        Assert.Equal("RE: Credit limit review", view.tvNotes.SelectedNode.Text)
                        Assert.EndsWith("Raised to 6,000.", view.rtNote.Text)
                        Assert.Contains("Created By:  " & vbTab & "tester", view.rtNote.Text)
                        ' A removed note is no longer found by its tree node.
                        Dim thread As Node = view.TreeRoot.Children(0)
                        Dim removed As TreeNode = thread.Children(0).TreeNode
                        ' The child is removed by its ID, and the tree node kept from before is
                        ' then looked up by its hash.
                        thread.Children.Remove(thread.Children(0).ID)
                        Assert.Null(NodeCollection.HashNode(removed.GetHashCode))
                        CType(f, frmNotes).btnClose.PerformClick()
                    End Sub)
        ' Once the dialog closes, the tooltip's count includes the reply saved while it was open.
        Assert.Equal("There are 5 notes attached to this record, click on this icon to view the notes.", m_DC.tbarMain.Tools("NOTES").SharedProps.ToolTipText)
    End Sub

    <Fact>
    Public Sub ShowAlertsListsTheRecordsActiveAlertsAndTheButtonFollowsThem()
        m_DC.Config(m_Credentials, "Contacts|OPEN:1")
        ' Record 1 has active alerts, so the tool is enabled when the record opens.
        Assert.True(m_DC.tbarMain.Tools("SHOW_ALERTS").SharedProps.Enabled)
        WithDialogs(Sub() Click("SHOW_ALERTS"),
                    Sub(f)
                        ' Column 1 of the alert list holds the subject.
                        Assert.Equal({"Credit limit nearly reached", "Birthday this month"}, Find(Of ListView)(f).Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text))
                        f.Close()
                    End Sub)

        m_DC.Config(m_Credentials, "Contacts|OPEN:3")
        ' Record 3 has no alerts, so the tool opens disabled.
        Assert.False(m_DC.tbarMain.Tools("SHOW_ALERTS").SharedProps.Enabled)
        Dim da As New DataAction(m_Credentials)
        da.ExecuteNonQueryParametrized("INSERT INTO Alerts (EntityID, RecordID, Subject) VALUES (4, 3, @Subject)", CommandType.Text, {da.GetDataParameter("@Subject", SqlDbType.NVarChar, "Call Chen")})
        ' Saving the record updates the tool from the alert inserted above, with no reopen.
        Assert.True(m_DC.Save())
        Assert.True(m_DC.tbarMain.Tools("SHOW_ALERTS").SharedProps.Enabled)
    End Sub

End Class
