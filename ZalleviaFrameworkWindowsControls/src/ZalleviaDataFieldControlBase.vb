Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.Threading
Imports System.ComponentModel

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.Address
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.LoginServices
Imports Zallevia.Framework.DataServices
Imports ZalleviaApplication = Zallevia.Framework.Application.ZalleviaApplication
Imports Zallevia.Framework.WindowsControls.BoundControls

''' <summary>
''' Provides a base class for all Zallevia Boundcontrols. This class may not be used directly.
''' </summary>
<ToolboxItem(False)> _
Public Class ZalleviaDataFieldControlBase
	Inherits ZalleviaControlBase
	Implements IZalleviaDataFieldControlBase
       Private m_bStopInitialization As Boolean = False
       ''' <summary>
       ''' Shared, so the schema built at design time is cached once per process and used by every
       ''' instance. Outside design mode the getter returns only what was cached, which may be
       ''' Nothing.
       ''' </summary>
       Private Shared oDataSource As Object
       Protected Event PreConfig()
       Protected Event PostConfig()



	''' <summary>
	''' Allows derived classes to stop Preconfiguration at certain points
	''' </summary>
	Protected Friend Property StopInitialization() As Boolean
		Get
			Return m_bStopInitialization

		End Get
		Set(ByVal Value As Boolean)
			m_bStopInitialization = Value
		End Set
	End Property

#Region " Public Properties "
	<Category("Data")> _
	<TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design")> _
	<RefreshProperties(RefreshProperties.All)> _
	<Browsable(False)> _
	Public ReadOnly Property DataSource() As Object
		Get
			If DesignMode Then
				If oDataSource Is Nothing Then
					Dim aps As ZalleviaApplication
					Dim ds As DataSet
					Dim dt As DataTable
					Dim list, fieldList As String()
					Dim oLogin As ZalleviaLogin
					Dim uc As UserCredentials

                       ' The DataControl's data source is preferred. Only when it has none is a
                       ' login made and the entity schema read from the application.
                       If Not DataControl Is Nothing AndAlso Not DataControl.DataSource Is Nothing Then
                           oDataSource = DataControl.DataSource
                       Else
                           oLogin = New ZalleviaLogin
                           uc = oLogin.Login
                           aps = New ZalleviaApplication(uc)

                           ds = New DataSet
                           list = aps.GetEntityList
                           If Not list Is Nothing Then

                               Dim x, y As Integer
                               ' One DataTable per entity, with one untyped column per field
                               ' name. An empty or Nothing entity list still caches an empty
                               ' DataSet, so the schema is not read again.
                               For x = 0 To list.Length - 1
                                   dt = New DataTable(list(x))
                                   fieldList = aps.GetEntityFieldList(list(x))
                                   If Not fieldList Is Nothing Then
                                       For y = 0 To fieldList.Length - 1
                                           dt.Columns.Add(New DataColumn(fieldList(y)))
                                       Next
                                   End If
                                   ds.Tables.Add(dt)
                               Next
                           End If

                           oDataSource = ds
                       End If
				End If
			End If
			Return oDataSource
		End Get

	End Property

	''' <summary>
	''' Entity field to which this bound control can be bound
	''' </summary>
	<Category("Zallevia")> _
	<Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor))> _
	<DefaultValue("")> _
	<Browsable(True)> _
	Public Overridable Property DataField() As String Implements IZalleviaDataFieldControlBase.DataField
		Get
			Return m_sDataField

		End Get
		Set(ByVal Value As String)
			'If the DataField contains multiple values, take the substring that occurs after the last '.' in the data field name
			If Not Value Is Nothing AndAlso Convert.ToString(Value).IndexOf(".") >= 0 Then
				' Only the text after the last dot is kept. "Contact.Address.City" is stored
				' as "City".
				m_sDataField = Value.Substring(Value.LastIndexOf(".") + 1)
			Else
				'otherwise, just return the data field value
				m_sDataField = Value
			End If
		End Set
       End Property


       ''' <summary>
       ''' Control that represents the Label
       ''' </summary>
	Protected Overridable ReadOnly Property Label() As Control
		Get
			Return lblInner

		End Get
	End Property

       ''' <summary>
       ''' Font of the control
       ''' </summary>
       Public Overrides Property Font() As System.Drawing.Font Implements IZalleviaDataFieldControlBase.Font
           Get
               Return m_Font
           End Get
           Set(ByVal Value As System.Drawing.Font)
               m_Font = Value
           End Set
       End Property

	<Category("Zallevia")> _
	<Browsable(True)> _
	Public Overridable Property LabelRequiredFont() As System.Drawing.Font Implements IZalleviaDataFieldControlBase.LabelRequiredFont
		Get
			Return m_oRequiredLabelFont

		End Get
		Set(ByVal Value As System.Drawing.Font)
			m_oRequiredLabelFont = Value
		End Set
	End Property


       ''' <summary>
       ''' Alignment for the Label
       ''' </summary>
	<Browsable(True)> _
	<Category("Zallevia")> _
	Public Overridable Property LabelTextAlign() As ContentAlignment Implements IZalleviaDataFieldControlBase.LabelTextAlign
		Get
			Return lblInner.TextAlign

		End Get
		Set(ByVal Value As ContentAlignment)
			lblInner.TextAlign = Value

		End Set
	End Property


       ''' <summary>
       ''' Caption for the Label
       ''' </summary>
	<Browsable(True)> _
	<Category("Zallevia")> _
	<DefaultValue("")> _
	Public Overridable Property LabelText() As String Implements IZalleviaDataFieldControlBase.LabelText
		Get
			Return Label.Text

		End Get
		Set(ByVal Value As String)
			If Not Value Is Nothing Then
				Label.Text = Value.Trim
			Else
				Label.Text = ""
			End If
		End Set
       End Property


       ''' <summary>
       ''' Size of the Label
       ''' </summary>
	<Category("Zallevia")> _
	<Browsable(True)> _
	Public Property LabelSize() As System.Drawing.Size Implements IZalleviaDataFieldControlBase.LabelSize
		Get
			Return Label.Size

		End Get
		Set(ByVal Value As System.Drawing.Size)
			Label.Size = Value

		End Set
       End Property


       ''' <summary>
       ''' Font of the Label
       ''' </summary>
	<Category("Zallevia")> _
	<Browsable(True)> _
	Public Overridable Property LabelFont() As System.Drawing.Font Implements IZalleviaDataFieldControlBase.LabelFont
		Get
			Return Label.Font

		End Get
		Set(ByVal Value As System.Drawing.Font)
			Label.Font = Value

		End Set
	End Property


       ''' <summary>
       '''  Determines if the Label should be displayed or not
       ''' </summary>
	<Category("Zallevia")> _
	<Browsable(True)> _
	Public Property ShowLabel() As Boolean Implements IZalleviaDataFieldControlBase.ShowLabel
		Get
			Return m_bShowLabel

		End Get
		Set(ByVal Value As Boolean)
			m_bShowLabel = Value
			Label.Visible = Value
		End Set
	End Property


	''' <summary>
	''' Configures the control based on the metadata of its data field
	''' </summary>
	Protected Overridable Sub SetControlMetaData()
		' Once no context or GE is found, StopInitialization stays True. Every later call
		' exits here until a derived class sets it back to False.
		If Me.StopInitialization = True Then Exit Sub
		If FormTemplateContext Is Nothing Then
			Me.StopInitialization = True
			Exit Sub
		End If
		If FormTemplateContext.GE Is Nothing Then
			Me.StopInitialization = True
			Exit Sub
		End If
		'set the security for the underlying field
		SetSecurity()
		' The GE caption and the required font are applied only when the label is shown and
		' still has no text. A caption set earlier is never replaced here.
		If ShowLabel Then
			If LabelText.Length = 0 Then
				If Not DataField Is Nothing Then
					'if the data field has a caption, set the label caption
					If Not FormTemplateContext.GE.Fields(DataField) Is Nothing Then
						LabelText = FormTemplateContext.GE.Fields(DataField).DisplayNameWCulture
					End If
				End If
				If Required Then
					'if this field is required, use the required label font
					LabelFont = LabelRequiredFont
				End If
			End If
		End If
		' ExtendedType is assigned only for fields that exist in the GE. Its setter rebuilds
		' the message filter, so DataField and the GE must already be valid.
		If Not DataField Is Nothing AndAlso Not FormTemplateContext.GE.Fields(DataField) Is Nothing Then
			'set the extended type from the ge after we have checked security
			ExtendedType = ConvertExtendedType.StringToExtendedType(FormTemplateContext.GE.Fields(DataField).ExtendedType)
			ConfigureDataFieldObject()
		End If
	End Sub

	Protected Overridable Sub SetValueFromGe()
		If Not DisableGeDataTransfer AndAlso (Not (Me.DataField Is Nothing)) Then
			'make sure that the FTC and GE are set before we call GetValue() on the GE
			RequiredGECheck(FormTemplateContext)
			'assign the value from the GE to the control
			Value = FormTemplateContext.GE.GetValue(DataField)
		End If
       End Sub
       ''' <summary>
       ''' Overrides the Refresh() method to call the SetControlMetaData() and SetValueFromGE methods
       ''' </summary>
       Public Overrides Sub Refresh()
           ' A repaint asked for while the control or its form is enabled or disabled keeps what
           ' the user typed (see EnablingRepaint).
           If EnablingRepaint() Then
               MyBase.Refresh()
               Exit Sub
           End If
           'call the set control meta data method to set its appearance and other
		'meta data
		SetControlMetaData()

		'set the control's value based on the value stored in the GE
		SetValueFromGe()

		'make sure the required properties have been set
		RequiredPropertiesCheck(FormTemplateContext)

		'get reference to the control properties
		Dim props As ZalleviaProperties = Me.FormTemplateContext.Properties

		'Check for the 'RunMode' Property
		If CStr(props.GetProperty("RunMode")) <> "" Then
			'Examine the 'RunMode' property value
			Select Case CStr(props.GetProperty("RunMode"))
				Case "New Only"
					'RunMode = NewOnly 
					If Me.FormTemplateContext.GE.RecordID <= 0 Then
						'Record ID<=0 means the new record is being added
						'So enable the control
						Me.InternalControl.Enabled = Me.m_bEdit

					Else
						' On a saved record the control is disabled. It is also hidden only
						' when DisabledBehavior is "Hide".
						Me.InternalControl.Enabled = False
						If CStr(props("DisabledBehavior")) = "Hide" Then
							Me.InternalControl.Visible = False
						End If
					End If
				Case "Saved Only"
					'RunMode = SavedOnly 
					If Me.FormTemplateContext.GE.RecordID > 0 Then
						'Record ID>0 means Saved record is being edited
						'So enable the control
						Me.InternalControl.Enabled = Me.m_bEdit
					Else
						Me.InternalControl.Enabled = False
						If CStr(props("DisabledBehavior")) = "Hide" Then
							Me.InternalControl.Visible = False
						End If
					End If
				Case "All"
					' RunMode = All
					Me.InternalControl.Enabled = Me.m_bEdit
			End Select
		End If
		props = Nothing

		MyBase.Refresh()
	End Sub

#End Region
#Region " Protected Properties "

	''' <summary>
	''' Returns if the user has read access to the underlying field
	''' </summary>
	<Browsable(False)> _
	Public ReadOnly Property Read() As Boolean Implements IZalleviaDataFieldControlBase.Read
		Get
			Return m_bRead
		End Get
	End Property


	''' <summary>
	''' Returns if the user has edit access to the underlying field
	''' </summary>
	<Browsable(False)> _
	Public ReadOnly Property Edit() As Boolean Implements IZalleviaDataFieldControlBase.Edit
		Get
			Return m_bEdit
		End Get
	End Property


	''' <summary>
	''' Returns if the underlying field is required or not
	''' </summary>
	<Browsable(False)> _
	Public ReadOnly Property Required() As Boolean Implements IZalleviaDataFieldControlBase.Required
		Get
			Return m_bRequired
		End Get
	End Property


	''' <summary>
	''' Grabs the text displayed in the Control and sets it in the Text property
	''' of the FormComponent
	''' </summary>
	<Category("Zallevia")> _
	<Browsable(False)> _
	<DefaultValue("")> _
	Public Overrides Property Text() As String
		Get
			' Convert.ToString turns a Nothing value into an empty string.
			Return Convert.ToString(Me.Value)
		End Get
		Set(ByVal Value As String)
			' In the designer any assigned text is discarded and an empty value is stored.
			If Me.DesignMode Then
				Value = String.Empty
			End If
			Me.Value = Value
		End Set
	End Property

#Region " Must Be Implemented By Derived Classes "

	Public Overridable Property Value() As Object Implements IZalleviaDataFieldControlBase.Value
		Get
			' The base getter always returns Nothing; derived controls supply the real value.
			' The setter here only tracks m_oOldValue and raises ValueChanged.
			Return Nothing
		End Get
		Set(ByVal Value As Object)
			'nothing to do if the same object is being assigned
               If m_oOldValue Is Value Then
                   Return
               End If
               Dim OldValue = m_oOldValue
               ' Xor is true when exactly one side is Nothing. This also keeps Equals and GetType
               ' from being called on a Nothing below. Two Nothings are already caught by the Is
               ' test above.
               If OldValue Is Nothing Xor Value Is Nothing Then
                   m_oOldValue = Value
                   RaiseValueChanged(Me, OldValue, Value)
               ElseIf Not OldValue.GetType().IsAssignableFrom(Value.GetType()) Then
                   m_oOldValue = Value
                   RaiseValueChanged(Me, OldValue, Value)
               ElseIf (Not Value.Equals(OldValue)) Then
                   m_oOldValue = Value
                   RaiseValueChanged(Me, OldValue, Value)
               End If
           End Set

	End Property

	Protected Overridable Sub DoFormComponentConfigRunMode(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
		'make sure the required properties have been set in the property bag
		RequiredPropertiesCheck(Me.FormTemplateContext)

		'get reference to the control properties
		Dim props As ZalleviaProperties = Me.FormTemplateContext.Properties

		If Not (props.GetProperty("RunMode") Is Nothing) Then
			'Check for the 'RunMode' Property
			'Examine the 'RunMode' property value
			Select Case Convert.ToString(props.GetProperty("RunMode"))
				Case "New Only"
					'RunMode = NewOnly means only apply properties if this is a new record
					If FormTemplateContext.GE.RecordID <= 0 Then
						'Record ID<=0 means the new record is being added
						'So enable the control
						Me.InternalControl.Enabled = Me.m_bEdit
					Else
						Me.InternalControl.Enabled = False
					End If
				Case "Saved Only"
					'RunMode = SavedOnly means only apply properties if the record has been saved to the database
					If FormTemplateContext.GE.RecordID > 0 Then
						'Record ID>0 means Saved record is being edited
						'So enable the control
						Me.InternalControl.Enabled = Me.m_bEdit
					Else
						Me.InternalControl.Enabled = False
					End If
				Case "All"
					' RunMode = All, set the properties regardless of what state the record
					Me.InternalControl.Enabled = Me.m_bEdit
			End Select
		End If
		props = Nothing
       End Sub

       ''' <summary>
       ''' Configures the FormComponent based on what RunMode has been specified
       ''' </summary>
       Protected Overrides Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
           'make sure the required properties have been set in the property bag
           RequiredPropertiesCheck(Me.FormTemplateContext)

           ' In design mode GE transfer is turned off, so the DataField checks below cannot throw
           ' inside the designer.
           If Me.DesignMode Then
               DisableGeDataTransfer = True
           End If

           'get reference to the control properties
           Dim props As ZalleviaProperties = FormTemplateContext.Properties

           'Does the Property bag contain the 'DisableGEDataTransfer' property
           If Not (props.GetProperty("DisableGEDataTransfer") Is Nothing) AndAlso _
            props.GetProperty("DisableGEDataTransfer").ToString = "1" Then
               'Yes Then set 'DisableGeDataTransfer' accordingly
               'and disable data transfer to the GE
               Me.DisableGeDataTransfer = True
           End If

           'Does the Property bag contain the 'FieldName' property?
           If Not (props.GetProperty("FieldName") Is Nothing) AndAlso (Me.DataField Is Nothing OrElse Me.DataField.Length = 0) Then
               'Yes. Determine its value and set the 'DataField' accordingly
               Me.DataField = Convert.ToString(props.GetProperty("FieldName"))
           End If
           ' The exceptions below are raised only at run time. They fire when transfer is on and
           ' DataField is empty or not found in the GE's fields.
           If Not Me.DisableGeDataTransfer Then
               'If we are supposed to  transfer data to the GE, the DataField property must be set
               If Me.DataField = Nothing OrElse Me.DataField.Trim() = Nothing Then
                   'we have no data field set, and the developer wants to transfer data to the GE
                   'tell the developer to either set the DataField property or to disable GE data transfer.
                   If Not Me.DesignMode Then
                       Throw New ZalleviaDataFieldDoesNotExist("There was no DataField specified for the [" & Me.Name & "] control, but DisableGeDataTransfer is set to false please disable the transfer or provide a DataField.")
                   End If
               End If
               If Me.FormTemplateContext.GE.Fields.IndexOf(Me.DataField) < 0 Then
                   If Not (Me.DesignMode) Then
                       'If the field specified by the calling form is not bound, then invalid field names were specified.
                       Throw New ZalleviaDataFieldDoesNotExist("[" & Me.Name & "] has been configured to transfer data to the GE and to use the [" & Me.DataField & "] Field, but this field does not exist or it is not updateable, on the [" & m_oFormTemplateContext.GE.EntityName & "] entity. Please change the DataField property or set DisableGeDataTransfer to false.")
                   End If
               End If
           End If

           'call the SetSecurity function to set the security based upon the permissions
           'of the data field and the user  
           SetSecurity()

           'set the optional parameters from the property bag, if they are specified 
           If Not (props.GetProperty("ShowLabel") Is Nothing) Then
               Me.ShowLabel = CBool(props.GetProperty("ShowLabel"))
           End If
           ' LabelWidth normally applies only while the label has no text. The VisualDesigner
           ' branch applies it even when text is present.
           If Not props.GetProperty("LabelWidth") Is Nothing AndAlso _
               (Me.LabelText Is Nothing OrElse Me.LabelText.Length = 0) Then
               'set the label's width only if no label text has been set
               Me.LabelSize = New Size(CInt(props.GetProperty("LabelWidth")), Me.Height)

           ElseIf Not props.GetProperty("VisualDesigner") Is Nothing AndAlso Not props.GetProperty("LabelWidth") Is Nothing Then
               'If the control is being run within the visual designer and a label width is specified, use the value specified 
               Me.LabelSize = New Size(CInt(props.GetProperty("LabelWidth")), Me.Height)
           End If
           If Me.DisableGeDataTransfer Then
               If Not (props.GetProperty("LabelCaption") Is Nothing) AndAlso (Me.LabelText Is Nothing OrElse Me.LabelText.Length = 0) Then
                   Me.LabelText = CStr(props.GetProperty("LabelCaption"))
               End If
           Else
               If Not props.GetProperty("LabelCaption") Is Nothing Then
                   ' A caption equal to the field's DisplayName, ignoring case, is swapped for
                   ' the culture-aware name. Any other caption is kept as written.
                   If Me.FormTemplateContext.GE.Fields.IndexOf(DataField) >= 0 AndAlso _
                   String.Compare(CStr(props.GetProperty("LabelCaption")), m_oFormTemplateContext.GE.Fields(DataField).DisplayName, True) = 0 Then
                       Me.LabelText = m_oFormTemplateContext.GE.Fields(DataField).DisplayNameWCulture
                   Else
                       Me.LabelText = CStr(props.GetProperty("LabelCaption"))
                   End If
               ElseIf Not props.GetProperty("Caption") Is Nothing Then
                   If Me.FormTemplateContext.GE.Fields.IndexOf(DataField) >= 0 AndAlso _
                   String.Compare(CStr(props.GetProperty("Caption")), m_oFormTemplateContext.GE.Fields(DataField).DisplayName, True) = 0 Then
                       Me.LabelText = m_oFormTemplateContext.GE.Fields(DataField).DisplayNameWCulture
                   Else
                       Me.LabelText = CStr(props.GetProperty("Caption"))
                   End If
               ElseIf Me.FormTemplateContext.GE.Fields.IndexOf(DataField) >= 0 Then
                   'If the ui props do not have a label to display and the GE does, set to the GE values
                   Me.LabelText = m_oFormTemplateContext.GE.Fields(DataField).DisplayNameWCulture
               End If
           End If

           ' FontName keeps each font's size and style and replaces only the family. Without
           ' FontName and with a parent, the parent's family is used.
           If Not props.GetProperty("FontName") Is Nothing Then
               Me.InternalControl.Font = New Font(CStr(props.GetProperty("FontName")), Me.InternalControl.Font.Size, Me.InternalControl.Font.Style)

               Me.LabelFont = New Font(CStr(props.GetProperty("FontName")), Me.LabelFont.Size, Me.LabelFont.Style)

               ' The Font override only stores m_Font, so this assignment does not change the
               ' font the base control draws with.
               Me.Font = New Font(CStr(props.GetProperty("FontName")), Me.Font.Size)
           ElseIf Not Me.Parent Is Nothing Then
               Me.InternalControl.Font = New Font(Me.Parent.Font.FontFamily, Me.InternalControl.Font.Size, Me.InternalControl.Font.Style)

               Me.LabelFont = New Font(Me.Parent.Font.FontFamily, Me.LabelFont.Size, Me.LabelFont.Style)

               Me.Font = New Font(Me.Parent.Font.FontFamily, Me.Font.Size, Me.Parent.Font.Style)
           End If
           ' The value is loaded only after DataField has been resolved from the property bag
           ' above.
           SetValueFromGe()

           props = Nothing

           'Call DoFormComponentConfigRunMode
		'and pass the current FormTemplateContext to it
		DoFormComponentConfigRunMode(FormTemplateContext)

		'now call the base class
           MyBase.DoFormComponentConfig(FormTemplateContext)

           ' Field help is configured last, after the base class has finished its configuration.
           ConfigHelp(FormTemplateContext)
       End Sub

       ''' <summary>
       ''' Returns the value specified for the HelpObject in the metadata for the specific field that this 
       ''' control represents
       ''' </summary>
       Public Overridable Function GetEntityFieldSpecificHelpObject() As String
           ' The entity and the field are looked up with no guard. DataField must name a field in
           ' the entity metadata before help is read.
           Return ZalleviaApplication.Entity(m_oFormTemplateContext.GE.EntityName).EntityMetaData.Fields(Me.DataField).HelpObject
       End Function
       ''' <summary>
       ''' Returns the HelpTopicUrl specified for the field within the enitity's metadata
       ''' </summary>
       Public Overridable Function GetEntityFieldSpecificHelpTopicURL() As String
           Return ZalleviaApplication.Entity(m_oFormTemplateContext.GE.EntityName).EntityMetaData.Fields(Me.DataField).HelpURL
       End Function

       ''' <summary>
       ''' Overrides the HelpObject Property of theBase class to provide field specific helpobject
       ''' </summary>
       Public Overrides ReadOnly Property HelpObject() As String
           Get
               Dim sHelpObjForField As String = GetEntityFieldSpecificHelpObject()
               If sHelpObjForField Is Nothing OrElse sHelpObjForField.Trim().Length = 0 Then
                   Return MyBase.HelpObject
               Else
                   Return sHelpObjForField
               End If
           End Get
       End Property
       ''' <summary>
       ''' Returns the label text to be used as the title for the help dialog or control
       ''' Ensures that the label for the specific field is used in the title text
       ''' </summary>
       Protected Overrides ReadOnly Property HelpTitle() As String
           Get
               Return Label.Text
           End Get

       End Property

       ''' <summary>
       ''' Overrides the HelpUrl Property of theBase class to provide field specific HelpTopicURL
       ''' </summary>
       Public Overrides ReadOnly Property HelpURL() As String
           Get
               Dim sHelpURLForField As String = GetEntityFieldSpecificHelpTopicURL()
               If sHelpURLForField Is Nothing OrElse sHelpURLForField.Trim.Length = 0 Then
                   Return MyBase.HelpURL
               Else
                   Return sHelpURLForField
               End If
           End Get
       End Property

       ''' <summary>
       ''' Overrides the ConfigHelp() message of the base class to provide field specific help
       ''' </summary>
       ''' <param name="FTC">The Form template context to use</param>
       Protected Overrides Sub ConfigHelp(ByVal FTC As ZalleviaFormTemplateContext)
           ' Field help text is built only when FieldHelp is Nothing.
           If FieldHelp Is Nothing Then
               'Call the base class implementation to get the control level help

               MyBase.ConfigHelp(FTC)
               If Not DisableGeDataTransfer AndAlso Not (FTC Is Nothing) Then
                   HelpText = FTC.GE.Fields(DataField).HelpText
                   If HelpText Is Nothing OrElse HelpText.Trim.Length = 0 Then
                       'if nothing there use the field description, otherwise include the entity name in the text
                       'so that the interface at least tells the user what the entity is
                       HelpText = FTC.GE.Fields(DataField).Description

                       ' When the description is empty or only repeats the label, a generic
                       ' message naming the entity is shown instead.
                       If HelpText Is Nothing OrElse HelpText.Trim.Length = 0 OrElse String.Compare(Label.Text, HelpText, True) = 0 Then
                           HelpText = "No specific help is available for this field. Click on the link below to open the help topic for '" & m_oFormTemplateContext.GE.EntityDisplayNameWCulture & "'."

                       End If

                   End If
               End If
           End If
       End Sub
#End Region
#End Region

#Region " Public Methods "

	Public Overrides Sub TransferDataToObject(ByRef Cancel As Boolean)
		If Not (DisableGeDataTransfer OrElse Me.DataField Is Nothing) Then
			'make sure that the FTC and GE are set before we call SetValue() on the GE
			RequiredGECheck(FormTemplateContext)
			FormTemplateContext.GE.SetValue(DataField, Value)
		End If

       End Sub

#End Region

#Region " Protected Methods "

#Region " Security "

	Protected Sub SetSecurity()
		'this method will set the security for the underlying field's
		'read/edit/required states
		Try
			'this method will set the visible, enable and required states
			If m_bSecuritySet Then
				Exit Sub
			End If
			If Not Me.DataField Is Nothing Then
				'First make sure that the GE and FTC property has been set
				'before accesing the security properties for the underlying field
				RequiredGECheck(FormTemplateContext)
				If Not FormTemplateContext.GE.Fields(DataField) Is Nothing Then
					'Assign the read/update and required property values based upon the stored states
					With FormTemplateContext.GE.Fields(DataField)
						m_bRead = .UserCanRead
						' Editing needs both UserCanEdit and UpdateableThroughEmbedded.
						m_bEdit = (.UserCanEdit And .UpdateableThroughEmbedded)
						m_bRequired = .IsRequired
						If m_bRequired Then
							Me.LabelFont = LabelRequiredFont
						End If
					End With
				End If
			End If

			'now set the controls appropriatey based upon the read/edit states
			If (m_bRead) Then
				'if user has read access to the underlying field, show it and enable it if it can be edited
				InternalControl.Visible = True
				lblNoAccess.Visible = False
				InternalControl.Enabled = Me.m_bEdit
			Else
				'otherwise hide it and show the no access label
				InternalControl.Visible = False
				lblNoAccess.Visible = True
				' The message is the resource text followed directly by the field name.
				lblNoAccess.Text = BoundControls.BoundControlResourceString.ResourceManager.GetString("LabelAccessDenied") & DataField
				lblNoAccess.BringToFront()
			End If

			'show the control for new records when the user can edit but not read the field
			If Not m_bRead And Me.m_bEdit Then
				If Me.FormTemplateContext.GE.RecordID <= 0 Then
					InternalControl.Visible = True
					lblNoAccess.Visible = False
					InternalControl.ForeColor = Color.FromArgb(0, 0, 0)
				End If
			End If

			m_bSecuritySet = True

		Catch ex As Exception
			Throw
		End Try
	End Sub

#End Region

	Public Overrides Sub BoundControlConfig()
		'call the base class implementation
		MyBase.BoundControlConfig()


		' BoundControlConfig has now run, so the pre-configuration state is cleared before
		' PreConfig is raised.
		m_bPreConfig = False

		RaiseEvent PreConfig()

		' The field check runs only when transfer is enabled and the whole DataControl,
		' context and GE chain is present.
		If Not Me.DisableGeDataTransfer AndAlso Not Me.DataControl Is Nothing AndAlso Not Me.DataControl.FormTemplateContext Is Nothing AndAlso Not Me.DataControl.FormTemplateContext.GE Is Nothing Then
			If Me.DataControl.FormTemplateContext.GE.Fields.IndexOf(Me.DataField) < 0 Then
				Throw New ZalleviaDataFieldDoesNotExist("[" & Me.Name & "] has been configured to transfer data to the [" & Me.DataField & "] Field, but this field does not exist on the [" & Me.DataControl.FormTemplateContext.GE.EntityName & "] entity.")
			End If
		End If

		SetControlMetaData()

		If Not Me.DataControl Is Nothing Then
			' The context is taken from the DataControl only after SetControlMetaData has run.
			m_oFormTemplateContext = Me.DataControl.FormTemplateContext
			'Set the help from the data control
			ConfigHelp(Me.DataControl.FormTemplateContext)
		End If

		RaiseEvent PostConfig()
	End Sub


#End Region

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Initialize fonts based on the inner label
		Me.m_Font = New Font(Me.lblInner.Font, Me.lblInner.Font.Style)
		' Both fonts are separate copies of the inner label's font, so changing one does not
		' affect the other.
		Me.m_oRequiredLabelFont = New Font(Me.lblInner.Font, Me.lblInner.Font.Style)
	End Sub

	''' <summary>
	''' Constructor that also assigns the <paramref name="DataField">DataField</paramref> property
	''' </summary>
	Public Sub New(ByVal DataField As String)
		Me.New()
		Me.DataField = DataField
	End Sub

#Region " Private Fields "

	''' <summary>
	''' Value for the Underlying Data Field
	''' </summary>
       Protected m_sDataField As String


	'to store the old Value for the underlying control
	Private m_oOldValue As Object = Nothing

	'stores the required property of the underlying field
	Protected m_bRequired As Boolean = False

	'to store the permission information
	Protected m_bEdit As Boolean = True
	Protected m_bRead As Boolean = True


	Private m_oRequiredLabelFont As Font
	Private m_Font As Font
	Private m_bShowLabel As Boolean = True

	'stores if the BoundControlConfig has been called
	Protected m_bPreConfig As Boolean = True

	'indicates if the security has been already set for the control
	Private m_bSecuritySet As Boolean = False
#End Region

	''' <summary>
	''' ExtendedType of the Field represented by the DataField property
	''' </summary>
	Protected Overridable Property ExtendedType() As ExtendedType
		Get
			Return m_eExtendedType
		End Get
		Set(ByVal Value As ExtendedType)
			m_eExtendedType = Value
			' Each assignment rebuilds the message filter. For postal and phone types this
			' dereferences DataField and FormTemplateContext.GE.
			CreateMessageObjects()
		End Set
	End Property

	Private Sub BoundControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Label.Visible = ShowLabel
	End Sub

	''' <summary>
	''' Positions the label, the inner control and the no access label within the user control
	''' </summary>
	Protected Shared Sub LayoutLabelControls(ByVal LabelOffset As Integer, ByVal UserControl As System.Windows.Forms.Control, ByVal ShowLabel As Boolean, ByVal Label As System.Windows.Forms.Control, ByVal InnerControl As System.Windows.Forms.Control, ByVal LabelNoAccess As System.Windows.Forms.Control)
		LayoutLabelControls(LabelOffset, UserControl, ShowLabel, Label, InnerControl, LabelNoAccess, Zallevia.Framework.WindowsControls.ExtendedType.Null, Nothing)
	End Sub

	''' <summary>
	''' Positions the label, the inner control, the no access label and the command extension within the user control
	''' </summary>
	Protected Shared Sub LayoutLabelControls(ByVal LabelOffset As Integer, ByVal UserControl As System.Windows.Forms.Control, ByVal ShowLabel As Boolean, ByVal Label As System.Windows.Forms.Control, ByVal InnerControl As System.Windows.Forms.Control, ByVal LabelNoAccess As System.Windows.Forms.Control, ByVal ExtendedType As ExtendedType, ByVal CommandExtension As System.Windows.Forms.Control)
		Dim iWidth As Integer
		If UserControl Is Nothing Then Throw New ArgumentNullException("UserControl")
		If Label Is Nothing Then Throw New ArgumentNullException("Label")
		If InnerControl Is Nothing Then Throw New ArgumentNullException("InnerControl")
		Try
			If Not CommandExtension Is Nothing AndAlso CommandExtension.Visible Then
				' Example: a user control 352 wide with an extension 20 wide gives iWidth 330.
				' With a label 100 wide at x 0, the inner control sits at x 102 with width
				' 228, and the extension at 332 ends at 352.
				iWidth = UserControl.Width - CommandExtension.Width - 2
				CommandExtension.Height = UserControl.ClientSize.Height
			Else
				iWidth = UserControl.Width
			End If
			Label.Location = New Point(0, 3 + LabelOffset)
			Label.Height = InnerControl.Height - 3
			' Label must be a Windows Forms Label. Any other control fails the cast, the
			' exception is published, and the remaining layout steps are skipped.
			CType(Label, System.Windows.Forms.Label).TextAlign = ContentAlignment.TopRight
			If Not ShowLabel Then
				InnerControl.Width = iWidth
				InnerControl.Location = New Point(0, 0)
			Else
				InnerControl.Location = New Point(Label.Width + Label.Location.X + 2, 0)
				InnerControl.Width = iWidth - Label.Width - 2
			End If
			UserControl.Height = InnerControl.Height
			If Not LabelNoAccess Is Nothing Then
				LabelNoAccess.SetBounds(InnerControl.Left, InnerControl.Top, InnerControl.Width, InnerControl.Height)
			End If
			If Not CommandExtension Is Nothing AndAlso CommandExtension.Visible Then
				CommandExtension.Left = InnerControl.Left + InnerControl.Width + 2
				CommandExtension.Height = InnerControl.Height
			End If
		Catch ex As Exception
			' Layout errors are published, not rethrown. The controls keep whatever positions
			' were set before the failure.
			ExceptionManager.Publish(ex)
		End Try
	End Sub

	Public Overrides Sub ClearData()
		Value = Nothing
	End Sub

	''' <summary>
	''' Looks up the postal information for the postal code in the DataField and fills the related address fields
	''' </summary>
	''' <returns>True if the postal information was found</returns>
	Protected Function LookupPostalInfo() As Boolean
		Dim oOldCursor As Cursor
		Dim bResult As Boolean = False
		RequiredGECheck(FormTemplateContext)
		oOldCursor = Me.Cursor
		System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
		Dim sAreaCode, sCity, sCongress, sCountry, sCounty, sPostalCode, sPrefix, sState As String
		' A Nothing or empty postal code skips the lookup and returns False, and the cursor is
		' still restored.
		If Not FormTemplateContext.GE.GetValue(DataField) Is Nothing AndAlso Len(FormTemplateContext.GE.GetValue(DataField)) > 0 Then
			Dim sISOCode As String
			Dim oAddressInfo As AddressInfo
			Dim oSelectGUI As IZalleviaPostalCodeMultipleSelectGUI
			Dim oPostalCode As ZalleviaPostalCode
			If InStr(DataField, "PostalCode") > 0 Then
				If DataField <> "PostalCode" Then
					' The prefix is the text before "PostalCode". "HomePostalCode" gives
					' "Home", so the related fields are "HomeCity", "HomeState" and so on.
					' When DataField is exactly "PostalCode", sPrefix stays Nothing and the
					' names become plain "City", "State" and so on.
					sPrefix = Mid(DataField, 1, InStr(DataField, "PostalCode") - 1)
				End If
			End If
			sPostalCode = Convert.ToString(FormTemplateContext.GE.GetValue(DataField))
			sCountry = Convert.ToString(FormTemplateContext.GE.GetValue(sPrefix & "Country")).Trim
			oPostalCode = New ZalleviaPostalCode(FormTemplateContext.GE.UserCredentials)
			oAddressInfo = New AddressInfo(ZalleviaApplication)
			oSelectGUI = CreateMultiSelectGUI()
			' With no country, an empty ISO code is passed to the lookup.
			If sCountry.Length > 0 Then
				sISOCode = oAddressInfo.GetISOCode(sCountry)
			Else
				sISOCode = ""
			End If
			If oPostalCode.GetPostalCodeInfo(sPostalCode, sISOCode, sCity, sState, sAreaCode, "", sCounty, "", "", "", "", "", "", "", sCongress, sCountry, True, oSelectGUI) Then
				' The postal code is written back from sPostalCode after the lookup succeeds,
				' so the field holds whatever that variable contains at this point.
				FormTemplateContext.GE.SetValue(DataField, sPostalCode)
				If FormTemplateContext.GE.Fields.IndexOf(sPrefix & "City") <> -1 Then
					FormTemplateContext.GE.SetValue(sPrefix & "City", sCity)
					' Each field written to the GE is also broadcast as
					' EntityName|PrefixField. Controls whose CreateMessageObjects filter
					' matches that key take the value in HandleMessage.
					FormTemplateContext.Coordinator.SendMessage(Nothing, Trim(FormTemplateContext.GE.EntityName) & "|" & sPrefix & "City", sCity)
				End If
				If FormTemplateContext.GE.Fields.IndexOf(sPrefix & "State") <> -1 Then
					FormTemplateContext.GE.SetValue(sPrefix & "State", sState)
					FormTemplateContext.Coordinator.SendMessage(Nothing, Trim(FormTemplateContext.GE.EntityName) & "|" & sPrefix & "State", sState)
				End If
				If FormTemplateContext.GE.Fields.IndexOf(sPrefix & "StateProvince") <> -1 Then
					FormTemplateContext.GE.SetValue(sPrefix & "StateProvince", sState)
					FormTemplateContext.Coordinator.SendMessage(Nothing, Trim(FormTemplateContext.GE.EntityName) & "|" & sPrefix & "StateProvince", sState)
				End If
				If FormTemplateContext.GE.Fields.IndexOf(sPrefix & "County") <> -1 Then
					FormTemplateContext.GE.SetValue(sPrefix & "County", sCounty)
					FormTemplateContext.Coordinator.SendMessage(Nothing, Trim(FormTemplateContext.GE.EntityName) & "|" & sPrefix & "County", sCounty)
				End If
				If FormTemplateContext.GE.Fields.IndexOf(sPrefix & "USCongress") <> -1 Then
					FormTemplateContext.GE.SetValue(sPrefix & "USCongress", sCongress)
					FormTemplateContext.Coordinator.SendMessage(Nothing, Trim(FormTemplateContext.GE.EntityName) & "|" & sPrefix & "USCongress", sCongress)
				End If
				If FormTemplateContext.GE.Fields.IndexOf(sPrefix & "Country") <> -1 Then
					FormTemplateContext.GE.SetValue(sPrefix & "Country", sCountry)
					FormTemplateContext.Coordinator.SendMessage(Nothing, Trim(FormTemplateContext.GE.EntityName) & "|" & sPrefix & "Country", sCountry)
				End If
				' The area code field does not take an empty prefix. With no prefix the name
				' becomes "PhoneAreaCode". With "Home" it stays "HomeAreaCode".
				If Len(sPrefix) = 0 Then
					sPrefix = "Phone"
				End If
				If FormTemplateContext.GE.Fields.IndexOf(sPrefix & "AreaCode") <> -1 Then
					FormTemplateContext.GE.SetValue(sPrefix & "AreaCode", sAreaCode)
					FormTemplateContext.Coordinator.SendMessage(Nothing, Trim(FormTemplateContext.GE.EntityName) & "|" & sPrefix & "AreaCode", sAreaCode)
				End If
				bResult = True
			End If
		End If
		System.Windows.Forms.Cursor.Current = oOldCursor
		Return bResult
	End Function

	Private Function CreateMultiSelectGUI() As IZalleviaPostalCodeMultipleSelectGUI
		Dim sAssemblyName As String = "ZalleviaAddressControls"
		' The selection form is created by name, so the ZalleviaAddressControls assembly must
		' be loadable at run time.
		Dim sClassName As String = "Zallevia.Framework.WindowsControls.Address.PostalCodeSelectForm"
		Return CType(InstanceCreator.CreateInstance(sAssemblyName, sClassName), IZalleviaPostalCodeMultipleSelectGUI)
	End Function

#Region " Protected Fields "
	''' <summary>
	''' Holds the ExtendedType of the Field represented by the DataField property
	''' </summary>
	Private m_eExtendedType As ExtendedType = ExtendedType.Null

	''' <summary>
	''' Used to hold the filtering criteria used for the messaging object
	''' </summary>
	Private m_sMessageFilter As String = Nothing


	''' <summary>
	''' Holds the ZalleviaMessage object used to syncronize with other similar controls
	''' </summary>
	Private WithEvents m_oMsgObject As ZalleviaMessage = Nothing

	''' <summary>
	''' Lock object used when instantiating the ZalleviaMessage object
	''' </summary>
	Private m_oMsgObjectLock As New Object

	''' <summary>
	''' Indicates that the user has typed a new value into the control
	''' </summary>
	Protected m_bNewTypedValue As Boolean = False

	''' <summary>
	''' Provides a reference to the ZalleviaMessage object. Automatically instantiates this
	''' object if required.
	''' </summary>
	Protected ReadOnly Property ZalleviaMessage() As ZalleviaMessage
		Get
			'perform a thread-safe lazy-instantiate
			If m_oMsgObject Is Nothing Then
				' Double-checked lock. The message object is created and registered with the
				' coordinator at most once per instance. FormTemplateContext must be set at
				' the first access.
				SyncLock m_oMsgObjectLock
					If m_oMsgObject Is Nothing Then
						m_oMsgObject = New ZalleviaMessage()
						FormTemplateContext.Coordinator.RegisterListener(m_oMsgObject)
					End If
				End SyncLock
			End If
			Return m_oMsgObject
		End Get
	End Property

	Private Sub HandleMessage(ByVal Filter As String, ByVal Message As String) Handles m_oMsgObject.MessageReceived
		' Handle the message sent by the other window
		'If we have more than 1 filter, then we will need to handle it here prior to setting the Text.

		If m_sMessageFilter Is Nothing OrElse m_sMessageFilter = Filter Then
			' A Nothing filter accepts every message; otherwise only messages whose filter
			' matches exactly are taken.
			Value = Message
		End If
	End Sub

	''' <summary>
	''' Sets up the Message filters based on the type of extended type and datafield.
	''' </summary>
	Protected Sub CreateMessageObjects()
		'Initialize filter to nothing so no messages get handled if we don't build a filter below
		m_sMessageFilter = Nothing


		'analyze extended type to set data field name
		Dim sPrefix As String
           Dim iPos As Integer
		Select Case Me.ExtendedType
			Case ExtendedType.City
				' A prefix is taken only when "city" does not start the name (index > 0).
				' "ShipCity" gives the prefix "Ship" and the filter "Entity|ShipCity". Plain
				' "City" leaves sPrefix Nothing, and concatenating Nothing gives
				' "Entity|City".
				If Me.DataField.ToLower().IndexOf("city") > 0 Then
					sPrefix = Me.DataField.Substring(0, Me.DataField.ToLower().IndexOf("city"))
				End If
				' The filter has the form EntityName|PrefixField. It must match the message
				' keys LookupPostalInfo builds for the same field, or this control never
				' receives the looked-up value.
				m_sMessageFilter = FormTemplateContext.GE.EntityName & "|" & sPrefix & "City"
			Case ExtendedType.State
                   ' "stateprovince" is tested before "state" because "state" also occurs inside
                   ' it. Testing "state" first would turn "HomeStateProvince" into the filter
                   ' "Entity|HomeState", which never matches the "StateProvince" messages
                   ' LookupPostalInfo sends.
                   iPos = Me.DataField.ToLower.IndexOf("stateprovince")
                   If iPos >= 0 Then
                       If iPos > 0 Then
                           sPrefix = Me.DataField.Substring(0, Me.DataField.ToLower().IndexOf("stateprovince"))
                       End If
                       m_sMessageFilter = FormTemplateContext.GE.EntityName & "|" & sPrefix & "StateProvince"
                   Else
                       If Me.DataField.ToLower().IndexOf("state") > 0 Then
                           sPrefix = Me.DataField.Substring(0, Me.DataField.ToLower().IndexOf("state"))
                       End If
                       m_sMessageFilter = FormTemplateContext.GE.EntityName & "|" & sPrefix & "State"
                   End If
               Case ExtendedType.County
				If Me.DataField.ToLower().IndexOf("county") > 0 Then
					sPrefix = Me.DataField.Substring(0, Me.DataField.ToLower().IndexOf("county"))
				End If
				m_sMessageFilter = FormTemplateContext.GE.EntityName & "|" & sPrefix & "County"
			Case ExtendedType.Country
				If Me.DataField.ToLower().IndexOf("country") > 0 Then
					sPrefix = Me.DataField.Substring(0, Me.DataField.ToLower().IndexOf("country"))
				End If
				m_sMessageFilter = FormTemplateContext.GE.EntityName & "|" & sPrefix & "Country"
			Case ExtendedType.USCongress
				If Me.DataField.ToLower().IndexOf("uscongress") > 0 Then
					sPrefix = Me.DataField.Substring(0, Me.DataField.ToLower().IndexOf("uscongress"))
				End If
				m_sMessageFilter = FormTemplateContext.GE.EntityName & "|" & sPrefix & "USCongress"
			Case ExtendedType.AreaCode
				If Me.DataField.ToLower().IndexOf("areacode") > 0 Then
					sPrefix = Me.DataField.Substring(0, Me.DataField.ToLower().IndexOf("areacode"))
				End If
				m_sMessageFilter = FormTemplateContext.GE.EntityName & "|" & sPrefix & "AreaCode"

		End Select

		'add filter to object
		If Not m_sMessageFilter Is Nothing Then ZalleviaMessage.AddFilter(m_sMessageFilter)

	End Sub

	Protected Sub DoPostal_Leave()

		Select Case Me.ExtendedType
			Case ExtendedType.PostalCode
				'Only do lookup if value has really changed
				FormTemplateContext.GE.SetValue(DataField, Value)
				If m_bNewTypedValue Then
					If LookupPostalInfo() Then
						' The control is reloaded from the GE so it shows the postal code as
						' written back by the lookup.
						Value = CStr(FormTemplateContext.GE.GetValue(DataField))
					End If
				End If
			Case ExtendedType.Country
				FormTemplateContext.GE.SetValue(DataField, Value)
		End Select
		'Now reset new value flag
		m_bNewTypedValue = False

	End Sub

#Region " Protected Methods "

	''' <summary>
	''' Displays the OpenFileDialog
	''' </summary>
	''' <param name="sFilename">A string variable into which the name of the file
	''' to be opened will be put.</param>
	''' <param name="sCaption">Specifies the caption of the open file dialog.</param>
	''' <param name="sFilter">Specifies the file filter for the open file dialog</param>
	''' <param name="sDefExt">Specifies the default file extension.</param>
	''' <param name="sInitDir">Specifies the initial directory of the open file dialog</param>
	''' <returns>DialogResult.OK if Ok selected, DialogResult.Cancel if Cancel is selected.</returns>
	Public Shared Function ShowOpenFileDialog(ByRef sFilename As String, Optional ByVal sCaption As String = "", Optional ByVal sFilter As String = "All Files (*.*)|*.*", Optional ByVal sDefExt As String = "", Optional ByVal sInitDir As String = "") As System.Windows.Forms.DialogResult

		Dim dlgOd As New System.Windows.Forms.OpenFileDialog
		' RestoreDirectory puts the process's current directory back after the dialog closes.
		dlgOd.RestoreDirectory = True
		Dim drResult As System.Windows.Forms.DialogResult
		With dlgOd
			.Filter = sFilter
			.FileName = ""
			.Multiselect = False
			.Title = sCaption
			.InitialDirectory = sInitDir
			.DefaultExt = sDefExt
		End With
		drResult = dlgOd.ShowDialog
		' On Cancel, sFilename keeps the value the caller passed in.
		If (drResult = DialogResult.OK) Then
			sFilename = dlgOd.FileName
		End If
		Return drResult
	End Function

#End Region

	''' <summary>
	''' Changes raised by the base class are routed back through Value. Because the setter
	''' returns early on an equal stored value, a repeated value does not raise again.
	''' </summary>
	Protected Overridable Sub ZalleviaControlBaseValueChangedHandler(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object) Handles MyBase.ValueChanged
		Me.Value = NewValue
	End Sub

#End Region

#Region " Backwards Compatibility Items "

	Private WithEvents m_oDataField As ZalleviaDataFieldBase


	Private Sub m_oDataField_RequestForLatestValue(ByVal sender As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaDataFieldBase, ByVal e As Zallevia.Framework.BusinessLogic.GenericEntity.RequestForLatestValueArgs) Handles m_oDataField.RequestForLatestValue
		'transfer the latest value of the bound control to its data field
		Dim b As Boolean = False
		' The cancel flag set by the transfer is discarded here.
		Me.OnTransferDataToObject(b)
	End Sub

	''' <summary>
	''' Called when the user requests the GE object to be updated
	''' with their current values.
	''' </summary>
	Private Sub OnTransferDataToObject(ByRef bCancel As Boolean)
		TransferDataToObject(bCancel)
       End Sub



       'Listens to the data field and makes sure that it fires the DataValueChanged event
       Private Sub ConfigureDataFieldObject()
           If DataField.Length > 0 AndAlso Not FormTemplateContext.GE Is Nothing Then
               m_oDataField = FormTemplateContext.GE.Fields(DataField)
               ' Or adds DataValueChanged and keeps any events already enabled on the field.
               FormTemplateContext.GE.Fields(DataField).EventsToFire = FormTemplateContext.GE.Fields(DataField).EventsToFire Or ZalleviaDataFieldBase.ZalleviaDataFieldEvents.DataValueChanged
           End If

       End Sub

#End Region


End Class
