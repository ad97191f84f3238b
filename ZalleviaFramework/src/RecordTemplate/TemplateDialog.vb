Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

Namespace RecordTemplate

    ''' <summary>
    ''' Callers must call Config before either dialog method, since both read the application's
    ''' credentials and entity list.
    ''' </summary>
    Public Interface ITemplateDialog
        Sub Config(ByVal App As ZalleviaApplication)
        ''' <summary>Lets the user pick a template of the entity; True with TemplateID set (0 or less: no template).</summary>
        Function DisplayDialog(ByVal EntityID As Long, ByRef TemplateID As Long, ByVal AllowBlank As Boolean, ByVal Title As String, ByVal Prompt As String) As Boolean
        ''' <summary>Saves the record's values as a template; True with TemplateID set.</summary>
        Function DisplaySaveDialog(ByVal EntityID As Long, ByVal GE As ZalleviaGenericEntityBase, ByRef TemplateID As Long, ByVal AllowProperties As Boolean) As Boolean
    End Interface

    ''' <summary>
    ''' The record template dialogs: pick one of the entity's templates (the user's own and the shared ones, table
    ''' RecordTemplates) for a new record, or save a record's values as a new template.
    ''' </summary>
    Public Class TemplateDialog
        Implements ITemplateDialog

#Region " Private Variables "
        ''' <summary>
        ''' Set only by Config. Every dialog and save dereferences it, so using an instance before
        ''' Config fails.
        ''' </summary>
        Private m_App As ZalleviaApplication
        ''' <summary>The template list and its description of the pick dialog on show.</summary>
        Private m_lstTemplates As ListBox
        ''' <summary>
        ''' Both are replaced each time DisplayDialog runs. The list event handlers read these
        ''' fields rather than their sender, so each instance serves one dialog at a time.
        ''' </summary>
        Private m_lblDescription As Label
        ''' <summary>The template name of the save dialog on show.</summary>
        Private m_txtName As TextBox
#End Region

#Region " Public Methods "
        Public Sub Config(ByVal App As ZalleviaApplication) Implements ITemplateDialog.Config
            m_App = App
        End Sub

        ''' <summary>
        ''' Returns False when the user cancels or nothing is selected, and TemplateID is then left
        ''' unchanged.
        ''' </summary>
        Public Function DisplayDialog(ByVal EntityID As Long, ByRef TemplateID As Long, ByVal AllowBlank As Boolean, ByVal Title As String, ByVal Prompt As String) As Boolean Implements ITemplateDialog.DisplayDialog
            Dim da As New DataAction(m_App.UserCredentials)
            ' Lists this entity's templates that are either shared (IsGlobal = 1) or owned by the
            ' signed-in user, sorted by name.
            Dim templates As DataTable = da.GetDataTableParametrized("SELECT ID, Name, Description FROM " & m_App.UserCredentials.EntitiesDatabase & "..RecordTemplates " &
                "WHERE EntityID = @EntityID AND (IsGlobal = 1 OR UserID = @UserID) ORDER BY Name", CommandType.Text,
                {da.GetDataParameter("@EntityID", SqlDbType.BigInt, EntityID), da.GetDataParameter("@UserID", SqlDbType.BigInt, m_App.UserCredentials.ZalleviaUserID)})
            ' An empty Title gives a caption built from the entity's display name.
            Using dlg As Form = NewDialog(If(Title <> "", Title, "New " & m_App.Entity(EntityID).DisplayName & " From Template"))
                Dim list As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
                Dim description As New Label With {.Dock = DockStyle.Bottom, .Height = 40}
                If AllowBlank Then list.Items.Add(New ListItem("(Blank record)", 0L))
                For Each row As DataRow In templates.Rows
                    list.Items.Add(New ListItem(CStr(row("Name")), row))
                Next
                m_lstTemplates = list
                m_lblDescription = description
                AddHandler list.SelectedIndexChanged, AddressOf lstTemplates_SelectedIndexChanged
                AddHandler list.DoubleClick, AddressOf lstTemplates_DoubleClick
                ' The prompt label docks at the top, the description at the bottom and the list
                ' fills the rest.
                dlg.Controls.AddRange({list, description, New Label With {.Dock = DockStyle.Top, .Text = If(Prompt <> "", Prompt, "Choose a template for the new record:")}})
                ' Docking runs from the back of the z-order to the front. Bringing the description
                ' and then the list forward docks the list last, so it fills only what the
                ' buttons, prompt and description leave.
                description.BringToFront()
                list.BringToFront()
                ' The handler is already attached, so selecting the first item fills the
                ' description label at once.
                If list.Items.Count > 0 Then list.SelectedIndex = 0
                If dlg.ShowDialog() <> DialogResult.OK OrElse list.SelectedItem Is Nothing Then Return False
                Dim data As Object = CType(list.SelectedItem, ListItem).Data
                ' A template row gives its ID; the blank entry gives 0.
                TemplateID = If(TypeOf data Is DataRow, CLng(CType(data, DataRow)("ID")), 0L)
                Return True
            End Using
        End Function

        Public Function DisplaySaveDialog(ByVal EntityID As Long, ByVal GE As ZalleviaGenericEntityBase, ByRef TemplateID As Long, ByVal AllowProperties As Boolean) As Boolean Implements ITemplateDialog.DisplaySaveDialog
            ' The title always comes from the entity's display name.
            Using dlg As Form = NewDialog("Save " & m_App.Entity(EntityID).DisplayName & " As Template")
                Dim name As New TextBox With {.Dock = DockStyle.Top, .Name = "txtName"}
                Dim description As New TextBox With {.Dock = DockStyle.Top, .Name = "txtDescription"}
                ' When AllowProperties is False the box is hidden but stays checked, so the
                ' template is still saved with IsGlobal set.
                Dim offer As New CheckBox With {.Dock = DockStyle.Top, .Text = "Offer it to all users", .Checked = True, .Visible = AllowProperties}
                ' Top-docked controls stack from the back of the z-order, so this reversed order
                ' shows, top to bottom: the name label, the name box, the description label, the
                ' description box, then the check box.
                dlg.Controls.AddRange({offer, description, New Label With {.Dock = DockStyle.Top, .Text = "Description:"}, name, New Label With {.Dock = DockStyle.Top, .Text = "Template name:"}})
                ' The FormClosing handler reads the name through this field, so it must be set
                ' before the dialog is shown.
                m_txtName = name
                ' Closing with OK and a blank name is cancelled in that handler, so reaching
                ' SaveTemplate means the name is not blank.
                AddHandler dlg.FormClosing, AddressOf dlgSave_FormClosing
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                TemplateID = SaveTemplate(EntityID, GE, name.Text.Trim(), description.Text.Trim(), offer.Checked)
                Return True
            End Using
        End Function
#End Region

#Region " Private Methods "
        ''' <summary>Stores the values of the record's table columns (the key and empty ones excepted) as a new template.</summary>
        Private Function SaveTemplate(ByVal EntityID As Long, ByVal GE As ZalleviaGenericEntityBase, ByVal Name As String, ByVal Description As String, ByVal IsGlobal As Boolean) As Long
            ' The two dots leave the schema to the database default, e.g. "Ents" gives
            ' "Ents..RecordTemplates".
            Dim db As String = m_App.UserCredentials.EntitiesDatabase & ".."
            Dim da As New DataAction(m_App.UserCredentials)
            ' The header row and all value rows share one connection and transaction, so a failure
            ' on any field leaves no partial template.
            da.BeginTransaction()
            Try
                ' The insert and SCOPE_IDENTITY run as one batch, and the new ID arrives as the
                ' first cell of the result. That value is a decimal, which CLng converts. The
                ' batch begins with INSERT, so Run also empties the shared result cache.
                Dim id As Long = CLng(da.GetDataTableParametrized("INSERT INTO " & db & "RecordTemplates (EntityID, Name, Description, UserID, IsGlobal) " &
                    "VALUES (@EntityID, @Name, @Description, @UserID, @IsGlobal); SELECT SCOPE_IDENTITY()", CommandType.Text,
                    {da.GetDataParameter("@EntityID", SqlDbType.BigInt, EntityID), da.GetDataParameter("@Name", SqlDbType.NVarChar, Name),
                     da.GetDataParameter("@Description", SqlDbType.NVarChar, Description), da.GetDataParameter("@UserID", SqlDbType.BigInt, m_App.UserCredentials.ZalleviaUserID),
                     da.GetDataParameter("@IsGlobal", SqlDbType.Bit, IsGlobal)}).Rows(0)(0))
                For Each f As ZalleviaDataFieldBase In GE.Fields
                    ' Skips computed or outside fields, the primary key and any value whose text
                    ' is empty. For example, a field holding Nothing or DBNull becomes "" and is
                    ' not stored.
                    If Not f.InTable OrElse f.Name = GE.PrimaryKey.Field OrElse Convert.ToString(f.Value) = "" Then Continue For
                    ' Each value is stored as its text form; LoadTemplate later passes that text
                    ' back to SetValue.
                    da.ExecuteNonQueryParametrized("INSERT INTO " & db & "RecordTemplateValues (TemplateID, FieldName, Value) VALUES (@ID, @Field, @Value)", CommandType.Text,
                        {da.GetDataParameter("@ID", SqlDbType.BigInt, id), da.GetDataParameter("@Field", SqlDbType.NVarChar, f.Name), da.GetDataParameter("@Value", SqlDbType.NVarChar, Convert.ToString(f.Value))})
                Next
                da.CommitTransaction()
                Return id
            Catch
                ' Rolls back and rethrows the original exception, so DisplaySaveDialog passes it
                ' on and does not return True.
                da.RollbackTransaction()
                Throw
            End Try
        End Function

        ''' <summary>A small dialog with OK and Cancel; the caller adds the rest of its controls.</summary>
        Private Shared Function NewDialog(ByVal Caption As String) As Form
            ' Both dialogs start from this fixed 360 by 240 client area.
            Dim dlg As New Form With {.Text = Caption, .ClientSize = New Size(360, 240), .StartPosition = FormStartPosition.CenterParent, .Padding = New Padding(8),
                                      .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            ' With right-to-left flow the first control added sits rightmost, so Cancel is on the
            ' right with OK to its left.
            buttons.Controls.AddRange({cancel, ok})
            dlg.Controls.Add(buttons)
            ' Enter acts as OK and Esc as Cancel. In the save dialog, Enter still passes through
            ' the blank-name check.
            dlg.AcceptButton = ok
            dlg.CancelButton = cancel
            Return dlg
        End Function
#End Region

#Region " Events "
        ''' <summary>Shows the description of the template picked.</summary>
        Private Sub lstTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Reads the field, not the sender, so it always shows the list of the most recent
            ' DisplayDialog.
            Dim item As ListItem = CType(m_lstTemplates.SelectedItem, ListItem)
            Dim row As DataRow = Nothing
            If item IsNot Nothing Then row = TryCast(item.Data, DataRow)
            ' The blank entry carries no row, so it clears the description.
            If row Is Nothing Then
                m_lblDescription.Text = ""
            Else
                m_lblDescription.Text = row("Description").ToString()
            End If
        End Sub

        ''' <summary>A double click on a template picks it.</summary>
        Private Sub lstTemplates_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            ' Setting the form's DialogResult closes the modal dialog as if OK had been pressed;
            ' nothing happens when no item is selected.
            If m_lstTemplates.SelectedItem IsNot Nothing Then m_lstTemplates.FindForm().DialogResult = DialogResult.OK
        End Sub

        ''' <summary>The save dialog closes with OK only when the template has a name.</summary>
        Private Sub dlgSave_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            Dim dlg As Form = CType(sender, Form)
            ' Cancel, Esc and the close box all leave DialogResult other than OK, so only an OK
            ' with a blank or whitespace-only name is stopped.
            If dlg.DialogResult = DialogResult.OK AndAlso m_txtName.Text.Trim() = "" Then
                MsgBox("Please enter a name for the template.", MsgBoxStyle.Exclamation, dlg.Text)
                e.Cancel = True
            End If
        End Sub
#End Region

    End Class

    ''' <summary>Fills a record with a template's values.</summary>
    Public Class TemplateObject

#Region " Private Variables "
        ''' <summary>
        ''' Set by Config, which must run before LoadTemplate.
        ''' </summary>
        Private m_App As ZalleviaApplication
#End Region

#Region " Public Methods "
        Public Sub Config(ByVal App As ZalleviaApplication)
            m_App = App
        End Sub

        ''' <summary>Sets the record's fields to the template's values; False when the template has none.</summary>
        Public Function LoadTemplate(ByVal TemplateID As Long, ByVal GE As ZalleviaGenericEntityBase) As Boolean
            Dim da As New DataAction(m_App.UserCredentials)
            ' Fetches every stored field value of the template; an unknown TemplateID simply
            ' yields no rows.
            Dim values As DataTable = da.GetDataTableParametrized("SELECT FieldName, Value FROM " & m_App.UserCredentials.EntitiesDatabase & "..RecordTemplateValues WHERE TemplateID = @ID",
                                                                  CommandType.Text, {da.GetDataParameter("@ID", SqlDbType.BigInt, TemplateID)})
            For Each row As DataRow In values.Rows
                ' Values whose field the record no longer has are skipped without error.
                If GE.GetField(CStr(row("FieldName"))) IsNot Nothing Then GE.SetValue(CStr(row("FieldName")), row("Value"))
            Next
            ' Counts stored rows, not fields set. For example, a template with three values whose
            ' fields all no longer exist still returns True, yet changes nothing.
            Return values.Rows.Count > 0
        End Function
#End Region

    End Class

End Namespace
