Option Strict On
Option Explicit On

Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Application

Imports System.ComponentModel
Imports System.ComponentModel.Design

<ToolboxBitmap(GetType(ZalleviaComboBox), "Zallevia.Framework.WindowsControls.ZalleviaComboBox.bmp"), ToolboxItem(True)> _
Partial Public Class ZalleviaComboBox
    Inherits ZalleviaDataFieldControlBase

#Region "Data And Constructor"
#Region "Private Data"

    ''' <summary>
    ''' Set by Add and at the end of LoadPossibleValues, and cleared only by Clear. While it is
    ''' True, LoadPossibleValues returns at once, so items added by hand before configuration
    ''' stop the metadata or database list from loading.
    ''' </summary>
    Private m_bPossibleValuesLoaded As Boolean = False

#End Region

    ''' <summary>
    ''' InternalControl is set after InitializeComponent, because cmbBox does not exist before
    ''' that call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InternalControl = cmbBox

    End Sub

#End Region

#Region " Public Interface Methods/Properties "

    ''' <summary>
    ''' For the ComboBox, EnableKey always returns True and ignores assignments.
    ''' </summary>
    ''' <remarks>The ComboBox handles key presses itself due to "Auto-Select", so EnableKey is declared explicitly.</remarks>
    <Browsable(False), Category("Zallevia")> Public Overloads Property EnableKey() As Boolean
        Get
            ' Always True, because the inner combo box handles its own keys for auto-select.
            ' Assigned values are discarded.
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' DisplayDataSource acts as a wrapper around the ComboBox.DataSource property, and provides the data source
    ''' for the ComboBox to display.  It is used when the ComboBox is data bound.
    ''' </summary>
    ''' <value>A data source, such as a DataView.</value>
    <Browsable(False), Category("Zallevia")> Public Property DisplayDataSource() As Object
        Get
            Return cmbBox.DataSource
        End Get
        Set(ByVal Value As Object)
            cmbBox.DataSource = Value
        End Set
    End Property

    ''' <summary>
    ''' DisplayMember acts as a wrapper around the ComboBox.DisplayMember property, and provides the property
    ''' used in the data source for the ComboBox to display.  It is used when the ComboBox is data bound.
    ''' </summary>
    ''' <value>An assignable field of the data source, such as "Name".</value>
    <Browsable(True), Category("Zallevia"), DefaultValue("")> Public Overloads Property DisplayMember() As String
        Get
            Return cmbBox.DisplayMember
        End Get
        Set(ByVal Value As String)
            cmbBox.DisplayMember = Value
        End Set
    End Property

    ''' <summary>
    ''' ValueMember acts as a wrapper around the ComboBox.ValueMember property, and provides the property
    ''' used in the data source for the ComboBox ValueMember.
    ''' </summary>
    ''' <value>An assignable field of the data source, such as "Id".</value>
    <Browsable(True), Category("Zallevia")> Public Overloads Property ValueMember() As String
        Get
            Return cmbBox.ValueMember
        End Get
        Set(ByVal Value As String)
            cmbBox.ValueMember = Value
        End Set
    End Property

    ''' <summary>
    ''' For the ComboBox, Text wraps the Text property of the internal combo box.
    ''' </summary>
    <DefaultValue("Returns the Text displayed in the combo box.")> Public Overloads Property Text() As String
        Get
            Return cmbBox.Text
        End Get
        Set(ByVal Value As String)
            cmbBox.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds a value to the ComboBox.
    ''' </summary>
    ''' <param name="ListItem">A ListItem instance that holds the data to be added.</param>
    ''' <returns>Zero-based Index in the internal collection where the object is added.</returns>
    Public Function Add(ByVal ListItem As Zallevia.Framework.Application.ListItem) As Integer
        ' Items cannot change while a data source is bound, so this throws the control's own
        ' exception first.
        If Not DisplayDataSource Is Nothing Then
            Throw New ZalleviaBoundComboBoxException("Cannot modify the Items collection when the DisplayDataSource property is set.")
        End If
        ' Set before the item is added, so even a manually filled list counts as loaded.
        m_bPossibleValuesLoaded = True
        Return cmbBox.Items.Add(ListItem)
    End Function

    ''' <summary>
    ''' Adds a value to the ComboBox.
    ''' </summary>
    ''' <param name="Value">Any value to add to the ComboBox</param>
    Public Sub Add(ByVal Value As Object)
        ' The display text is the string form of the value, while the original object stays as
        ' the item data that Value returns.
        Add(New Zallevia.Framework.Application.ListItem(Convert.ToString(Value), Value))
    End Sub

    ''' <summary>
    ''' Indicates the index of the cmbBox object that is selected in the control
    ''' </summary>
    <Browsable(False), Category("Zallevia")> Public Overloads Property SelectedIndex() As Integer
        Get
            Return cmbBox.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            cmbBox.SelectedIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the combo box control items are presented sorted
    ''' </summary>
    <Browsable(True), Category("Zallevia")> Public Overloads Property Sorted() As Boolean
        Get
            Return cmbBox.Sorted
        End Get
        Set(ByVal Value As Boolean)
            cmbBox.Sorted = Value
        End Set
    End Property

    ''' <summary>
    ''' Retrieves a value indicating if drag and drop operations are allowed on this control.
    ''' </summary>
    <Category("Zallevia"), Browsable(True)> _
    Public Overrides Property AllowDrop() As Boolean
        Get
            Return cmbBox.AllowDrop
        End Get
        Set(ByVal value As Boolean)
            cmbBox.AllowDrop = value
        End Set
    End Property

    ''' <summary>
    ''' Removes all objects from the combo box
    ''' </summary>
    Public Overloads Sub Clear()
        ' Both member names are saved before the data source is dropped and restored
        ' afterwards, so later loads still see the names the form template set.
        Dim sDisplayMember As String = DisplayMember
        Dim sValueMember As String = ValueMember
        If Not DisplayDataSource Is Nothing Then
            DisplayDataSource = Nothing
        End If
        cmbBox.Items.Clear()
        ' Resetting the flag lets the next LoadPossibleValues call load the list again.
        m_bPossibleValuesLoaded = False
        ValueMember = sValueMember
        DisplayMember = sDisplayMember
    End Sub

#End Region

#Region "Aliased Public Properties/Methods/Interfaces"

    ''' <summary>
    ''' Returns the amount of data in the ComboBox
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property Count() As Integer
        Get
            Return cmbBox.Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the drop-down style of the Combo box control
    ''' </summary>
    <Browsable(True), Category("Zallevia")> Public Property DropDownStyle() As System.Windows.Forms.ComboBoxStyle
        Get
            Return Me.cmbBox.DropDownStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.ComboBoxStyle)
            Me.cmbBox.DropDownStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the object in the ComboBox at the given index.
    ''' </summary>
    <Browsable(False)> Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
        Get
            Return cmbBox.Items(Index)
        End Get
    End Property

    ''' <summary>
    ''' Returns the object in the ComboBox that contains the given text.
    ''' </summary>
    <Browsable(False)> Default Public ReadOnly Property Item(ByVal Text As String) As Object
        Get
            ' FindStringExact ignores case. An unknown text throws rather than returning
            ' Nothing.
            Dim nIndex As Integer = cmbBox.FindStringExact(Text)
            If nIndex < 0 Then
                Throw New ZalleviaBoundComboBoxException(Text & " is not an item in the Combo Box.")
            Else
                Return Me.Item(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Removes the first occurance of the object passed.
    ''' </summary>
    ''' <param name="Text">The text to remove if it is in the ComboBox.</param>
    Public Sub Remove(ByVal Text As String)
        ' No match is ignored. A match still goes through RemoveAt, which throws while a
        ' DisplayDataSource is bound.
        Dim nIndex As Integer = cmbBox.FindStringExact(Text)

        If nIndex < 0 Then
            Exit Sub
        Else
            Me.RemoveAt(cmbBox.FindStringExact(Text))
        End If
    End Sub

    ''' <summary>
    ''' Removes the item from the ComboBox in the given index.
    ''' <para>
    ''' Will throw an exception if there is a DisplayDataSource present on the control instance.
    ''' </para>
    ''' </summary>
    ''' <param name="Index">Zero-based index of the item to remove.</param>
    Public Sub RemoveAt(ByVal Index As Integer)
        If Not DisplayDataSource Is Nothing Then
            Throw New ZalleviaBoundComboBoxException("Cannot modify the Items collection when the DisplayDataSource property is set.")
        End If
        cmbBox.Items.RemoveAt(Index)
    End Sub

    ''' <summary>
    ''' Indicates the maximum number of characters that can be entered in the edit control
    ''' of the combo box control.
    ''' </summary>
    <Browsable(True), Category("Zallevia")> Public Property MaxLength() As Integer
        Get
            Return Me.cmbBox.MaxLength
        End Get
        Set(ByVal Value As Integer)
            Me.cmbBox.MaxLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the label control's boundaries are automatically resized to fit its contents or not. 
    ''' </summary>
    <Browsable(True), Category("Zallevia")> Public Overloads Property LabelAutoSize() As Boolean
        Get
            Return Me.lblInner.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            Me.lblInner.AutoSize = Value
        End Set
    End Property

#End Region

#Region "Value/Values / Possible Values Property"
    ''' <summary>
    ''' Returns the selected value of the ComboBox, the data of the selected item, or its text.
    ''' Any changes to this property are not written to a data source.
    ''' </summary>
    ''' <value>The value to select, or the text to show if no item matches.</value>
    ''' <returns>The selected value, the data of the selected item, or the text of the ComboBox.</returns>
    <Browsable(False), Category("Zallevia")> Public Overrides Property Value() As Object
        Get
            ' Checked in this order: the bound SelectedValue, then the data of the selected
            ' ListItem, then the free text. The cast below relies on every unbound item having
            ' come in through Add, which always wraps it in a ListItem.
            If (Not Me.DisplayDataSource Is Nothing) AndAlso (Not Me.cmbBox.SelectedValue Is Nothing) Then
                Return Me.cmbBox.SelectedValue
            ElseIf Not Me.cmbBox.SelectedItem Is Nothing Then
                Return CType(Me.cmbBox.SelectedItem, Zallevia.Framework.Application.ListItem).Data
            ElseIf Me.SelectedIndex < 0 AndAlso Me.Text = Nothing Then
                Return Nothing
            Else
                Return Me.Text
            End If
        End Get
        Set(ByVal Value As Object)
            'Return if passed Nothing
            If Value Is Nothing Then
                ' Assigning Nothing leaves the current selection and text unchanged. Only
                ' Clear empties the control.
                Return
            End If
            'If there is a display data source, not need to loop to find a match. Just set the selected value of the combo
            If Not Me.DisplayDataSource Is Nothing Then
                Me.cmbBox.SelectedValue = Value
            Else 'No display data source, lets see if we get a match on the item data
                For Each li As Framework.Application.ListItem In Me.cmbBox.Items
                    ' Uses the Equals of the stored data, so the types must agree. For
                    ' example, Integer 5 does not match Long 5, and "5" does not match 5.
                    If li.Data.Equals(Value) Then
                        Me.cmbBox.SelectedItem = li
                        Exit Property
                    End If
                Next
                'when we are here we did not find a match, so just set the text
                Me.cmbBox.Text = Value.ToString()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Fills the list once per instance from the field metadata or the database, keeping the
    ''' current value across the reload. It is called from template configuration and again on
    ''' PostConfig, where the flag makes the second call return at once.
    ''' </summary>
    Private Sub LoadPossibleValues()
        If m_bPossibleValuesLoaded Then
            Exit Sub
        End If
        If m_oZalleviaApplication Is Nothing Then
            'load app object
            m_oZalleviaApplication = New Application.ZalleviaApplication(UserCredential)
        End If
        Dim sEntityName As String
        Dim sFieldName As String
        Dim FldMD As Zallevia.Framework.BusinessLogic.EntityFieldMetaData
        ' Comparing with vbNullString is also true for an empty string, so both Nothing and ""
        ' are rejected.
        If DataField = vbNullString Then
            Throw New ZalleviaDataFieldDoesNotExist(Name & " " & BoundControls.ExceptionResourceString.ResourceManager.GetString("ZalleviaDataFieldDoesNotExist"))
        End If
        ' Captured before Clear runs below, because Clear removes the items that the current
        ' value is found in.
        Dim oValueBeforeReset As Object = Value
        ' Only when the control holds no value yet does the field value get read straight from
        ' the record, so a value chosen on screen is not overwritten by a repeated pass.
        If (oValueBeforeReset Is Nothing) AndAlso (DataField.Length > 0) AndAlso (Not (Me.FormTemplateContext.GE Is Nothing)) Then
            'The control exists inside a compatible template, but has not yet been initialized from
            'the underlying DataField via value assignment/loading process.  It is important to preserve
            'the initial entity field value prior to configuration/reset operations that will occur
            'shortly, and are necessary to initialize the Possible values present in the underlying
            'combo-box.

            'However, if the PossibleValues constructive pass has already taken place, and we are simply
            'resetting things, typically only inputdirection mode has changed, then we don't need to
            'do this again. Only do it on an initial possible values pass

            oValueBeforeReset = Me.FormTemplateContext.GE.GetValue(DataField)
        End If
        Dim GE As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase = Nothing
        Dim FieldDispInfo As Zallevia.Framework.BusinessLogic.EntityFieldValueMetaData
        'Try to determine the object who could hold information about this field
        'first, get the name of the entity and field that the form wants
        sEntityName = Me.FormTemplateContext.GE.EntityName
        sFieldName = DataField
        FldMD = m_oZalleviaApplication.Entity(sEntityName).EntityMetaData.Fields(sFieldName)
        ' A field not in the table is virtual, and its possible values may belong to the field
        ' it joins to.
        If FldMD.InTable = False Then
            'if fld md is not in table, look at the field md associated with its joinforeignkey
            'this will determine if we are actually a virtual field for which info may not be directly
            'available from the instance of the field object we are referring to at this time.
            'This case can occur in virtual joined fields. we need to
            'do a reverse lookup on the field linking type to get an actual instance
            'of the field pointing to another entity
            If (String.Compare(FldMD.VirtualFieldType, "Joined", True) = 0) AndAlso Len(FldMD.JoinForeignKey) > 0 Then
                Dim JoinFldMD As Zallevia.Framework.BusinessLogic.EntityFieldMetaData = m_oZalleviaApplication.Entity(sEntityName).EntityMetaData.Fields(FldMD.JoinForeignKey)

                'The join field may point to a linked entity over an embedded link.
                If (JoinFldMD.LinkType = FieldLinkType.Embedded) AndAlso _
                    JoinFldMD.LinkedEntity.Trim.Length > 0 AndAlso JoinFldMD.LinkedEntityField.Trim.Length > 0 Then
                    'at this point, we know the field is a virtual field and a join field
                    'to another entity. Furthermore, the link goes over an embedded field, so the
                    'possible values are stored in the field definition of the embedded entity target.
                    'The entity name and field name arguments are therefore taken from that target.
                    Dim ef As Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase = Me.FormTemplateContext.GE.Fields(sFieldName)
                    GE = Me.GetEmbeddedEntityTarget(ef.JoinedEntity, ef.JoinedField)
                    ef = Nothing
                    ' When no target is found, the metadata of the original field is kept.
                    If Not GE Is Nothing Then
                        'Note the entityname comes back in as a LONG value
                        sEntityName = m_oZalleviaApplication.GetEntityName(Convert.ToInt64(GE.GetValue("EntityID")))
                        sFieldName = Convert.ToString(GE.GetValue("Name"))
                        FldMD = m_oZalleviaApplication.Entity(sEntityName).EntityMetaData.Fields(sFieldName)
                    End If
                End If
            End If
        End If

        'check what type of field this is
        If FldMD.ValueListType = FieldValueListType.StaticFieldValues Then
            'this is a static field, we hit the cached possible values as they
            'are not going to change on us and thus we can cache the values
            'and display them for each casting/instance of this control
            Me.Clear()
            'add a blank item here if field is not required
            If Not Required Then
                ' The blank entry holds "" as its data, so choosing it yields an empty string,
                ' not Nothing.
                Add("")
            End If
            If FldMD.FieldValues Is Nothing = False Then
                For Each FieldDispInfo In FldMD.FieldValues
                    'If the display member is the description, add a list item with the description as display text,
                    'otherwise add the value only
                    If String.Compare(DisplayMember, "description", True) = 0 Then
                        Add(New Zallevia.Framework.Application.ListItem(FieldDispInfo.Description, FieldDispInfo.Value))
                    Else
                        Add(FieldDispInfo.Value)
                    End If
                Next
            End If
        Else
            LoadDynamicPossValues(sEntityName, sFieldName)
        End If
        'reset/preserve instance value in case not-constructive-pass 
        Value = oValueBeforeReset
        'set module-level bool to mark initialed-posvals-pass for this instance
        m_bPossibleValuesLoaded = True
    End Sub

    ''' <summary>
    ''' When building a dynamic, unprotected list of possible values from a non-cached entity
    ''' that lists the possible values in fieldvalues, we can optimize the loading of the
    ''' possible values by doing a direct query. 
    ''' </summary>
    ''' <param name="EntityName">Entity name of fields to be pulled.</param>
    ''' <param name="FieldName">Name of field to be pulled.</param>
    Private Sub LoadDynamicPossValues(ByVal EntityName As String, ByVal FieldName As String)
        Dim da As New Zallevia.Framework.DataServices.DataAction(Me.UserCredential)
        Dim dt As DataTable
        Dim parms(1) As IDataParameter
        parms(0) = da.GetDataParameter("@EntityName", SqlDbType.NVarChar, EntityName)
        parms(1) = da.GetDataParameter("@FieldName", SqlDbType.NVarChar, FieldName)
        ' Only the database name from the credential is joined into the text. Entity and field
        ' names go in as parameters.
        Dim sSQL As String = "EXEC " & Me.UserCredential.EntitiesDatabase & ".dbo.spGetEntFieldValByName @EntityName, @FieldName"
        Try

            'The stored procedure returns the possible values; if the result has the DisplayMember and
            'ValueMember columns it is bound as the data source, otherwise the first column is added.
            dt = da.GetDataTableParametrized(sSQL, CommandType.Text, parms)
            If Not dt Is Nothing Then
                ' The table is bound only when both member names are columns of the result.
                ' Otherwise only the first column is used, as plain values.
                If dt.Columns.Contains(DisplayMember) AndAlso dt.Columns.Contains(ValueMember) Then
                    'The column exists. Set the data source and valueMember and display member
                    If Not Required Then
                        ' The exception is thrown only so it can be published. Binding still
                        ' goes ahead, and no blank entry is added to a bound list.
                        Try
                            Throw New ZalleviaBoundComboBoxException(Me.Name & " is configured to use a DisplayDataSource. This field must explicitly define a blank value if it requires one, because it cannot be marked as Not required.")
                        Catch ex As Exception
                            ExceptionManager.Publish(ex)
                        End Try
                    End If
                    DisplayDataSource = dt
                Else
                    If DisplayMember <> vbNullString AndAlso Not dt.Columns.Contains(DisplayMember) Then
                        Try
                            Throw New ZalleviaBoundComboBoxException(Me.Name & " is configured to use a DisplayMember [" & DisplayMember & "] that does not exist in the DisplayDataSource.")
                        Catch ex As Exception
                            ExceptionManager.Publish(ex)
                        End Try
                    End If

                    If ValueMember <> vbNullString AndAlso Not dt.Columns.Contains(ValueMember) Then
                        Try
                            Throw New ZalleviaBoundComboBoxException(Me.Name & " is configured to use a ValueMember [" & ValueMember & "] that does not exist in the DisplayDataSource.")
                        Catch ex As Exception
                            ExceptionManager.Publish(ex)
                        End Try
                    End If

                    ' Add throws while a data source is bound, so the binding is dropped
                    ' before the rows are added.
                    Me.DisplayDataSource = Nothing
                    Me.Clear()
                    'add a blank item here if field is not required
                    If Not Required Then
                        Add("")
                    End If
                    For Each dr As DataRow In dt.Rows
                        ' Only the first column of each row is used. The raw value is kept as
                        ' the item data, and its string form is shown.
                        Add(dr.Item(0))
                    Next
                End If
            Else 'empty results
                ' A missing table leaves the list empty. LoadPossibleValues still marks the
                ' values as loaded afterwards.
                Clear()
            End If
        Catch ex As Exception
            ' Rethrows with the original stack. Nothing is cleaned up here.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns an instance of the ZalleviaGenericEntityBase class of the embedded entity that
    ''' the GE argument provides access to.
    ''' </summary>
    ''' <param name="EntityName">The entityname of the target field.</param>
    ''' <param name="FieldName">The fieldname of the target field.</param>
    ''' <returns>An instance of the ZalleviaGenericEntityBase class of the embedded entity</returns>
    Private Function GetEmbeddedEntityTarget(ByVal EntityName As String, ByVal FieldName As String) As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
        ' Follows a chain of virtual joined fields across embedded links, recursively, to the
        ' EntityFields record of the last field. Returns Nothing when the entity or field
        ' metadata is missing, or when that last record is itself linked as embedded.
        If m_oZalleviaApplication Is Nothing Then
            'load app object
            m_oZalleviaApplication = New Application.ZalleviaApplication(UserCredential)
        End If
        Dim EntInfo As EntityInfo = Me.m_oZalleviaApplication.Entity(EntityName)
        If EntInfo Is Nothing Then
            Return Nothing
        End If
        Dim FldMD As EntityFieldMetaData = EntInfo.EntityMetaData.Fields(FieldName)
        If FldMD Is Nothing Then
            Return Nothing
        End If

        Dim GE As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase = Me.m_oZalleviaApplication.GetEntityObject("EntityFields", FldMD.ID)
        'Is this really a composite field?
        If FldMD.InTable = False AndAlso FldMD.Updateable = False AndAlso (FldMD.JoinedEntity <> vbNullString) _
                                    AndAlso (FldMD.JoinedField <> vbNullString) _
                                    AndAlso FldMD.JoinForeignKey <> vbNullString Then
            Dim sOtherEntity As String = FldMD.JoinedEntity
            Dim sOtherField As String = FldMD.JoinedField
            'This Field is a virtual field that has an underlying link to another table
            Dim JoinFldMD As EntityFieldMetaData = EntInfo.EntityMetaData.Fields(FldMD.JoinForeignKey)
            If JoinFldMD.LinkType = FieldLinkType.Embedded Then
                'There is an embedded link, it could be from an instance of the ZalleviaEntity class.  We can get the embedded entity target
                'from the cache since there is no embedded link on the EntityFields object
                Dim GEEmbeddedEntity As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase = GetEmbeddedEntityTarget(sOtherEntity, sOtherField)
                If Not GEEmbeddedEntity Is Nothing Then
                    GE = GEEmbeddedEntity
                End If
            End If
        End If
        ' The comparison ignores case, so "Embedded" and "EMBEDDED" also lead to Nothing.
        If Not (String.Compare(Convert.ToString(GE.GetValue("LinkType")), "embedded", True) = 0) Then
            Return GE
        End If

        Return Nothing

    End Function

#End Region

    ''' <summary>
    ''' Repeats the load after configuration. It does nothing if the values are already loaded.
    ''' </summary>
    Private Sub InitProperties() Handles MyBase.PostConfig
        LoadPossibleValues()
    End Sub

    Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.HandleCreated
        'Call Layout controls
        If DesignMode Then
            ' Only in the designer is layout forced at handle creation, so the label placement
            ' shows on the design surface.
            BoundComboBox_Layout(Nothing, Nothing)
        End If
    End Sub

    Private Sub BoundComboBox_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        'Delegate further handling to the Layout controls method in the base class
        LayoutLabelControls(1, Me, ShowLabel, Label, Me.InternalControl, lblNoAccess)
    End Sub

    ''' <summary>
    ''' Indicates the maximum number of items that can be displayed in the drop-down portion of the combo box control.
    ''' </summary>
    <Browsable(True), Category("Zallevia")> Public Property MaxDropDownItems() As Integer
        Get
            Return Me.cmbBox.MaxDropDownItems
        End Get
        Set(ByVal Value As Integer)
            Me.cmbBox.MaxDropDownItems = Value
        End Set
    End Property

    Protected Overrides Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        MyBase.DoFormComponentConfig(FormTemplateContext)

        'Get a reference to the TemplateContext's ZalleviaProperties collection
        With FormTemplateContext.Properties
            ' Style accepts 0, 1 or 2, or the names DropDown, DropDownList or Simple in any
            ' case. For example, "2" or "simple" both give Simple. Any other value, or none at
            ' all, leaves the style unchanged.
            If IsNumeric(.GetProperty("Style")) = True Then
                Select Case CInt(.GetProperty("Style"))
                    Case 0
                        Me.DropDownStyle = ComboBoxStyle.DropDown
                    Case 1
                        Me.DropDownStyle = ComboBoxStyle.DropDownList
                    Case 2
                        Me.DropDownStyle = ComboBoxStyle.Simple
                End Select
            Else
                Select Case Convert.ToString(.GetProperty("Style")).ToUpper()
                    Case "DROPDOWN"
                        Me.DropDownStyle = ComboBoxStyle.DropDown
                    Case "DROPDOWNLIST"
                        Me.DropDownStyle = ComboBoxStyle.DropDownList
                    Case "SIMPLE"
                        Me.DropDownStyle = ComboBoxStyle.Simple
                End Select
            End If

            'Many fields will not specify exactly which field values they want bound to the combobox.  Therefore
            'the default values are probably the best bet.
            If (Convert.ToString(.GetProperty("ValueMember")) <> vbNullString) Then
                ValueMember = Convert.ToString(.GetProperty("ValueMember"))
            End If
            If (Convert.ToString(.GetProperty("DisplayMember")) <> vbNullString) Then
                DisplayMember = Convert.ToString(.GetProperty("DisplayMember"))
            End If

            'Load up possible values here.  This will be overwritten later if possible values come from
            'a database
            LoadPossibleValues()

            'Set selected index before handle, before entity config.
            Me.Value = FormTemplateContext.GE.GetValue(Me.DataField)


            ' Only a new record (RecordID of zero or less) with a required, empty field gets
            ' the first item selected. Existing records keep their empty value.
            If (Me.Value Is Nothing OrElse (Me.Value.ToString.Trim.Length = 0)) AndAlso _
                    FormTemplateContext.GE.RecordID <= 0 AndAlso _
                    FormTemplateContext.GE.Fields(DataField).IsRequired = True Then

                If Me.cmbBox.Items.Count > 0 Then
                    Me.cmbBox.SelectedIndex = 0
                End If
            End If

        End With

        ' Runs after the value is set, so run-mode settings see the selected value.
        DoFormComponentConfigRunMode(FormTemplateContext)


    End Sub

    ''' <summary>
    ''' Wired to three events, so one change can push the value to the base class more than
    ''' once. Typed text is pushed too.
    ''' </summary>
    Private Sub cmbBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBox.SelectedIndexChanged, cmbBox.TextChanged, cmbBox.SelectedValueChanged
        'Pass the current value on to the base class when the selection or text changes
        MyBase.Value = Me.Value
    End Sub

End Class
