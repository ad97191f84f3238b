Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ApplicationFramework
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsControls
Imports Zallevia.Framework.WindowsControls.Address
Imports ZalleviaTabControl = Zallevia.Framework.WindowsControls.TabControl
Imports ZalleviaGroupBox = Zallevia.Framework.WindowsControls.GroupBox

''' <summary>
''' The field controls and form components on a plain form, each configured the way a record form does it: with a
''' context of its own over the record and its template properties, all contexts sharing one message coordinator.
''' </summary>
Public Class FieldControlTests
    Implements IDisposable

    ''' <summary>
    ''' Like m_Contact, which is contact 1 of this application, it is built per test after
    ''' TestDatabase.Fresh.
    ''' </summary>
    Private ReadOnly m_App As ZalleviaApplication
    Private ReadOnly m_Form As New Form With {.Width = 480, .Height = 640}
    ''' <summary>
    ''' One coordinator is handed to every context that Host builds, so the hosted components share
    ''' it as a record form's would.
    ''' </summary>
    Private ReadOnly m_Coordinator As New ZalleviaMessageCoordinator
    Private ReadOnly m_Contact As ZalleviaGenericEntityBase

    Public Sub New()
        TestDatabase.Fresh()
        m_App = New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 1033, .EntitiesDatabase = "Zallevia"})
        m_Contact = m_App.GetEntityObject("Contacts", 1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
    End Sub

    ''' <summary>
    ''' Each component is stacked 30 pixels below the last by the count of controls already on the
    ''' form, at least 22 high, then configured; Properties alternate names and values, so an odd
    ''' count fails on the missing last value.
    ''' </summary>
    Private Function Host(Of T As Control)(ByVal Component As T, ByVal GE As ZalleviaGenericEntityBase, ByVal ParamArray Properties() As String) As T
        Component.SetBounds(8, 8 + 30 * m_Form.Controls.Count, 440, Math.Max(Component.Height, 22))
        m_Form.Controls.Add(Component)
        Dim context As New ZalleviaFormTemplateContext(GE, m_Coordinator)
        For i As Integer = 0 To Properties.Length - 1 Step 2
            context.Properties.AddProperty(Properties(i), Properties(i + 1))
        Next
        ' Configuration comes after the component is on the form, through IFormComponent as a
        ' record form does it.
        DirectCast(Component, IFormComponent).FormComponentConfig(context)
        Return Component
    End Function

    Private Function Field(ByVal Name As String, ByVal ParamArray Properties() As String) As ZalleviaTextBox
        ' FieldName goes first, so Field("Name", "DisableGEDataTransfer", "1") gives the pairs
        ' FieldName=Name and DisableGEDataTransfer=1.
        Return Host(New ZalleviaTextBox, m_Contact, {"FieldName", Name}.Concat(Properties).ToArray())
    End Function

    ''' <summary>Does what Windows Forms does on that mouse event (a click, the pointer entering or leaving).</summary>
    Private Shared Sub Mouse(ByVal Target As Control, ByVal EventName As String)
        ' The method is taken from Control, so OnClick, OnMouseEnter and OnMouseLeave resolve to
        ' their EventArgs forms; Invoke still runs the control's overrides.
        GetType(Control).GetMethod("On" & EventName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub TextBoxSavesTypedTextFormatsMoneyInTheRecordsCurrencyAndTakesItsLengthFromTheColumn()
        Dim name As ZalleviaTextBox = Field("Name")
        Dim credit As ZalleviaTextBox = Field("CreditLimit")
        Dim copy As ZalleviaTextBox = Field("Name", "DisableGEDataTransfer", "1")
        Dim changes As Integer = 0
        ' The handler is added after configuration, so only later typing is counted; the one
        ' assignment below must give exactly one change.
        AddHandler CType(name, IZalleviaControlBase).TextChanged, Sub(sender, e) changes += 1
        ' With its record cleared and data transfer disabled, the copy still reports what is typed
        ' into it.
        copy.FormTemplateContext.GE = Nothing
        copy.txtInner.Text = "Ann"
        Assert.Equal("Ann", copy.Value)
        ' Id 0 gives a new, unsaved contact, on which the New Only field is enabled until the save
        ' and refresh.
        Dim fresh As ZalleviaGenericEntityBase = m_App.GetEntityObject("Contacts", 0)
        Dim newOnly As ZalleviaTextBox = Host(New ZalleviaTextBox, fresh, "FieldName", "Name", "RunMode", "New Only")
        Assert.True(newOnly.txtInner.Enabled)
        newOnly.txtInner.Text = "Bo Berg"
        Assert.True(fresh.Save(True))
        newOnly.Refresh()
        ' After the save the record is no longer new, and Refresh applies that by disabling the
        ' field.
        Assert.False(newOnly.txtInner.Enabled)
        ' MaxLength comes from the Name column, not from any template property.
        Assert.Equal(100, name.MaxLength)
        Assert.Equal("$5,000.00", credit.Value)
        ' Changing only the record's currency reformats the amount, with no refresh in between.
        m_Contact.SetValue("CurrencyTypeID", 2)
        Assert.Equal("5,000.00 €", credit.Value)
        ' An explicit FormatString replaces the currency format.
        credit.FormatString = "#,##0"
        Assert.Equal("5,000", credit.Value)
        name.txtInner.Text = "Ann Jones"
        Assert.Equal(1, changes)
        name.TransferDataToObject(False)
        credit.TransferDataToObject(False)
        Assert.Equal("Ann Jones", m_Contact.GetValue("Name"))
        ' Of Object compares the boxed values, so the stored value must be the Decimal 5000 parsed
        ' back from the formatted text.
        Assert.Equal(Of Object)(5000D, m_Contact.GetValue("CreditLimit"))
    End Sub

    <Fact>
    Public Sub SideButtonPicksADateAndWritesToTheAddressThroughOutlook()
        Dim birthday As ZalleviaTextBox = Field("Birthday")
        Dim email As ZalleviaTextBox = Field("Email")
        ' ExtendedType Password makes the box mask its text with *.
        Dim password As ZalleviaTextBox = Field("Name", "ExtendedType", "Password")
        m_Form.Show()
        Assert.Equal("*"c, password.PasswordChar)
        ' The date dialog's answer is set up before the side button is clicked; it sets the date
        ' and accepts.
        Answer(Sub(f)
                   CType(f, ZalleviaSelectDate).TheDate = New Date(1981, 5, 3)
                   f.AcceptButton.PerformClick()
               End Sub)
        birthday.cmdExt.PerformClick()
        Assert.Equal(New Date(1981, 5, 3).ToShortDateString(), birthday.Value)
        email.cmdExt.PerformClick()
        ' The compose window is found among the open forms by its caption; Single fails unless
        ' exactly one matches.
        Dim compose As Form = System.Windows.Forms.Application.OpenForms.OfType(Of Form)().Single(Function(f) f.Text = "Message")
        Assert.Contains(compose.Controls.OfType(Of Panel)(), Function(p) p.Controls(0).Text = "ann.smith@example.com")
        compose.Close()
    End Sub

    <Fact>
    Public Sub LeavingATypedPostalCodeOnTheRecordFormFillsTheAddressAndAsksWhichPlaceWhenSeveralMatch()
        Using form As RecordForm = RecordForm.Create(m_App, "Contacts|OPEN:1")
            form.Show()
            ' Components are looked up by name on the record form, and tab index 1 is selected
            ' before the address boxes are used.
            Dim box As Func(Of String, ZalleviaTextBox) = Function(name) CType(form.Components(name), ZalleviaTextBox)
            CType(form.Components("tabContact"), System.Windows.Forms.TabControl).SelectedIndex = 1
            box("txtName").txtInner.Text = "Ann Jones"
            box("txtCountry").txtInner.Focus()
            ' Country is emptied so the postal-code lookup has to fill it.
            box("txtCountry").txtInner.Text = ""
            ' When several places match the code, the second item in the list is picked and
            ' accepted.
            Answer(Sub(f)
                       f.Controls.OfType(Of ListView)().Single().Items(1).Selected = True
                       f.AcceptButton.PerformClick()
                   End Sub)
            box("txtPostalCode").txtInner.Focus()
            box("txtPostalCode").txtInner.Text = "10115"
            ' Moving focus to City leaves the postal code box, which starts the lookup.
            box("txtCity").txtInner.Focus()
            Assert.Equal("New York", box("txtCity").Value)
            Assert.Equal("USA", box("txtCountry").Value)
            Assert.Equal("NY-13", box("txtUSCongress").Value)
            Assert.Equal("212", box("txtAreaCode").Value)
            ' The typed name is still there after the address fields were filled.
            Assert.Equal("Ann Jones", box("txtName").Value)
        End Using
    End Sub

    <Fact>
    Public Sub CheckBoxShowsTheCaptionAndSavesItsState()
        Dim active As ZalleviaCheckBox = Host(New ZalleviaCheckBox, m_Contact, "FieldName", "IsActive")
        m_Form.Show()
        ' The caption comes from the field, not from a Text property.
        Assert.Equal("Active", active.chkInternal.Text)
        Assert.Equal(True, active.Value)
        active.chkInternal.Checked = False
        active.TransferDataToObject(False)
        Assert.Equal(False, m_Contact.GetValue("IsActive"))
    End Sub

    <Fact>
    Public Sub ComboBoxListsStaticValuesAndValuesReadAfreshFromTheDatabase()
        Dim type As ZalleviaComboBox = Host(New ZalleviaComboBox, m_Contact, "FieldName", "ContactType", "DisplayMember", "Description", "Style", "DropDownList")
        ' The list starts with a blank, then the descriptions in order.
        Assert.Equal({"", "Customer", "Supplier", "Business partner"}, Enumerable.Range(0, type.Count).Select(Function(i) type.Item(i).ToString()))
        Assert.Equal("Customer", type.Value)
        type.SelectedIndex = 3
        type.TransferDataToObject(False)
        ' The value stored differs from the shown description Business partner.
        Assert.Equal("Partner", m_Contact.GetValue("ContactType"))
        ' A value added to the database is listed by a combo configured afterwards, so the values
        ' are read at configuration.
        Call New DataAction(m_App.UserCredentials).ExecuteNonQuery("INSERT INTO EntityFieldValues (EntityFieldID, Sequence, Value) VALUES (14008, 4, 'Memo')")
        Dim category As ZalleviaComboBox = Host(New ZalleviaComboBox, m_App.GetEntityObject("Documents", 1), "FieldName", "Category")
        Assert.Equal({"", "Letter", "Contract", "Invoice", "Memo"}, Enumerable.Range(0, category.Count).Select(Function(i) category.Item(i).ToString()))
        Assert.Equal("Letter", category.Value)
        ' With the field required, a new document's combo starts on the first value, Letter,
        ' rather than blank; Reopen and a new application are what let the change be seen.
        Call New DataAction(m_App.UserCredentials).ExecuteNonQuery("UPDATE EntityFields SET IsRequired = 1 WHERE ID = 14008")
        TestDatabase.Reopen()
        Dim document As ZalleviaGenericEntityBase = New ZalleviaApplication(m_App.UserCredentials).GetEntityObject("Documents", 0)
        Dim newCategory As ZalleviaComboBox = Host(New ZalleviaComboBox, document, "FieldName", "Category", "DisplayMember", "Description", "ValueMember", "Value")
        Assert.Equal("Letter", newCategory.Value)
    End Sub

    <Fact>
    Public Sub DataComboBoxListsTheSortedRowsWithABlankAndSavesTheValueWithItsName()
        Dim company As New ZalleviaDataComboBox
        ' The sort column is added before Host configures the combo, so the rows come out sorted
        ' by name.
        company.SortColumns.Add(New ZalleviaDataComboBox.SortColumn("Name"))
        Host(company, m_Contact, "FieldName", "CompanyID", "DisplaySQL", "SELECT ID, Name FROM Companies", "DisplayField", "Name", "ValueField", "ID")
        ' A blank row comes first even though AllowBlank was not set here.
        Assert.Equal({"", "Contoso Ltd", "Northwind Traders"}, company.ucCombo.Rows.Select(Function(r) r.Cells("Name").Text))
        Assert.Equal(1, company.Value)
        company.Value = 2
        company.TransferDataToObject(False)
        Assert.Equal(2, m_Contact.GetValue("CompanyID"))
        ' The transfer also stores the chosen row's display text under the field name plus _Name.
        Assert.Equal("Contoso Ltd", m_Contact.GetValue("CompanyID_Name"))
        Dim contact As New ZalleviaDataComboBox With {.AllowBlank = True}
        Host(contact, m_App.GetEntityObject("Contact Phones", 1), "FieldName", "ContactID", "DisplaySQL", "SELECT ID, Name, Birthday FROM Contacts", "DisplayField", "Name", "ValueField", "ID")
        ' With AllowBlank set, the first row is blank as well.
        Assert.Equal("", contact.ucCombo.Rows(0).Cells("Name").Text)
    End Sub

    <Fact>
    Public Sub RichTextBoxKeepsTheRtfFollowsTypingAndFormatsFromItsToolbar()
        Dim document As ZalleviaGenericEntityBase = m_App.GetEntityObject("Documents", 1)
        Dim body As ZalleviaRichTextBox = Host(New ZalleviaRichTextBox With {.Height = 200}, document, "FieldName", "Body")
        m_Form.Show()
        Dim box As RichTextBox = body.RichTextBox
        Dim changes As Integer = 0
        AddHandler body.ValueChanged, Sub(sender, oldValue, newValue) changes += 1
        ' The stored RTF shows as plain text with line feeds.
        Assert.Equal("Dear Ann," & vbLf & "Welcome to Northwind Traders." & vbLf, box.Text)
        ' The first four characters are selected, so bold and centering apply to them.
        box.Select(0, 4)
        body.FormatTextToolbar1.BoldButton.PerformClick()
        body.FormatTextToolbar1.AlignCenterButton.PerformClick()
        Assert.True(box.SelectionFont.Bold)
        Assert.Equal(HorizontalAlignment.Center, box.SelectionAlignment)
        body.FormatTextToolbar1.CutButton.PerformClick()
        ' Cut removes those four characters, leaving the rest of the first line at the start.
        Assert.StartsWith(" Ann,", box.Text)
        Assert.True(changes > 0)
        ' Paste with the caret at the start puts the cut text back, as the last check shows.
        body.FormatTextToolbar1.btnPaste.PerformClick()
        body.TransferDataToObject(False)
        ' The saved value is RTF and holds a bold control word from the formatting.
        Assert.StartsWith("{\rtf", CStr(document.GetValue("Body")))
        Assert.Contains("\b", CStr(document.GetValue("Body")))
        Assert.StartsWith("Dear Ann,", box.Text)
    End Sub

    <Fact>
    Public Sub FormComponentConfiguresRefreshesTransfersHidesAndReportsItsChildren()
        Dim component As New FormComponent
        Dim panel As New Panel With {.Dock = DockStyle.Fill}
        ' The constructor argument names the field each box shows, as the Name and City checks
        ' bear out.
        Dim name As New ZalleviaTextBox("Name")
        Dim city As New ZalleviaTextBox("City") With {.Top = 30}
        panel.Controls.AddRange({name, city})
        component.Controls.Add(panel)
        ' Host passes no properties, and the component configures its children from the same
        ' record.
        Dim fc As IFormComponent = Host(component, m_Contact)
        Dim clicks As Integer = 0
        AddHandler fc.Click, Sub(sender, e) clicks += 1
        m_Form.Show()
        Assert.Equal("Ann Smith", name.Value)
        name.txtInner.Text = "Ann Jones"
        fc.TransferDataToObject(False)
        Assert.Equal("Ann Jones", m_Contact.GetValue("Name"))
        m_Contact.SetValue("City", "Kirkland")
        ' Refresh reloads the children from the record after it was changed in code.
        fc.Refresh()
        Assert.Equal("Kirkland", city.Value)
        fc.Hide()
        Assert.False(component.Visible)
        fc.Show()
        Assert.True(component.Visible)
        ' A click on the component itself raises its IFormComponent Click once.
        Mouse(component, "Click")
        Assert.Equal(1, clicks)
    End Sub

    <Fact>
    Public Sub LabelsFramesAndSeparatorsTakeTheirTranslatedTextAndStyleFromTheTemplate()
        ' A second application with another culture, whose label text comes back translated.
        Dim spanish As New ZalleviaApplication(New UserCredentials With {.ZalleviaUserID = 1, .CultureID = 3082, .EntitiesDatabase = "Zallevia"})
        Dim label As CultureLabel = Host(New CultureLabel, spanish.GetEntityObject("Contacts", 1), "Text", "Company", "TextAlignment", "MiddleLeft")
        Assert.Equal("Empresa", label.Text)
        Assert.Equal(ContentAlignment.MiddleLeft, label.TextAlignment)
        Assert.Equal("Address", Host(New ZalleviaGroupBox, m_Contact, "Text", "Address").Text)
        ' The Vertical style makes the separator 2 pixels wide.
        Dim line As Separator = Host(New Separator, m_Contact, "Style", "Vertical")
        Assert.Equal(2, line.Width)
        ' Its size limits read back, and still hold after the style changes.
        line.MaximumSize = New Size(0, 100)
        line.MinimumSize = New Size(0, 10)
        Assert.Equal(New Size(0, 100), line.MaximumSize)
        Assert.Equal(New Size(0, 10), line.MinimumSize)
        line.Style = Separator.SeparatorStyle.Horizontal
        ' Switching the style and back must not drop the limits set before.
        line.Style = Separator.SeparatorStyle.Vertical
        ' Height is clamped by the limits, so 500 gives 100 and 1 gives 10; a width of 0 in the
        ' limits leaves the width unlimited.
        line.Height = 500
        Assert.Equal(100, line.Height)
        line.Height = 1
        Assert.Equal(10, line.Height)
    End Sub

    <Fact>
    Public Sub GroupedOptionsReportsTheOptionChosenByCodeOrByClick()
        ' The options come as a comma list, each becoming a radio button named after its option.
        Dim options As GroupedOptions = Host(New GroupedOptions With {.Height = 60}, m_Contact, "Text", "Contact by", "Options", "Phone,Email,Letter", "Style", "Vertical")
        Dim chosen As New List(Of String)
        AddHandler options.OptionSelected, Sub(sender, e) chosen.Add(e.SelectedOption)
        ' The first option is selected after configuration.
        Assert.Equal("Phone", options.SelectedOption)
        options.SelectedOption = "Letter"
        DirectCast(options.Controls("Email"), RadioButton).Checked = True
        ' OptionSelected fires for the choice made in code and then for the checked button, in
        ' that order.
        Assert.Equal({"Letter", "Email"}, chosen)
        Assert.Equal("Email", options.SelectedOption)
        ' An unconfigured control has no selection.
        Assert.Null(New GroupedOptions().SelectedOption)
    End Sub

    <Fact>
    Public Sub EmailControlEditsEachPickedEmailFieldInItsOwnTextBox()
        ' FieldString lists the fields to pick from, separated by |, and AutoFindEmailFields False
        ' keeps the control from searching for email fields itself.
        Dim mail As EmailControl = Host(New EmailControl, m_Contact, "FieldString", "Email|Name", "AutoFindEmailFields", "False")
        m_Form.Show()
        ' DoEvents lets pending window messages run before the child text box is looked up.
        System.Windows.Forms.Application.DoEvents()
        Dim editor As ZalleviaTextBox = mail.Controls.OfType(Of ZalleviaTextBox)().Single()
        Assert.Equal("ann.smith@example.com", editor.Value)
        editor.txtInner.Text = "ann@northwind.example.com"
        mail.EmailFieldList.SelectedIndex = 1
        ' Picking the second field shows that field's value in a control named after it.
        Assert.Equal("Ann Smith", mail.Controls("Name").Text)
        DirectCast(mail, IFormComponent).TransferDataToObject(False)
        ' The first field's edit survives the switch to the other field and is written by the
        ' transfer.
        Assert.Equal("ann@northwind.example.com", m_Contact.GetValue("Email"))
        ' Without properties the control finds the record's email fields itself and lists them by
        ' caption.
        Dim found As EmailControl = Host(New EmailControl, m_Contact)
        System.Windows.Forms.Application.DoEvents()
        Assert.Equal({"E-mail"}, found.EmailFieldList.Items.Cast(Of Object).Select(Function(i) i.ToString()))
    End Sub

    <Fact>
    Public Sub DisabledTabCannotBeSelected()
        Dim tabs As New ZalleviaTabControl
        tabs.TabPages.Add("General")
        tabs.TabPages.Add("Address")
        tabs.TabPages(1).Enabled = False
        m_Form.Controls.Add(tabs)
        m_Form.Show()
        tabs.SelectedIndex = 1
        ' Selecting the disabled tab leaves the selection on the first tab.
        Assert.Equal(0, tabs.SelectedIndex)
        tabs.TabPages(1).Enabled = True
        tabs.SelectedIndex = 1
        Assert.Equal(1, tabs.SelectedIndex)
    End Sub

    <Fact>
    Public Sub ActiveButtonLightsUpUnderThePointerAndReportsClicks()
        Dim button As ZalleviaActiveButton = Host(New ZalleviaActiveButton With {.ToolTipText = "Find a company"}, m_Contact, "Text", " Find ")
        Dim events As New List(Of String)
        AddHandler button.Click, Sub(sender, e) events.Add("Click")
        AddHandler button.ValueChanged, Sub(sender, oldValue, newValue) events.Add("ValueChanged")
        m_Form.Show()
        ' The Text from the template is trimmed.
        Assert.Equal("Find", button.Text)
        Assert.Equal("Find a company", button.ToolTipText)
        Mouse(button, "MouseEnter")
        ' The colors are compared as ARGB because Color equality also compares how a color was
        ' named.
        Assert.Equal(Color.FromArgb(181, 190, 214).ToArgb(), button.BackColor.ToArgb())
        Mouse(button, "MouseLeave")
        Assert.Equal(SystemColors.Control, button.BackColor)
        button.PerformClick()
        ' One click raises Click and then ValueChanged.
        Assert.Equal({"Click", "ValueChanged"}, events)
    End Sub

End Class
