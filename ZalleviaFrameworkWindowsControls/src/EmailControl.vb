' Shows a combobox listing an entity's email fields, next to one editor for the field currently
' chosen. Configure builds the list of field items, either from entity metadata or from a
' pipe-separated FieldString. It fills the combobox at once if the window handle exists; otherwise
' it sets a flag so that OnHandleCreated fills it later. Selecting the first item raises
' SelectedIndexChanged, which disables the other fields' editors, then finds or creates a text box
' for the chosen field and places it to the right of the combobox. OnLayout realigns every editor
' tagged with a ListItem when the combobox changes size, and OnShow and OnRefresh rerun the
' configuration.
#Region "Imported Namespaces"

Imports System.ComponentModel
Imports System.Windows.Forms
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices

#End Region

''' <summary>
''' Represents a CustomControl that offers a combobox of the entity fields
''' which are of an extended type 'email', followed by an editor for the selected field.
''' </summary>
''' <remarks></remarks>
Partial Public Class EmailControl
    Inherits FormComponent

#Region "Private Member Variables"


    ''' <summary>
    ''' Set when Configure runs before the handle exists, so that OnHandleCreated fills the combobox
    ''' later; PopulateEmailFields clears it again.
    ''' </summary>
    Private m_bEmailComboNeedsToBeLoaded As Boolean = False

    Private m_sFieldString As String = String.Empty

    ' Stores the list items
    ' used to initialize the combobox of Email Fields.
    Private m_lstFields As List(Of ListItem) = New List(Of ListItem)(3)

    ''' <summary>
    ''' When True, Configure ignores FieldString and collects the fields from entity metadata
    ''' instead.
    ''' </summary>
    Private m_bAutoFindEmailFields As Boolean = True

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="EmailControl"/>
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region


#Region "Public Properties"

    Public Property AutoFindEmailFields() As Boolean
        Get
            Return m_bAutoFindEmailFields
        End Get
        Set(ByVal value As Boolean)
            m_bAutoFindEmailFields = value
        End Set
    End Property

    Public Property EmailFieldListWidth() As Integer
        Get
            Return EmailFieldList.Width
        End Get
        Set(value As Integer)
            ' Layout runs only when the width actually changes and a handle exists; OnLayout
            ' matches the property name passed here and moves the editors so they keep a 2 pixel
            ' gap after the list.
            If EmailFieldList.Width <> value Then
                EmailFieldList.Width = value
                If Me.IsHandleCreated Then
                    Me.LayoutEngine.Layout(Me, New LayoutEventArgs(Me, "EmailFieldListWidth"))
                End If
            End If
        End Set
    End Property

    Public Property FieldString As String
        Get
            Return m_sFieldString
        End Get
        Set(ByVal value As String)
            ' A null value is stored as an empty string, so Configure can always call Split on it.
            If value Is Nothing Then
                m_sFieldString = String.Empty
            Else
                m_sFieldString = value
            End If
        End Set
    End Property

#End Region

#Region "Public Methods"

    Protected Overrides Sub OnFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        MyBase.OnFormComponentConfig(FormTemplateContext)

        Configure(FormTemplateContext)

    End Sub

    Private Sub Configure(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        Try
            ' Convert.ToString turns a null property value into an empty string.
            FieldString = Convert.ToString(FormTemplateContext.Properties("FieldString"))

            ' Without these properties the list keeps its width and the fields are found.
            If ContextPropertyExists(FormTemplateContext, "EmailFieldListWidth") Then
                EmailFieldListWidth = Convert.ToInt32(FormTemplateContext.Properties("EmailFieldListWidth"))
            End If
            If ContextPropertyExists(FormTemplateContext, "AutoFindEmailFields") Then
                ' The flag is set from comparing the property value with True, so any other value
                ' turns automatic lookup off.
                AutoFindEmailFields = Equality.Equals(FormTemplateContext.Properties("AutoFindEmailFields"), True)
            End If
            Dim arrInternalFields As String()
            If m_bAutoFindEmailFields Then
                Dim entityInfo As EntityLevelMetaData
                entityInfo = ApplicationObject.Entity(FormTemplateContext.GE.EntityName).EntityMetaData
                Dim lstFields As List(Of String) = New List(Of String)(entityInfo.Fields.Count)
                For Each field As EntityFieldMetaData In entityInfo.Fields
                    ' Only fields whose ExtendedType matches "email" are kept, so an entity
                    ' without such fields yields an empty array and the combobox shows its
                    ' placeholder.
                    If Equality.Equals(field.ExtendedType, "email", True, True) Then
                        lstFields.Add(field.Name)
                    End If
                Next
                lstFields.TrimExcess()

                arrInternalFields = lstFields.ToArray
                entityInfo = Nothing

            Else
                ' For example, "HomeEmail|WorkEmail" gives two field names, and the list keeps the
                ' same order.
                arrInternalFields = m_sFieldString.Split("|"c)
            End If

            '' create the listitem objects for the EmailFieldList'
            m_lstFields = New List(Of ListItem)

            ' Gets the available fields.
            Dim afields As ZalleviaDataFieldsBase = FormTemplateContext.GE.Fields
            For Each sFieldName As String In arrInternalFields
                ' Fields that are not UpdateableThroughEmbedded are left out; each item shows the
                ' culture display name and carries the field name as Data, which the selection
                ' handler uses as the editor's control name.
                If afields.Item(sFieldName).UpdateableThroughEmbedded Then
                    m_lstFields.Add(New ListItem(afields.Item(sFieldName).DisplayNameWCulture, sFieldName))
                End If
            Next

            ' reset the local fields to nothing so it they are ready for any call to the microsoft.net framework garbage collector
            ' before this method call is finished.
            afields = Nothing

            ' since handle exists, populate the fields
            If Not Me.IsDisposed AndAlso Me.IsHandleCreated Then
                m_bEmailComboNeedsToBeLoaded = False
                PopulateEmailFields(m_lstFields)
            Else
                m_bEmailComboNeedsToBeLoaded = True
            End If
        Catch ex As Exception
            ' Failures are published and swallowed, so the combobox keeps whatever items it had
            ' before.
            ExceptionManager.Publish(ex)
        End Try

    End Sub


    Private Sub PopulateEmailFields(ByVal ListItems As List(Of Zallevia.Framework.Application.ListItem))
        EmailFieldList.Items.Clear()
        If Not ListItems Is Nothing AndAlso ListItems.Count > 0 Then
            EmailFieldList.Items.AddRange(ListItems.ToArray)
        Else
            ' The placeholder is a plain string, not a ListItem. Selecting it makes the selection
            ' handler find no ListItem and throw FormComponentException. The list is shrunk to the
            ' measured text width plus 5 pixels.
            EmailFieldList.Items.Add("No Email Fields")
            Using g As Graphics = Me.CreateGraphics()
                EmailFieldList.Width = CInt(g.MeasureString("No Email Fields", Me.Font).Width) + 5
            End Using
        End If
        ' Setting the index raises SelectedIndexChanged, which creates or shows the editor for the
        ' first field.
        EmailFieldList.SelectedIndex = 0
        m_bEmailComboNeedsToBeLoaded = False

    End Sub


#End Region


#Region "Event Handlers"


    ''' <summary>
    ''' Event handler for handling the selected index changed event of EmailFieldList
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EmailFieldList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailFieldList.SelectedIndexChanged

        Me.SuspendLayout()
        Dim selectedFieldListItem As ListItem = TryCast(EmailFieldList.SelectedItem, ListItem)
        Dim selectedFieldComponent As Control
        If Not selectedFieldListItem Is Nothing Then
            ' Every listed field's editor is disabled first, searching child controls recursively
            ' by field name, so that only the selected one ends up enabled.
            For Each item As ListItem In m_lstFields
                Dim arrFields As Control() = Me.Controls.Find(item.Data.ToString, True)
                For Each ctl As Control In arrFields
                    ctl.Enabled = False
                Next
            Next

            Dim selectedFieldName As String = selectedFieldListItem.Data.ToString()
            Dim arrFields2() As Control = Me.Controls.Find(selectedFieldName, True)

            If arrFields2.Length > 0 Then
                selectedFieldComponent = arrFields2(0)
            Else
                ' The text box is named after the field and tagged with its ListItem. The name
                ' lets later selections find it again, and the tag is what OnLayout uses to
                ' reposition it.
                Dim emailTextBox As New ZalleviaTextBox
                With emailTextBox
                    .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
                    .Name = selectedFieldName
                    .SetUserCredential(ApplicationObject.UserCredentials)
                    .DataField = selectedFieldName
                    .Parent = Me
                    .Tag = selectedFieldListItem
                End With

                ' The new text box receives this component's own template context through
                ' IFormComponent, as it would if it were placed on a form template directly.
                CType(emailTextBox, IFormComponent).FormComponentConfig(FormTemplateContext)

                ' The label is hidden and sized to zero so that only the edit area sits next to
                ' the combobox.
                emailTextBox.LabelSize = New Size(0, 0)
                emailTextBox.ShowLabel = False
                Me.Controls.Add(emailTextBox)
                selectedFieldComponent = emailTextBox
            End If

            selectedFieldComponent.Visible = True
            selectedFieldComponent.BringToFront()

            Dim nObjectLeft As Integer = EmailFieldList.Right + 2

            ' For example, with the list's Right at 120 and a client width of 400, the editor goes
            ' at left 122 with width 278 and height 20.
            selectedFieldComponent.SetBounds(nObjectLeft, 0, Me.ClientRectangle.Width - nObjectLeft, 20)

        End If
        ' Keeps the combobox above the editors, which were brought to front just before.
        EmailFieldList.BringToFront()
        If selectedFieldComponent IsNot Nothing Then
            selectedFieldComponent.Enabled = True
        Else
            ' Layout is resumed before throwing so that suspend and resume stay balanced when no
            ' field item was selected.
            Me.ResumeLayout(False)
            Throw New FormComponentException("The Email Form Component requires the entity to contain at least one field with an extended type of 'Email'.")
        End If

        Me.ResumeLayout(False)

    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        If m_bEmailComboNeedsToBeLoaded Then
            ' BeginInvoke defers the fill until after handle creation finishes, and it passes the
            ' list that Configure built.
            Me.BeginInvoke(New Action(Of List(Of ListItem))(AddressOf PopulateEmailFields), m_lstFields)
        End If
    End Sub

    Protected Overrides Sub OnShow(ByVal Refresh As Boolean)
        MyBase.OnShow(Refresh)
        If Refresh Then
            ' Only a refreshing show rebuilds the field list; a plain show keeps the current
            ' items.
            OnFormComponentConfig(FormTemplateContext)
        End If
    End Sub

    Protected Overrides Sub OnRefresh()
        MyBase.OnRefresh()

        OnFormComponentConfig(FormTemplateContext)
    End Sub

    Protected Overrides Sub OnLayout(e As System.Windows.Forms.LayoutEventArgs)
        MyBase.OnLayout(e)

        ' Reacts to the layout raised by the EmailFieldListWidth setter, or to a bounds change of
        ' the combobox. In both cases every editor tagged with a ListItem is moved to the same
        ' position the selection handler uses.
        If (e.AffectedControl Is Me AndAlso e.AffectedProperty = "EmailFieldListWidth") OrElse (e.AffectedControl Is EmailFieldList AndAlso e.AffectedProperty = "Bounds") Then
            Me.SuspendLayout()

            Dim boundedControlLeft As Integer = EmailFieldList.Right + 2
            For Each boundedControl As Control In Me.Controls
                If TypeOf boundedControl.Tag Is ListItem Then
                    boundedControl.SetBounds(boundedControlLeft, 0, Me.ClientRectangle.Width - boundedControlLeft, 20)
                End If
            Next

            Me.ResumeLayout(False)
        End If
    End Sub

#End Region

End Class
