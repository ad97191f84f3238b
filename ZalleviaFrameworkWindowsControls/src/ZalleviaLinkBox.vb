Imports System.ComponentModel
Imports System.Threading
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.WindowsControls.BoundControls
Imports Infragistics.Win.Misc

''' <summary>
''' A bound text box that links the form's record to a record of another entity, with Find,
''' Clear and a hyperlink label offering New/Open/Print/History.
''' </summary>
<ToolboxBitmap(GetType(ZalleviaLinkBox), "Zallevia.Framework.WindowsControls.ZalleviaLinkBox.bmp"), System.ComponentModel.ToolboxItem(True)> _
Public Class ZalleviaLinkBox

    ''' <summary>
    ''' These values mirror the item order added to ctxMenuLink in the designer.
    ''' </summary>
    Private Enum MenuItemList
        [New] = 0
        Spacer = 1
        Open = 2
        Print = 3
        ViewHistory = 4
        Spacer2 = 5
        ClearLink = 6
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ' Point InternalControl to our textbox, 
        ' so that it gets focus, etc.
        InternalControl = txtLink
        'GEN030516 Make sure that theme change does not affect the appearance of the buttons
        cmdClear.SupportThemes = False
        cmdFind.SupportThemes = False
    End Sub

    Public Sub New(ByVal DataField As String)
        Me.New()
        Me.DataField = DataField
    End Sub

    Protected Overridable Sub RaiseRecordIDChanged(ByVal sender As Object, ByVal OldValue As Long, ByVal NewValue As Long)
        RaiseEvent RecordIDChanged(sender, OldValue, NewValue)
    End Sub

    Private Sub HandlePostConfig() Handles Me.PostConfig
        ' Set first, because LookupEntity does nothing until this flag is true.
        m_PostConfig = True
        Dim RecordDataAvailable As Boolean = True

        ' A disabled control with no entity name (or an empty name and no entity ID) skips the
        ' entity and name lookups.
        If Not Me.Enabled Then
            If EntityName Is Nothing OrElse (EntityName = "" AndAlso EntityID <= 0) Then
                RecordDataAvailable = False
            End If
        End If

        If RecordDataAvailable Then
            ' Look these up here instead of at design time, 
            ' since we need to ensure MyApplication is set.
            LookupEntity()
            ' The name is fetched only when an ID exists without one, so a name supplied
            ' earlier is kept.
            If RecordID > 0 AndAlso ((RecordName Is Nothing) OrElse RecordName.Length = 0) Then
                ' No name set at design time, but a record ID is set 
                ' (perhaps at design time too, or perhaps at runtime).
                LookupRecordName()
            End If
        End If

        SetupHyperlinkEnabledState(Me.Enabled AndAlso Me.HyperlinkEnabled)
        ' Clear starts enabled only when the text box is enabled and a record is linked.
        If txtLink.Enabled AndAlso RecordID > 0 Then
            cmdClear.Enabled = True
        Else
            cmdClear.Enabled = False
        End If

    End Sub

    Protected Overrides Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        Dim Props As ZalleviaProperties

        Props = FormTemplateContext.Properties
        ' Template values fill EntityName and HiddenFilter only when they are still empty, so
        ' values set on the control take precedence.
        If Props.GetProperty("EntityName") IsNot Nothing AndAlso (EntityName Is Nothing OrElse EntityName.Length = 0) Then
            EntityName = CStr(Props.GetProperty("EntityName"))
        End If
        If Props.GetProperty("HiddenFilter") IsNot Nothing AndAlso CStr(Props.GetProperty("HiddenFilter")).Length > 0 AndAlso (HiddenFilter Is Nothing OrElse HiddenFilter.Length = 0) Then
            HiddenFilter = CStr(Props.GetProperty("HiddenFilter"))
        End If

        ' Numeric 0 means false and any other number true. Non-numeric values are ignored.
        ' When the property is absent, the current hyperlink state is reapplied.
        If Not Props.GetProperty("HyperlinkEnabled") Is Nothing Then
            If IsNumeric(Props.GetProperty("HyperlinkEnabled")) Then
                If CLng(Props.GetProperty("HyperlinkEnabled")) = 0 Then
                    Me.HyperlinkEnabled = False
                Else
                    Me.HyperlinkEnabled = True
                End If
            End If
        Else
            SetupHyperlinkEnabledState(Me.Enabled AndAlso Me.HyperlinkEnabled)
        End If

        If Not Props.GetProperty("LinkBoxEnabled") Is Nothing Then
            If IsNumeric(Props.GetProperty("LinkBoxEnabled")) Then
                If CLng(Props.GetProperty("LinkBoxEnabled")) = 0 Then
                    Me.LinkBoxEnabled = False
                Else
                    Me.LinkBoxEnabled = True
                End If
            End If
        End If
        If Not Props.GetProperty("RecordNameMatchNotRequired") Is Nothing Then
            If IsNumeric(Props.GetProperty("RecordNameMatchNotRequired")) Then
                If CLng(Props.GetProperty("RecordNameMatchNotRequired")) = 0 Then
                    Me.RecordNameMatchNotRequired = False
                Else
                    Me.RecordNameMatchNotRequired = True
                End If

            End If
        End If
        If Not Props.GetProperty("LinkBoxEnabled") Is Nothing Then
            If IsNumeric(Props.GetProperty("LinkBoxEnabled")) Then
                If CLng(Props.GetProperty("LinkBoxEnabled")) = 0 Then
                    Me.LinkBoxEnabled = False
                Else
                    Me.LinkBoxEnabled = True
                End If

            End If
        End If
        ' Unlike the entity name and filter, this value always overwrites the current one.
        If Not (Props.GetProperty("NewRecordParameterString") Is Nothing) Then
            ' Issue#3046
            Me.NewRecordParameterString = CStr(Props.GetProperty("NewRecordParameterString"))

        End If
        Props = Nothing

        MyBase.DoFormComponentConfig(FormTemplateContext)

    End Sub
    Protected Overrides Sub DoFormComponentConfigRunMode(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        Dim Props As ZalleviaProperties

        Props = FormTemplateContext.Properties
        If Not Props.GetProperty("RunMode") Is Nothing Then
            Dim sRunMode As String
            sRunMode = Convert.ToString(Props.GetProperty("RunMode"))
            ' The match is exact and case-sensitive. An unknown value leaves Enabled as it is.
            ' "New Only" enables the control for an unsaved form record (ID of zero or less),
            ' and "Saved Only" does the reverse.
            Select Case sRunMode
                Case "New Only"
                    If FormTemplateContext.GE.RecordID <= 0 Then
                        Me.Enabled = True
                    Else
                        Me.Enabled = False
                    End If
                Case "Saved Only"
                    If FormTemplateContext.GE.RecordID > 0 Then
                        Me.Enabled = True
                    Else
                        Me.Enabled = False
                    End If
                Case "All"
                    Me.Enabled = True
            End Select
        End If
        Props = Nothing

    End Sub

    Private Sub LookupEntity()
        ' Before PostConfig this is a no-op, so EntityName and EntityID can be set during
        ' construction without MyApplication.
        If m_PostConfig = False Then
            ' Don't process unless control is initialized
            Return
        End If

        CheckApplicationState("LookupEntity")
        If m_sEntityName Is Nothing Then
            ' See if we can look it up using the entity ID.
            If m_lEntityID <= 0 Then
                ' Do nothing...
            Else
                ' No entity name set at design time, get it using the ID.
                m_sEntityName = MyApplication.GetEntityName(m_lEntityID)
                If m_sEntityName Is Nothing OrElse m_sEntityName.Length = 0 Then
                    ' This shouldn't happen...
                    Throw New ZalleviaLinkBoxEntityNameDoesNotExist(Me.Name & " " & BoundControls.ExceptionResourceString.ResourceManager.GetString("ZalleviaLinkBoxEntityNameDoesNotExist"))
                End If
            End If
        Else
            'this is called if we change the EntityName property
            ' First, ensure the ID is correct for the given name.
            m_lEntityID = MyApplication.GetEntityID(m_sEntityName)
            If m_sEntityName Is Nothing AndAlso m_sEntityName.Length = 0 Then
                ' This shouldn't happen...
                Throw New ZalleviaLinkBoxEntityNameDoesNotExist(Me.Name & " " & BoundControls.ExceptionResourceString.ResourceManager.GetString("ZalleviaLinkBoxEntityNameDoesNotExist"))
            End If
        End If
        If m_sEntityName IsNot Nothing AndAlso m_sEntityName.Length > 0 Then
            ' Subtype entities turn off the hyperlink through the HyperlinkEnabled getter.
            m_bEntityIsSubType = MyApplication.Entity(m_sEntityName).IsSubType
        End If

    End Sub

    Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        If Me.DesignMode Then
            ' In the designer, lays out once when the handle is created so the children are
            ' positioned at design time.
            BoundControl_Layout(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Text box width is the control width minus both buttons and the label, with fixed gaps.
    ''' For example, width 339, no label and 20-pixel buttons give a 296-wide box, Find at 297
    ''' and Clear at 317. With a 100-wide label at X 0, the box starts at 102 and is 193 wide.
    ''' </summary>
    Private Sub BoundControl_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Dim iWidth As Integer
        Try
            iWidth = Me.Width
            If Not ShowLabel Then
                txtLink.Width = iWidth - cmdClear.Width - cmdFind.Width - 3
                txtLink.Location = New Point(0, 0)
            Else
                txtLink.Location = New Point(Label.Width + Label.Location.X + 2, 0)
                txtLink.Width = iWidth - Label.Width - cmdClear.Width - cmdFind.Width - 6
            End If
            cmdFind.Location = New Point(txtLink.Location.X + txtLink.Width + 1, 0)
            cmdClear.Location = New Point(cmdFind.Location.X + cmdFind.Width, 0)
            lblLink.Location = New Point(0, 3)
            lblLink.Height = Me.Height - 3
            lblLink.TextAlign = ContentAlignment.TopRight
            lblNoAccess.SetBounds(txtLink.Left, txtLink.Top, Me.ClientRectangle.Width - txtLink.Left, Me.ClientRectangle.Height - txtLink.Top)
            ' When the no-access label shows, the buttons and link label hide and the inner
            ' label takes their place. Without ShowLabel neither label shows, as the text box
            ' starts where they would stand.
            lblLink.Visible = ShowLabel AndAlso Not lblNoAccess.Visible
            cmdClear.Visible = Not lblNoAccess.Visible
            cmdFind.Visible = Not lblNoAccess.Visible
            lblInner.Visible = ShowLabel AndAlso lblNoAccess.Visible
            lblNoAccess.Height = txtLink.Height
            lblInner.SetBounds(lblLink.Left, lblLink.Top, lblLink.Width, lblLink.Height)
            ZalleviaDataFieldControlBase.LayoutLabelControls(0, Me, ShowLabel, lblInner, lblNoAccess, lblNoAccess, Me.ExtendedType, Nothing)
            System.Diagnostics.Debug.WriteLine("ZalleviaLinkBox_Layout: " & DataField)
        Catch ex As Exception
            ' Layout errors are published, not thrown, so they do not break the form's layout
            ' pass.
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Protected Overrides ReadOnly Property Label() As System.Windows.Forms.Control
        Get
            Return lblLink
        End Get
    End Property

    <Category("Zallevia"), DefaultValue(""), Browsable(True)> _
    Public Overrides Property LabelText() As String
        Get
            Return Label.Text
        End Get
        Set(ByVal Value As String)
            Label.Text = Value
            lblInner.Text = Value
        End Set
    End Property

    <Category("Zallevia"), Browsable(True)> _
    Public Overrides Property LabelTextAlign() As System.Drawing.ContentAlignment
        Get
            Return lblLink.TextAlign
        End Get
        Set(ByVal Value As System.Drawing.ContentAlignment)
            lblLink.TextAlign = Value
        End Set
    End Property

    Protected Overrides Sub SetControlMetaData()
        MyBase.SetControlMetaData()
    End Sub

    <Category("Zallevia"), Browsable(False)> _
    Public Overrides Property Value() As Object
        Get
            If ValueField = BoundListBoxValueField.RecordID Then
                Return RecordID
            Else
                Return RecordName
            End If
        End Get
        Set(ByVal Value As Object)
            ' A null or empty string unlinks the record without a lookup. A numeric value over
            ' 0 links it and looks up the name. Anything else unlinks it. For example, "42"
            ' links record 42, while "0" or "abc" gives -1.
            If ValueField = BoundListBoxValueField.RecordID Then
                If Value Is Nothing OrElse Type.GetTypeCode(Value.GetType()) = TypeCode.String Then
                    If Value Is Nothing OrElse CStr(Value).Length = 0 Then
                        RecordID(False) = -1
                        Return
                    End If
                End If
                If IsNumeric(Value) AndAlso CLng(Value) > 0 Then
                    RecordID = CLng(Value)
                Else
                    RecordID(False) = -1
                End If
            Else
                RecordName = CStr(Value)
            End If
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property ValueField() As BoundListBoxValueField
        Get
            Return m_iRecordValueField
        End Get
        Set(ByVal Value As BoundListBoxValueField)
            m_iRecordValueField = Value
        End Set
    End Property
    ' If LookupCursor is set, this
    ' cursor is displayed during
    ' lookup processing.
    <Browsable(True), Category("Zallevia")> _
    Public Property LookupCursor() As System.Windows.Forms.Cursor
        Get
            Return m_oLookupCursor
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            m_oLookupCursor = Value
        End Set
    End Property
#Region " Properties "
    <DefaultValue(""), Browsable(True), Category("Zallevia")> _
    Public Property HiddenFilter() As String
        ' HiddenFilter allows you to set a 
        ' filter for the link.

        Get
            Return m_sHiddenFilter
        End Get
        Set(ByVal Value As String)
            m_sHiddenFilter = Value
        End Set
    End Property

    <Browsable(True), DefaultValue(False), Category("Zallevia")> _
    Public Property RecordNameMatchNotRequired() As Boolean
        Get
            Return m_bRecordNameMatchNotRequired
        End Get
        Set(ByVal Value As Boolean)
            m_bRecordNameMatchNotRequired = Value
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property HyperlinkEnabled() As Boolean
        Get
            ' A subtype entity always reports false, whatever was stored.
            Return m_bHyperLinkEnabled AndAlso Not m_bEntityIsSubType
        End Get
        Set(ByVal Value As Boolean)
            m_bHyperLinkEnabled = Value
            SetupHyperlinkEnabledState(Me.Enabled AndAlso m_bHyperLinkEnabled)
        End Set
    End Property
    <DefaultValue(""), Browsable(True), Category("Zallevia")> _
    Public Property NewRecordParameterString() As String
        Get
            Return m_sNewRecordParameterString
        End Get
        Set(ByVal Value As String)
            m_sNewRecordParameterString = Value
        End Set
    End Property
#End Region

#Region " Methods "
    ' Get/set the record
    ' associated with the link.
    <DefaultValue(-1), Browsable(False), Category("Zallevia")> _
    Public Property RecordID() As Long
        Get
            Return m_lRecordID
        End Get
        Set(ByVal Value As Long)
            RecordID(True) = Value
        End Set
    End Property
    <DefaultValue(-1), Browsable(False), Category("Zallevia")> _
    Public WriteOnly Property RecordID(ByVal LookupRecordName As Boolean) As Long
        Set(ByVal Value As Long)
            ' Only a real change does anything. Assigning the current ID again raises no event
            ' and does no lookup. Zero and negative values all mean "no link".
            If Value <> m_lRecordID Then
                m_bRecordIDChanged = True

                Dim lOld As Long = m_lRecordID
                m_lRecordID = Value
                If Value <= 0 Then
                    RecordName = ""
                Else
                    ' Callers that already hold the name pass False and set RecordName first.
                    ' This avoids a database round trip and means the tooltip built below
                    ' shows that name.
                    If LookupRecordName = True Then
                        Me.LookupRecordName()
                    End If

                End If
                ' The tooltip text is built from the current ID and name, so it has to be
                ' rebuilt after every change.
                SetupHyperlinkEnabledState(Me.Enabled AndAlso Me.HyperlinkEnabled)
                SetRecord(Value)
                If ValueField = BoundListBoxValueField.RecordID Then
                    MyBase.Value = Value
                End If
                ' Raised last, so handlers see the new ID, name, underline and bound value
                ' already in place.
                RaiseRecordIDChanged(Me, lOld, Value)

            End If
        End Set
    End Property
    ''' <summary>
    ''' Every member that uses MyApplication calls this first and throws if credentials were
    ''' never set.
    ''' </summary>
    Private Sub CheckApplicationState(ByVal MemberName As String)
        If MyApplication Is Nothing Then
            Throw New System.InvalidOperationException(String.Format("Please call SetUserCredential prior to calling {0}.", MemberName))
        End If
    End Sub

    ' Returns the entity object of the current RecordID.
    Public Function GetEntityObject() As ZalleviaGenericEntityBase

        CheckApplicationState("GetEntityObject")

        If EntityName = Nothing Then
            Throw New System.InvalidOperationException("You must provide a valid EntityName prior to call GetEntityObject.")
        Else
            GetEntityObject = MyApplication.GetEntityObject(EntityName, RecordID)
            If GetEntityObject Is Nothing Then
                Throw New ZalleviaGenericEntityException("There was a problem retrieving an entity with the name [" & EntityName & "].")
            End If
        End If

    End Function

    <DefaultValue(""), Browsable(False), Category("Zallevia")> _
    Public Property RecordName() As String
        Get
            Return m_sRecordName
        End Get
        Set(ByVal Value As String)
            ' Null becomes "" and the value is trimmed before comparing, so " Acme " and
            ' "Acme" count as the same name and raise no update.
            If Value Is Nothing Then
                Value = ""
            End If
            Value = Value.Trim
            If Value <> m_sRecordName Then
                ' The text change is fenced off so the TextChanged handler does not treat this
                ' programmatic write as typing in record-name mode.
                m_bDisableTextChange = True
                txtLink.Text = Value
                m_bDisableTextChange = False
                m_sRecordName = Value

                'if the record name should be the value of the property
                If ValueField = BoundListBoxValueField.RecordName Then
                    MyBase.Value = Value
                End If
            End If
        End Set
    End Property
    'added to allow setting of entity ID and name
    Public Sub SetEntityIDAndName(ByVal EntityID As Long, ByVal EntityName As String)
        ' Sets both fields directly, without LookupEntity, so the subtype flag and the ID/name
        ' cross-check are not refreshed.
        m_lEntityID = EntityID
        m_sEntityName = EntityName

    End Sub
    <Browsable(True), DefaultValue(-1), Category("Zallevia")> _
    Public Property EntityID() As Long
        Get
            Return m_lEntityID
        End Get
        Set(ByVal Value As Long)
            m_lEntityID = Value
            If Not Me.DesignMode Then
                ' Look these up here instead of at design time, 
                ' since we need to ensure MyApplication is set.
                LookupEntity()
            End If
        End Set
    End Property
    <Browsable(True), Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor)), Category("Zallevia"), DefaultValue("")> _
    Public Property EntityName() As String
        Get
            Return m_sEntityName
        End Get
        Set(ByVal Value As String)
            m_sEntityName = Value
            If Not Me.DesignMode Then
                ' Look these up here instead of at design time, 
                ' since we need to ensure MyApplication is set.
                LookupEntity()
            End If
        End Set
    End Property

    ' Allows you to prohibit the form user
    ' from searching the DB
    <Browsable(True), Category("Zallevia")> _
    Public Property LinkBoxEnabled() As Boolean
        Get
            Return m_bLinkBoxEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bLinkBoxEnabled = Value
            SetupLinkBoxEnabledState(Value)
        End Set
    End Property

#End Region

#Region " Private Methods/Property Procedures "

    ' Issue #21404. The disabled font and color are used when the base entity
    ' is a subtype of another, parent entity. So we can't lookup the record and provide
    ' in-place editing. Instead we disable the ability to open, etc.
    ' We pass in the pre-calculated hyperlink enabled state because it goes two ways. 
    ' If we're turning off hyperlink abilites (in subtypes) we want to display disabled. 
    ' But if we are turning the link abilities back ON, we want to display the hot link 
    ' state as well.
    Private Sub SetupHyperlinkEnabledState(ByVal bEnabled As Boolean)
        ' The disabled state also removes the context menu and the tooltip, so
        ' New/Open/Print/History cannot be reached from the label.
        If bEnabled = False Then
            ' Set the link to our disabled font/color
            ' to indicate to the user that the field is no longer editable.
            lblLink.ForeColor = Me.DisabledLinkColor
            lblLink.Font = Me.DisabledLinkFont
            lblLink.Cursor = Me.Cursor
            lblLink.ContextMenu = Nothing
            m_ToolTip.Active = False
        Else
            lblLink.ForeColor = Me.LinkColor
            lblLink.Font = Me.LinkFont
            lblLink.Cursor = m_LinkCursor
            lblLink.ContextMenu = ctxMenuLink
            ' With no record, the tooltip offers to create one. With a record, it names the
            ' record and its ID.
            If RecordID <= 0 Then
                ' Issue#3048
                m_ToolTip.SetToolTip(lblLink, BoundControlResourceString.ResourceManager.GetString("LabelLinkToolTipNew") & LCase(EntityName) & BoundControlResourceString.ResourceManager.GetString("LabelLinkToolTipRecord"))
            Else
                m_ToolTip.SetToolTip(lblLink, BoundControlResourceString.ResourceManager.GetString("LabelLinkToolTipOpen") & RecordName & BoundControlResourceString.ResourceManager.GetString("LabelLinkToolTipOpenID") & RecordID & BoundControlResourceString.ResourceManager.GetString("LabelLinkToolTipOpenIDClose"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clear follows the given state only while a record is linked. Otherwise it stays
    ''' disabled.
    ''' </summary>
    Private Sub SetupLinkBoxEnabledState(ByVal bEnabled As Boolean)
        txtLink.Enabled = bEnabled
        cmdFind.Enabled = bEnabled
        If RecordID > 0 Then
            cmdClear.Enabled = bEnabled
        Else
            cmdClear.Enabled = False
        End If
    End Sub

    <Browsable(False), Category("Zallevia")> _
    Public Overrides Property LabelFont() As System.Drawing.Font
        Get
            If Me.HyperlinkEnabled Then
                Return LinkFont
            Else
                Return DisabledLinkFont
            End If
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.LabelFont = Value
        End Set
    End Property
    <Browsable(False), Category("Zallevia")> _
    Public Overrides Property LabelRequiredFont() As System.Drawing.Font
        Get
            If Me.HyperlinkEnabled Then
                Return LinkFont
            Else
                Return DisabledLinkFont
            End If
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.LabelRequiredFont = Value
        End Set
    End Property

    Private Sub SetRecord(ByVal lID As Long)
        ' Change style to match intended access.
        If lID <= 0 Then
            ' The underline is the control's marker for a linked record. The key handlers test
            ' it to make linked text read-only, so the style must stay in step with the ID.
            If txtLink.Font.Style And Drawing.FontStyle.Underline Then
                txtLink.Font = New Drawing.Font(txtLink.Font, _
                  txtLink.Font.Style - Drawing.FontStyle.Underline)
            End If
        Else
            If txtLink.Font.Style And Drawing.FontStyle.Underline Then
            Else
                txtLink.Font = New Drawing.Font(txtLink.Font, _
                  txtLink.Font.Style Or Drawing.FontStyle.Underline)
            End If
        End If
    End Sub


    Private Sub LookupRecordName()
        Dim s As String
        If RecordID > 0 Then
            If Not MyApplication Is Nothing Then
                RecordName = MyApplication.GetEntityRecordName(EntityName, RecordID)
                If Not FormTemplateContext.GE Is Nothing Then
                    If FormTemplateContext.GE.Fields.IndexOf(DataField) >= 0 Then
                        ' The looked-up name is also copied into the GE's joined name field,
                        ' except a field named "ID".
                        s = Convert.ToString(JoinForeignKeyName(DataField, FormTemplateContext.GE.Fields(DataField).LinkedEntity))
                        If Not s Is Nothing AndAlso s.Length > 0 Then
                            If String.Compare(s, "ID", True) <> 0 Then
                                FormTemplateContext.GE.SetValue(s, RecordName)
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' The hidden filter is a SQL condition added to the WHERE clause as written over the
    ''' entity's base view. TOP 1 limits the count to 0 or 1, and the record ID goes in as a
    ''' parameter.
    ''' </summary>
    Private Function ValidateHiddenFilter(ByVal lRecordID As Long) As Boolean
        If HiddenFilter Is Nothing AndAlso HiddenFilter.Length = 0 Then
            'nothing to validate
            Return False
        End If
        CheckApplicationState("ValidateHiddenFilter")
        Dim da As DataAction = New DataAction(UserCredential)
        Dim sSQL As String
        Dim params(1) As Data.IDataParameter
        sSQL = "SELECT @COUNT = COUNT(*) FROM (SELECT TOP 1 * FROM [" & MyApplication.GetEntityBaseDatabase(EntityName) & "].dbo." & MyApplication.GetEntityBaseView(EntityName) & " WHERE ID = @ID AND " & HiddenFilter & ") a"
        'create the output parameter
        params(0) = da.GetDataParameter("@COUNT", SqlDbType.Int)
        params(0).Value = 0
        params(0).Direction = ParameterDirection.Output
        'create the input parameter for the ID
        params(1) = da.GetDataParameter("@ID", SqlDbType.BigInt, lRecordID)
        Try
            da.ExecuteNonQueryParametrized(sSQL, CommandType.Text, params)
        Catch ex As Exception
            Throw
        Finally

        End Try
        'the record ID exists and satisfies the hidden filter conditions if the output parameter returns a value > 0 
        If CInt(params(0).Value) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub DoFind()
        Dim s, sName As String
        Dim lRecordID As Long
        Dim c As Cursor

        s = txtLink.Text
        'AP-20377: a lookup that just ran when the text box was left must not be followed by a second one.
        If m_bTextBoxLeaveFired Or (Environment.TickCount - m_iTextBoxLeaveTickCount <= 100 AndAlso m_bLookupExecuted) Then
            m_bTextBoxLeaveFired = False
            m_bLookupExecuted = False
            Return
        End If
        If Not Me.Enabled OrElse Not cmdFind.Enabled Then
            Return
        End If

        CheckApplicationState("DoFind")
        m_bTextBoxLeaveFired = False
        m_bLookupExecuted = False

        ' Requires the control to be on a form. The form's cursor is restored when the search
        ' ends.
        c = Me.ParentForm.Cursor
        Cursor.Current = LookupCursor

        sName = ""
        If RecordID <= 0 And s <> "" Then
            Try
                lRecordID = MyApplication.DisplayEntityFindDialog(EntityName, s, IIf(HiddenFilter Is Nothing, "", HiddenFilter).ToString, sName)
            Catch ex As Exception

                Throw
            Finally

            End Try
            ' A numeric entry may be an ID. The ID is accepted here only when a hidden filter
            ' is set and the record passes it. Otherwise the plain Find dialog below is shown.
            If lRecordID = -1 And IsNumeric(s) Then
                ' FindDialog returned -1, which means the user clicked the
                ' Find button specifically (not the item). As a result, the
                ' user could have intended to look for a match on the ID,
                ' instead of the name. Check this now.
                sName = MyApplication.GetEntityRecordName(EntityName, Val(Trim(s)))
                If sName <> "" Then
                    ' We received a match on the number.
                    If HiddenFilter <> "" Then
                        If ValidateHiddenFilter(CLng(s)) = True Then
                            lRecordID = CLng(s)
                        End If
                    End If
                End If
            End If
            If lRecordID = -1 Then
                ' One last chance. The user typed a name in the
                ' link box and clicked the Find button. Launch
                ' the Find dialog.
                lRecordID = MyApplication.DisplayEntityFindDialog(EntityName, HiddenFilter)
                ' The second dialog returns only an ID, so the name is fetched separately.
                sName = MyApplication.GetEntityRecordName(EntityName, lRecordID)
            End If
        Else
            Try
                If RecordID > 0 Then
                    'AP-29874 If a record is already selected, the search text is passed in
                    'as a blank string so that the find brings up the record that was already set.
                    lRecordID = MyApplication.DisplayEntityFindDialog(EntityName, "", IIf(HiddenFilter Is Nothing, "", HiddenFilter).ToString, sName)
                Else
                    lRecordID = MyApplication.DisplayEntityFindDialog(EntityName, s, IIf(HiddenFilter Is Nothing, "", HiddenFilter).ToString, sName)
                End If
            Catch ex As Exception

                Throw
            Finally

            End Try
        End If
        If lRecordID > 0 Then
            ' The name is set before the ID so that the ID setter (with lookup off) builds the
            ' tooltip with it. The changed flag is then cleared so the leave that follows does
            ' not search again.
            RecordName = sName
            RecordID(False) = lRecordID
            m_bRecordIDChanged = False
        End If
        SetupHyperlinkEnabledState(Me.Enabled AndAlso Me.HyperlinkEnabled)
        'AP-32306 Allow user to press the clear button if clicking on link button clears the link text.
        If Me.Enabled AndAlso txtLink.Text <> String.Empty Then

            cmdClear.Enabled = True

        End If
        Cursor.Current = c


    End Sub

    Private Sub DoLookup()
        Dim bInDoLookup As Boolean = m_bInDoLookup
        Try
            Dim lRecordID As Long
            Dim c As Cursor
            Dim sName, s As String
            Dim sFoundName As String

            ' Guards against re-entry. The earlier value is saved and restored in Finally, so
            ' a nested call does no work and the outermost call leaves the flag as it found
            ' it.
            If Not m_bInDoLookup Then
                m_bInDoLookup = True
                ' The text is captured before the ID is reset below, because setting an ID of
                ' zero or less also empties the record name and the text box.
                s = txtLink.Text
                ' A lookup runs only when no record is linked, there is text, and the record
                ' ID has been marked changed since the last lookup. Otherwise it is marked as
                ' not executed, so a following Find is not suppressed.
                If RecordID > 0 Or s.Length = 0 Or Not m_bRecordIDChanged Then
                    m_bLookupExecuted = False
                    Return
                End If
                CheckApplicationState("DoLookup")
                m_bRecordIDChanged = False
                m_bLookupExecuted = True
                c = Me.ParentForm.Cursor
                Cursor.Current = LookupCursor
                ' The ID is forced to -1 before searching. After the ID fallback, a value
                ' still at -1 is what identifies a failed match and shows the message.
                RecordID(False) = -1
                sName = ""
                System.Diagnostics.Debug.WriteLine("DoLookup")
                Try
                    lRecordID = MyApplication.DisplayEntityFindDialog(EntityName, s, IIf(HiddenFilter Is Nothing, "", HiddenFilter).ToString, sName)
                Catch ex As Exception
                    Throw
                Finally

                End Try
                If lRecordID > 0 Then
                    RecordName = sName
                    RecordID(False) = lRecordID
                ElseIf Not (lRecordID = 0 And sName = "") Then
                    If IsNumeric(s) Then
                        ' No match on the name, try a match on the ID.
                        sFoundName = MyApplication.GetEntityRecordName(EntityName, CLng(Val(Trim(s))))
                        If sFoundName <> "" Then
                            If HiddenFilter IsNot Nothing AndAlso HiddenFilter.Length > 0 Then
                                If ValidateHiddenFilter(CLng(s)) Then
                                    RecordName = sFoundName
                                    RecordID(False) = CLng(s)
                                End If
                            Else
                                RecordName = sFoundName
                                RecordID(False) = CLng(s)
                            End If
                        End If
                    End If
                    If RecordID = -1 Then
                        Try
                            ZalleviaMessageBox.Show(BoundControlResourceString.ResourceManager.GetString("LabelLinkNoRecordMatch") & "'" & Trim(s) & "'", BoundControlResourceString.ResourceManager.GetString("LabelLinkNoRecordMatch") & "'" & Trim(s) & "'", BoundControlResourceString.ResourceManager.GetString("LabelLinkNoRecordFound"))
                        Catch ex As Exception
                            Throw
                        Finally

                        End Try
                        ' In record-name mode, unmatched text is cleared unless a name match
                        ' is declared not required.
                        If ValueField = BoundListBoxValueField.RecordName AndAlso Not RecordNameMatchNotRequired Then
                            RecordName = ""
                        End If
                    End If
                End If
                ' Stamps the time of this lookup, which DoFind compares against to drop a Find
                ' that follows immediately.
                m_iTextBoxLeaveTickCount = Environment.TickCount
                SetupHyperlinkEnabledState(Me.Enabled AndAlso Me.HyperlinkEnabled)
                Cursor.Current = c
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
            m_bInDoLookup = bInDoLookup
        End Try
    End Sub

    Private Sub NewOpenEntityRecord()
        Dim c As Cursor = Me.ParentForm.Cursor
        Cursor.Current = LookupCursor
        CheckApplicationState("NewOpenEntityRecord")
        ' Opens the linked record, or starts a new one and marks it so the matching ADD
        ' message links it.
        If RecordID > 0 Then
            m_bJustClickedNew = False
            MyApplication.DisplayEntityRecord(EntityName, RecordID)
        Else
            m_bJustClickedNew = True
            MyApplication.DisplayNewEntityRecord(EntityName, NewRecordParameterString)
        End If
        Cursor.Current = c
    End Sub

    Private m_bJustClickedNew As Boolean = False
    Private m_ToolTip As ToolTip = New ToolTip
    Private m_lEntityID As Long
    Private m_sEntityName As String
    ''' <summary>
    ''' Starts at 0 while the declared default is -1. Both mean "no link" because every check
    ''' tests for a value of zero or less.
    ''' </summary>
    Private m_lRecordID As Long
    Private m_sRecordName As String
    Private m_bHyperLinkEnabled As Boolean = True
    Private m_bLinkBoxEnabled As Boolean = True
    Private m_sHiddenFilter As String
    Private m_oLookupCursor As Windows.Forms.Cursor = Cursors.WaitCursor
    Private m_LinkFont As System.Drawing.Font = New System.Drawing.Font("Tahoma", 8, Drawing.FontStyle.Underline)
    Private m_LinkColor As System.Drawing.Color = SystemColors.HotTrack
    Private m_LinkCursor As Cursor = Cursors.Hand
    Private m_DisabledLinkFont As Drawing.Font = New Drawing.Font("Tahoma", 8)
    Private m_DisabledLinkColor As Drawing.Color = Control.DefaultForeColor
    Private m_sNewRecordParameterString As String
    Private m_bRecordNameMatchNotRequired As Boolean = False
    Private WithEvents m_EntityMessageObject As ZalleviaMessage
    Private m_PostConfig As Boolean = False
    Private m_bTextBoxLeaveFired As Boolean = False
    Private m_bLookupExecuted As Boolean = False
    Private m_iTextBoxLeaveTickCount As Integer
    ''' <summary>
    ''' Starts true so the first leave with typed text performs a lookup.
    ''' </summary>
    Private m_bRecordIDChanged As Boolean = True
    Private m_iRecordValueField As BoundListBoxValueField = BoundListBoxValueField.RecordID
    Private m_bDisableTextChange As Boolean = False
    Private m_bMouseOverClear As Boolean = False
    Private m_bEntityIsSubType As Boolean = False
    Private m_bInDoLookup As Boolean = False
    Public Event RecordIDChanged(ByVal sender As Object, ByVal OldValue As Long, ByVal NewValue As Long)

    Private Sub LinkMenu()
        ' Disable all menuitems on our shortcut
        ' menu, and only show what we want.
        Dim oMenuItem As MenuItem

        ' The menu is rebuilt on every popup so the texts show the current name and ID. The
        ' indexes follow the designer order and the MenuItemList values.
        For Each oMenuItem In ctxMenuLink.MenuItems
            oMenuItem.Visible = False
        Next oMenuItem

        With ctxMenuLink
            .MenuItems(MenuItemList.[New]).Text = BoundControlResourceString.ResourceManager.GetString("LabelLinkMenuNew") & " " & EntityName & " " & BoundControlResourceString.ResourceManager.GetString("LabelLinkMenuRecord")
            .MenuItems(MenuItemList.[New]).Visible = True
            ' Only New is offered when no record is linked.
            If RecordID > 0 Then
                .MenuItems(MenuItemList.Open).Text = BoundControlResourceString.ResourceManager.GetString("LabelLinkMenuOpen") & " " & RecordName & " (" & BoundControlResourceString.ResourceManager.GetString("LabelLinkMenuOpenID") & ":" & RecordID & ")"
                .MenuItems(MenuItemList.Open).DefaultItem = True
                .MenuItems(MenuItemList.Open).Visible = True
                .MenuItems(MenuItemList.Spacer).Visible = True
                .MenuItems(MenuItemList.Spacer2).Visible = True
                ' only enabled when there is a (valid) record in the link box
                .MenuItems(MenuItemList.ViewHistory).Text = BoundControlResourceString.ResourceManager.GetString("LabelLinkMenuViewHistory") & " " & RecordName
                .MenuItems(MenuItemList.ViewHistory).Visible = True
                .MenuItems(MenuItemList.Print).Text = BoundControlResourceString.ResourceManager.GetString("LabelLinkMenuPrint") & " " & RecordName
                .MenuItems(MenuItemList.Print).Visible = True
                .MenuItems(MenuItemList.ClearLink).Visible = True
            End If
        End With

    End Sub

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        DoFind()
    End Sub

    Private Sub DoClear()
        ' Clear Link and Delete do nothing while the Clear button is disabled. The ID is reset
        ' without a lookup.
        If Me.Enabled AndAlso cmdClear.Enabled Then
            txtLink.Text = ""
            RecordName = ""
            RecordID(False) = -1
        End If
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        DoClear()
    End Sub

    Private Sub txtLink_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        'if the text contains some and hyperlink is visible
        If (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back) AndAlso (txtLink.Font.Style And Drawing.FontStyle.Underline) <> 0 Then
            ' Implement delete button to empty link box.
            DoClear()
            e.Handled = True
        ElseIf e.KeyCode = Keys.F3 Then
            DoFind()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter Then
            ' Enter runs the same lookup as leaving the box.
            txtLink_Leave(sender, e)
            e.Handled = True
        Else
            'if the text is underlined, disable key press
            If txtLink.Font.Style And Drawing.FontStyle.Underline Then
                e.Handled = True
            End If
        End If

    End Sub
    ' Check to see if the cmdClear button is being pressed.
    ' Issue#13104, Handle a bug where the link can't be cleared using the clear button if the user types
    ' text into the link, then clicks clear.
    ' The text box leave event is being raised
    ' before the clear click, thereby making the clear pointless since we immediately look 
    ' up the text in the link and re-populate it with a link if found.
    Private Sub WaitForClearClick()
        ' Only the wait runs on the worker thread; the check and the lookup run on the UI thread.
        If Me.InvokeRequired Then
            Threading.Thread.Sleep(100)
            Me.Invoke(New MethodInvoker(AddressOf WaitForClearClick))
            Return
        End If
        If txtLink.Text.Length > 0 Then
            System.Diagnostics.Debug.WriteLine("WaitForClearClick")
            DoLookup()
        End If
    End Sub
    Private Sub txtLink_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLink.Leave
        Dim oThread As Threading.Thread
        m_bTextBoxLeaveFired = True
        ' Issue #13104
        If m_bMouseOverClear Then
            ' While the pointer is over the Clear button, the lookup is deferred: a worker
            ' thread waits 100 ms first, then hands it back to the UI thread. A Clear click that
            ' empties the text in that time means no lookup runs, so the link is not filled in again.
            oThread = New Threading.Thread(AddressOf WaitForClearClick)
            oThread.Start()
            m_bTextBoxLeaveFired = False
        Else
            System.Diagnostics.Debug.WriteLine("txtLink_Leave")
            DoLookup()
            m_bTextBoxLeaveFired = False
        End If
    End Sub
    Private Sub MenuItemNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemNew.Click
        CheckApplicationState("MenuItemNew_Click")
        ' Only New and Open register the listener, so only they let the link follow changes
        ' made in the opened record.
        SetupEntityMessageObject()
        m_bJustClickedNew = True
        MyApplication.DisplayNewEntityRecord(EntityName, NewRecordParameterString)
    End Sub

    Private Sub MenuItemOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemOpen.Click
        CheckApplicationState("MenuItemOpen_Click")
        SetupEntityMessageObject()
        m_bJustClickedNew = False
        MyApplication.DisplayEntityRecord(EntityName, RecordID)
    End Sub

    Private Sub MenuItemPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemPrint.Click
        CheckApplicationState("MenuItemPrint_Click")
        ' Print, history and clear reset the New marker so a later ADD message is not taken as
        ' this control's record.
        m_bJustClickedNew = False

        MyApplication.PrintEntityRecord(EntityName, RecordID)
    End Sub

    Private Sub MenuItemClearLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemClearLink.Click
        CheckApplicationState("MenuItemClearLink_Click")
        m_bJustClickedNew = False
        DoClear()
    End Sub

    Private Sub MenuItemViewHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemViewHistory.Click
        CheckApplicationState("MenuItemViewHistory_Click")
        m_bJustClickedNew = False

        MyApplication.ShowRecordHistory(EntityName, RecordID)
    End Sub

    ''' <summary>
    ''' Clears the leave flag so a Find after an enable change is not suppressed.
    ''' </summary>
    Private Sub txtLink_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLink.EnabledChanged
        m_bTextBoxLeaveFired = False
        ' If the textbox is disabled, force disable style on the 
        ' link buttons.
        If txtLink.Enabled = False Then
            cmdFind.Enabled = False
            cmdClear.Enabled = False
        ElseIf txtLink.Enabled AndAlso LinkBoxEnabled = False Then
            ' Issue#19132
            ' If the features/behavior declares the link box
            ' to be disabled, keep the controls disabled
            ' from end user input.
            txtLink.Enabled = False
            cmdFind.Enabled = False
            cmdClear.Enabled = False
        End If
    End Sub

    <Browsable(True), Category("Zallevia")> _
    Public Property LabelAutoSize() As Boolean
        Get
            Return lblLink.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            lblLink.AutoSize = Value
        End Set
    End Property


#Region "Control Methods"

    ''' <summary>
    ''' Cache for JoinForeignKeyName. It is never reset.
    ''' </summary>
    Private m_sLinkedFieldName As String
    ' Find the field in the GE object that has the given column as join foreign key
    ' and the linked entity as joined entity, and whose joined field is the name field
    ' of the linked entity, and then return its name.
    Private ReadOnly Property JoinForeignKeyName(ByVal MyColumn As String, ByVal LinkedEntity As String) As String
        Get
            Dim LinkedEntityMetadata As EntityLevelMetaData
            Dim GeField As ZalleviaDataFieldBase

            If m_sLinkedFieldName Is Nothing Then
                If LinkedEntity.Length > 0 AndAlso Not MyApplication.Entity(LinkedEntity) Is Nothing Then
                    LinkedEntityMetadata = MyApplication.Entity(LinkedEntity).EntityMetaData
                    For Each GeField In FormTemplateContext.GE.Fields
                        ' The GE field must join through this control's column to the linked
                        ' entity.
                        If GeField.JoinForeignKey = MyColumn AndAlso GeField.JoinedEntity = LinkedEntity Then
                            ' Only if the joined field is the name field
                            ' of the linked entity is the lookup valid
                            If LinkedEntityMetadata.Fields(GeField.JoinedField).IsNameField Then
                                m_sLinkedFieldName = GeField.Name
                                Exit For
                            End If
                        End If
                    Next

                End If
            End If

            Return m_sLinkedFieldName

        End Get
    End Property


    ''' <summary>
    ''' Builds "Entity.NameField" (for example "Account" and "Name" give "Account.Name") and
    ''' searches the form entity's fields for one that resolves to it.
    ''' </summary>
    Private Function EmbeddedForeignKeyName() As String
        ' Looks for a field in the form's entity that resolves
        ' to the name field of the linked entity,
        ' so we can store the name in the link
        Dim RecordNameField As String = Nothing
        If Not MyApplication.Entity(EntityID) Is Nothing Then
            RecordNameField = MyApplication.Entity(EntityID).NameField
        End If
        If RecordNameField Is Nothing Then
            Return Nothing
        End If
        RecordNameField = EntityName & "." & RecordNameField
        Dim oField As EntityFieldMetaData
        Dim sActualFieldName As String
        For Each oField In MyApplication.Entity(FormTemplateContext.GE.EntityID).EntityMetaData.Fields
            sActualFieldName = oField.Name
            If ResolvedFieldMatchesName(oField, RecordNameField) Then
                Return sActualFieldName
            End If
        Next
        Return Nothing
    End Function
    ' Iterate a resolved field and see if it or any of its 
    ' joined fields matches the name field of the 
    ' linked entity. Recursive to handle nested join fields.
    Private Function ResolvedFieldMatchesName(ByVal Field As EntityFieldMetaData, ByVal RecordNameField As String) As Boolean

        Try
            If Field Is Nothing Then
                Return False
            End If
            ' Compared against resolved field name and entity name
            If Equality.Equals(Field.Entity.Name & "." & Field.Name, RecordNameField, True, True, False) AndAlso Equality.Equals(Field.Entity.Name, Me.EntityName) = False Then
                Return True
            End If

            Dim sVirtual As String, sForeignKey As String
            Dim sJoinType As String, sLinkedEntity As String
            Dim sLinkedField As String
            Dim oEntity As EntityInfo

            sVirtual = Field.VirtualFieldType.Trim
            sForeignKey = Field.JoinForeignKey.Trim
            sJoinType = Field.JoinType.Trim
            sLinkedEntity = Field.JoinedEntity.Trim
            sLinkedField = Field.JoinedField.Trim
            ' Only a "Joined" field with a foreign key, join type, entity and field all
            ' non-empty is followed. Recursion stops at the first field that is not a complete
            ' join or whose metadata is missing.
            If String.Compare(sVirtual, "Joined", True) = 0 AndAlso sForeignKey.Length > 0 _
              AndAlso sJoinType.Length > 0 AndAlso sLinkedEntity.Length > 0 AndAlso sLinkedField.Length > 0 Then
                ' this is a multi-level lookup. get the entity info
                ' for the field joined from the original entity requested
                Dim foreignKeyField As EntityFieldMetaData
                foreignKeyField = Field.Entity.Fields(sForeignKey)

                If Not foreignKeyField Is Nothing Then
                    oEntity = MyApplication.Entity(sLinkedEntity)
                    If Not oEntity Is Nothing Then
                        ' we get the joined field from the metadata object
                        Dim joinedFieldMetadata As EntityFieldMetaData
                        joinedFieldMetadata = oEntity.EntityMetaData.Fields(sLinkedField)

                        If Not joinedFieldMetadata Is Nothing Then
                            Return ResolvedFieldMatchesName(joinedFieldMetadata, RecordNameField)
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ' Errors are published and counted as no match, so a bad join stops the search for
            ' that field only.
            ExceptionManager.Publish(ex)
        End Try
        Return False

    End Function

    ' Override SetValueFromGe so we can sync our control's display
    ' from the underlying GE object.

    Protected Overrides Sub SetValueFromGe()
        If DisableGeDataTransfer Then
            Return
        End If

        ' In record-name mode the GE holds the name, and the ID is resolved from it. An empty
        ' name unlinks the record.
        If ValueField = BoundListBoxValueField.RecordName AndAlso Not DataField Is Nothing Then
            ' If we're binding directly to a record name field in the GE,
            ' let's set the record to be the matching entity record that
            ' contains the record name value in the GE.
            RecordName = FormTemplateContext.GE.GetValue(DataField)
            If RecordName <> "" Then
                RecordID(False) = MyApplication.GetEntityRecordIDFromRecordName(EntityName, RecordName)
            Else
                RecordID(False) = -1
            End If
        ElseIf Not DataField Is Nothing Then
            Dim bField As Boolean
            Dim sLinkField As String

            bField = FormTemplateContext.GE.Fields.IndexOf(DataField) >= 0
            If bField = False Then
                ' In ID mode the bound field must exist on the GE entity.
                Throw New ZalleviaDataFieldDoesNotExist(Me.Name & " has been configured to use the " & DataField & " field, but the field does not exist in the " & FormTemplateContext.GE.EntityName & " entity.")
            End If

            ' Otherwise, look up the join value from the GE.
            sLinkField = Convert.ToString(JoinForeignKeyName(DataField, FormTemplateContext.GE.Fields(DataField).LinkedEntity))
            If sLinkField Is Nothing OrElse sLinkField.Length = 0 Then
                ' No joined name field, so take the record ID
                ' from the source datafield.
                If IsNumeric(FormTemplateContext.GE.GetValue(DataField)) Then
                    RecordID = CLng(FormTemplateContext.GE.GetValue(DataField))
                Else
                    RecordID = -1
                End If
            Else
                ' An empty joined name triggers a lookup by ID (the setter without False). The
                ' found name is then written back so the GE's name field is filled.
                Dim sRecordName As String = Convert.ToString(FormTemplateContext.GE.GetValue(sLinkField)).Trim
                If sRecordName = "" Then
                    RecordID = CLng(FormTemplateContext.GE.GetValue(DataField))
                    If String.Compare(sLinkField, "ID", True) <> 0 Then
                        ' Don't pass the record name to a hidden ID field.
                        FormTemplateContext.GE.SetValue(sLinkField, RecordName)
                    End If
                Else
                    ' A stored name is used as is, so no lookup is needed.
                    RecordName = sRecordName
                    RecordID(False) = CLng(FormTemplateContext.GE.GetValue(DataField))
                End If

            End If

        End If
    End Sub

#End Region

    Private Sub ctxMenuLink_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxMenuLink.Popup
        LinkMenu()
    End Sub

    Private Sub SetupEntityMessageObject()
        ' Registered once, on the first New or Open. The filter uses the entity name at that
        ' moment.
        If m_EntityMessageObject Is Nothing Then
            CheckApplicationState("SetupEntityMessageObject")
            m_EntityMessageObject = New ZalleviaMessage
            m_EntityMessageObject.AddFilter("ENTITY|" & UCase(EntityName))
            MyApplication.GlobalMessageCoordinator.RegisterListener(m_EntityMessageObject)
        End If
    End Sub

    ' Override TransferDataToObject. This allows you to perform modifications
    ' to the GE but avoid infinite recursion.

    Public Overrides Sub TransferDataToObject(ByRef Cancel As Boolean)
        If DisableGeDataTransfer Then
            Return
        End If
        ' The base writes the bound value first. The joined or embedded name field is then
        ' brought in line: the displayed text when linked, empty when not. A field named "ID"
        ' is never written.
        MyBase.TransferDataToObject(Cancel)
        If ValueField = BoundListBoxValueField.RecordID AndAlso Not DataField Is Nothing Then
            Dim sPartner As String

            ' First update the link value.
            sPartner = Convert.ToString(JoinForeignKeyName(DataField, FormTemplateContext.GE.Fields(DataField).LinkedEntity))
            If Not sPartner Is Nothing AndAlso sPartner.Length > 0 Then
                If RecordID > 0 Then
                    If String.Compare(sPartner, "ID", True) <> 0 Then
                        FormTemplateContext.GE.SetValue(sPartner, txtLink.Text)
                    End If
                Else
                    If String.Compare(sPartner, "ID", True) <> 0 Then
                        FormTemplateContext.GE.SetValue(sPartner, "")
                    End If
                End If
            Else
                ' Issue#18042
                ' Store the name in the name field
                ' of the source entity.
                sPartner = EmbeddedForeignKeyName()
                If Not sPartner Is Nothing AndAlso sPartner.Length > 0 Then
                    If RecordID > 0 Then
                        If String.Compare(sPartner, "ID", True) <> 0 Then
                            FormTemplateContext.GE.SetValue(sPartner, txtLink.Text)
                        End If
                    Else
                        If String.Compare(sPartner, "ID", True) <> 0 Then
                            FormTemplateContext.GE.SetValue(sPartner, "")
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub BoundLinkBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' If we're saving the RecordName property to our datafield,
        ' update it here.
        m_bRecordIDChanged = True
        m_bTextBoxLeaveFired = False
        ' In record-name mode, typing unlinks the ID and stores the text as the name. This is
        ' skipped while the RecordName setter itself writes the text.
        If ValueField = BoundListBoxValueField.RecordName AndAlso m_bDisableTextChange = False Then
            RecordID = -1
            RecordName = txtLink.Text
        End If
    End Sub

    Private Sub BoundLinkBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        m_bTextBoxLeaveFired = False

        ' While a record is linked, only Enter, period and Backspace reach the text box.
        If Not ((txtLink.Font.Style And Drawing.FontStyle.Underline) = 0 OrElse e.KeyChar = ControlChars.Cr OrElse e.KeyChar = "."c OrElse e.KeyChar = ControlChars.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub cmdClear_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClear.MouseEnter
        m_bMouseOverClear = True

    End Sub

    Private Sub cmdClear_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClear.MouseLeave
        m_bMouseOverClear = False
    End Sub

    ' If a message is received indicating the record of this entity
    ' has changed, update the display value with the new
    ' link.

    Private Sub m_EntityMessageObject_MessageReceived(ByVal Filter As String, ByVal Message As String) Handles m_EntityMessageObject.MessageReceived
        If Me.Enabled = True AndAlso Filter = "ENTITY|" & UCase(EntityName) Then
            Dim iPos As Integer
            Dim lID As Long
            Dim iPos2 As Integer
            Dim sID As String
            Dim sName As String
            Dim sAction As String

            ' Get the pipe that separates the action from the data
            iPos = InStr(Message, "|")
            If iPos > 0 Then
                sAction = UCase(Microsoft.VisualBasic.Left(Message, iPos - 1))

                iPos2 = InStr(iPos + 1, Message, "|")

                sID = Mid(Message, iPos + 1, iPos2 - iPos - 1)
                ' A non-numeric ID becomes -1.
                If IsNumeric(sID) Then
                    lID = CLng(sID)
                Else
                    lID = -1
                End If

                sName = Mid(Message, iPos2 + 1).Trim

                If RecordID > 0 Then
                    ' We've already looked up record info.
                    If sAction = "UPDATE" And lID = RecordID Then
                        If sName <> "" Then
                            RecordName = sName
                            FormTemplateContext.GE.Fields(DataField).NeedToRefreshLinkedFields = True
                        End If
                    End If
                Else
                    ' An ADD links a record only when none is linked, this control started the
                    ' New, and the link box is enabled. The flag is then cleared so later ADD
                    ' messages for other records do not relink.
                    If sAction = "ADD" And m_bJustClickedNew And LinkBoxEnabled Then
                        If sName.Length > 0 Then
                            RecordName = sName
                        End If
                        ' The name is looked up only when the message carried none.
                        RecordID(sName.Length = 0) = lID
                        m_bJustClickedNew = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unregisters so the coordinator stops delivering messages to a destroyed control.
    ''' </summary>
    Private Sub BoundLinkBox_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        If Not m_EntityMessageObject Is Nothing OrElse Not MyApplication Is Nothing Then
            MyApplication.GlobalMessageCoordinator.UnRegisterListener(m_EntityMessageObject)
            m_EntityMessageObject = Nothing
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        ' Both states are combined with the control's own Enabled, so disabling the control
        ' disables everything, whatever the stored flags are.
        SetupHyperlinkEnabledState(Me.Enabled AndAlso Me.HyperlinkEnabled)
        SetupLinkBoxEnabledState(Me.Enabled AndAlso Me.LinkBoxEnabled)
    End Sub

#Region "Properties"


    <Browsable(True), Category("Zallevia")> _
    Public Property DisabledLinkColor() As Drawing.Color
        Get
            Return m_DisabledLinkColor
        End Get
        Set(ByVal Value As Drawing.Color)
            m_DisabledLinkColor = Value
            If Not HyperlinkEnabled Then
                lblLink.ForeColor = m_DisabledLinkColor
            End If
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property DisabledLinkFont() As Drawing.Font
        Get
            Return m_DisabledLinkFont
        End Get
        Set(ByVal Value As Drawing.Font)
            m_DisabledLinkFont = Value
            If Not HyperlinkEnabled Then
                lblLink.Font = m_DisabledLinkFont
            End If
        End Set
    End Property
    <Browsable(True), Category("Zallevia")> _
    Public Property LinkColor() As Drawing.Color
        Get
            Return m_LinkColor
        End Get
        Set(ByVal Value As Drawing.Color)
            m_LinkColor = Value
            If HyperlinkEnabled Then
                lblLink.ForeColor = m_LinkColor
            End If
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property LinkFont() As Drawing.Font
        Get
            Return m_LinkFont
        End Get
        Set(ByVal Value As Drawing.Font)
            m_LinkFont = Value
            If HyperlinkEnabled Then
                lblLink.Font = m_LinkFont
            End If
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property LinkCursor() As Cursor
        Get
            Return m_LinkCursor
        End Get
        Set(ByVal Value As Cursor)
            m_LinkCursor = Value
            If HyperlinkEnabled Then
                lblLink.Cursor = m_LinkCursor
            Else
                lblLink.Cursor = Me.Cursor
            End If
        End Set
    End Property

#End Region


    Private Sub lblLink_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblLink.MouseUp
        ' Left click must be on a hyperlink. Right click 
        ' brings up the shortcut menu.
        If e.Button = MouseButtons.Left Then
            If HyperlinkEnabled Then
                m_bTextBoxLeaveFired = False
                ' The listener is registered before the record opens, so a save or add in that
                ' record can update this link.
                SetupEntityMessageObject()
                NewOpenEntityRecord()
            End If

        End If
    End Sub

    Private Sub txtLink_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLink.TextChanged
        'AP-32306 Allow user to press the clear button if clicking on link button clears the link text.
        If txtLink.Enabled AndAlso txtLink.Text <> String.Empty Then

            cmdClear.Enabled = True

        Else

            cmdClear.Enabled = False

        End If
    End Sub
End Class
