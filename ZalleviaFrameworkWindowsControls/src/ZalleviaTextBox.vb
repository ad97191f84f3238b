' Wraps an inner text box with a label and an extension button, keeps the base Value in step with
' the typed text, and rewrites the shown text from the bound field's SQL data type. ExtendedType
' picks the button's image, tooltip and click action: opening a web address or mail message, or
' showing a date, repository, file or folder picker. Writes made by formatting run under
' m_bFormatting so TextChanged does not treat them as user edits, and m_bKeyPressed holds back
' reformatting while the user types, until focus leaves. Configuration comes from template
' properties and field metadata through DoFormComponentConfigRunMode, SetControlMetaData and
' PostConfig. For multi-currency money fields the control listens to the currency-type field and
' reformats when it changes.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports Zallevia.Framework.ApplicationFramework
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.Utility
Imports Microsoft.VisualBasic.Strings
Imports System.Globalization

''' <summary>
''' ZalleviaTextBox control encapsulates behavior specific to Zallevia and the string data type.
''' </summary>
''' <remarks></remarks>
<ToolboxItem(True), ToolboxBitmap(GetType(ZalleviaTextBox), "Zallevia.Framework.WindowsControls.ZalleviaTextBox.bmp")> _
Partial Public Class ZalleviaTextBox
    Inherits ZalleviaDataFieldControlBase

#Region "Member Variables"
    ''' <summary>
    ''' Same value as the standard text box default MaxLength. SetMaxLength tests for equality with
    ''' it to tell that no explicit length was set, and only then replaces it with the column size.
    ''' </summary>
    Private Const MAX_LENGTH As Integer = 32767
    Private m_ToolTip As New ToolTip
    ''' <summary>
    ''' Set the first time MultiLine is switched on, so the vertical scroll bar default is applied
    ''' once and a later ScrollBars choice is not overridden when MultiLine is set again.
    ''' </summary>
    Private m_bDefaultTextBoxScrollBar As Boolean = False
    Private m_bUseMaskedEdit As Boolean = False
    Private m_sSQLDataType As String
    ''' <summary>
    ''' Explicit display format. FormatValue may overwrite it with a currency format, and a currency
    ''' change clears it.
    ''' </summary>
    Private m_sFormatString As String = ""
    ''' <summary>
    ''' True while code, not the user, writes txtInner.Text. txtInner_TextChanged checks it so these
    ''' writes are not copied to MyBase.Value or marked as typed.
    ''' </summary>
    Private m_bFormatting As Boolean = False
    ''' <summary>
    ''' WithEvents so the currency field's AfterValueChanged reformats this box. When it is not
    ''' Nothing, it also tells FormatValue that the current format came from a currency lookup and
    ''' may be replaced.
    ''' </summary>
    Private WithEvents m_CurrencyTypeField As ZalleviaDataFieldBase
    Private m_bTextAlignSet As Boolean = False
    ''' <summary>
    ''' Set by any key other than Tab in the inner box. While it is set, the Value setter skips
    ''' FormatValue so the text is not reformatted mid-edit. It is cleared on leave and on
    ''' reconfiguration.
    ''' </summary>
    Private m_bKeyPressed As Boolean = False
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Creates a new instance of ZalleviaTextBox.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' txtInner only exists after InitializeComponent, and the Layout handler relies on
        ' InternalControl.
        InternalControl = txtInner
        ' Forces the Layout handler to run, which places the label, text box and cmdExt.
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Creates a new instance of ZalleviaTextBox.
    ''' </summary>
    ''' <param name="DataField"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DataField As String)
        ' Chaining first builds the designer components, so the DataField setter runs on a fully
        ' built control.
        Me.New()
        Me.DataField = DataField
    End Sub
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The setter stores the type in the base, then sets cmdExt to match. For Null it tries to
    ''' derive the type from the field's SQLDataType through a recursive set. The
    ''' "_xSettingExtendedType" marker in the template properties stops a second derivation if that
    ''' inner set resolves to Null again. In that case it just hides the button.
    ''' </summary>
    Protected Overrides Property ExtendedType() As ExtendedType
        Get
            Return MyBase.ExtendedType
        End Get
        Set(ByVal value As ExtendedType)
            MyBase.ExtendedType = value
            Dim bSetting As Boolean
            Dim fld As ZalleviaDataFieldBase
            Select Case Me.ExtendedType
                Case ExtendedType.Null
                    SyncLock Me
                        ' The marker is present only while the recursive set below is running.
                        bSetting = FormTemplateContext.Properties.IndexOf("_xSettingExtendedType") > -1
                    End SyncLock
                    If Not bSetting Then
                        If Not FormTemplateContext Is Nothing Then
                            If Not FormTemplateContext.GE Is Nothing Then
                                fld = FormTemplateContext.GE.GetField(DataField)
                                If Not fld Is Nothing AndAlso Convert.ToString(fld.SQLDataType) <> "" Then
                                    SyncLock Me
                                        FormTemplateContext.Properties.AddProperty("_xSettingExtendedType", 1)
                                    End SyncLock
                                    ' The inner call sets up cmdExt and SupportThemes itself, so
                                    ' the outer call exits right after it.
                                    Me.ExtendedType = ConvertExtendedType.StringToExtendedType(fld.SQLDataType)
                                    SyncLock Me
                                        ' Removing the marker lets a later Null assignment derive
                                        ' the type again.
                                        FormTemplateContext.Properties.Remove("_xSettingExtendedType")
                                    End SyncLock
                                    Exit Property
                                End If
                            End If
                        End If
                    End If
                    cmdExt.Visible = False
                    cmdExt.Appearance.Image = Nothing
                Case ExtendedType.Email
                    cmdExt.Visible = True
                    cmdExt.Appearance.Image = imgEmail.Image
                    m_ToolTip.SetToolTip(cmdExt, BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxCommandExtEmail"))
                Case ExtendedType.DateTime
                    cmdExt.Visible = True
                    cmdExt.Appearance.Image = imgListExt.Images("Calendar")
                    m_ToolTip.SetToolTip(cmdExt, BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxCommandExtDateTime"))
                Case ExtendedType.File
                    cmdExt.Visible = True
                    cmdExt.Appearance.Image = imgListExt.Images("File")
                    m_ToolTip.SetToolTip(cmdExt, BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxCommandExtFile"))
                Case ExtendedType.FileFolder
                    cmdExt.Visible = True
                    cmdExt.Appearance.Image = imgListExt.Images("FileFolder")
                    m_ToolTip.SetToolTip(cmdExt, BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxCommandExtFolder"))
                Case ExtendedType.RepositoryObject
                    cmdExt.Visible = True
                    cmdExt.Appearance.Image = imgListExt.Images("RepositoryObject")
                    m_ToolTip.SetToolTip(cmdExt, BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxCommandExtRepository"))
                Case ExtendedType.WebUrl
                    cmdExt.Visible = True
                    cmdExt.Appearance.Image = imgWebURL.Image
                    m_ToolTip.SetToolTip(cmdExt, BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxCommandExtWebUrl"))
                Case ExtendedType.Password
                    cmdExt.Visible = False
                    cmdExt.Appearance.Image = Nothing
                    PasswordChar = "*"c
                Case Else
                    cmdExt.Visible = False
                    cmdExt.Appearance.Image = Nothing
            End Select
            ' Runs after each case except the Null path that exits after its recursive set. That
            ' inner set reaches this line itself.
            cmdExt.SupportThemes = False
        End Set
    End Property

    ''' <summary>
    ''' Public, overridable way to reach the protected ExtendedType setter.
    ''' </summary>
    Public Overridable Sub SetExtendedType(ByVal extType As ExtendedType)
        Me.ExtendedType = extType
    End Sub

    <Browsable(True), Category("Zallevia")> _
    Public Property LabelAutoSize() As Boolean
        Get
            Return lblInner.AutoSize
        End Get
        Set(ByVal value As Boolean)
            lblInner.AutoSize = value
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property MultiLine() As Boolean
        Get
            Return txtInner.Multiline
        End Get
        Set(ByVal value As Boolean)
            txtInner.Multiline = value
            ' Vertical scroll bars are the default only on the first switch to multi-line.
            If value AndAlso Not m_bDefaultTextBoxScrollBar Then
                m_bDefaultTextBoxScrollBar = True
                ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            End If
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property ScrollBars() As System.Windows.Forms.ScrollBars
        Get
            Return txtInner.ScrollBars
        End Get
        Set(ByVal value As System.Windows.Forms.ScrollBars)
            txtInner.ScrollBars = value
        End Set
    End Property

    <Category("Zallevia"), Browsable(True)> _
    Public Property PasswordChar() As Char
        Get
            Return txtInner.PasswordChar
        End Get
        Set(ByVal value As Char)
            txtInner.PasswordChar = value
        End Set
    End Property

    <Category("Zallevia"), Browsable(True)> _
    Public Property FormatString() As String
        Get
            Return m_sFormatString
        End Get
        Set(ByVal value As String)
            ' Runs only on a real change. Clearing m_CurrencyTypeField marks the new format as
            ' explicit, so the currency branch of FormatValue will not replace it. The text is
            ' then shown again in the new format.
            If value <> m_sFormatString Then
                m_sFormatString = value
                m_CurrencyTypeField = Nothing
                FormatValue()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This method is used for implicit conversion of value according
    ''' to the underlying data type.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub FormatValue()
        ' Builds the shown text from Value, the format and the field's SQL type. An empty value
        ' clears the box. Without template context the format is dropped and the raw text shown.
        ' Otherwise numeric SQL types are converted to a matching .NET type before Format is
        ' applied.
        Try
            m_bFormatting = True
            If Not Value Is Nothing AndAlso Convert.ToString(Value).Length > 0 Then
                Dim sFormat As String = FormatString
                Dim sColumnSQLDataType As String = ""
                If Not DataField Is Nothing AndAlso DataField.Length > 0 Then
                    ' Field metadata is unavailable, so the explicit format is ignored and the raw
                    ' text is shown.
                    If FormTemplateContext Is Nothing OrElse FormTemplateContext.GE Is Nothing Then
                        'value can't be provided here
                        sFormat = ""
                    Else
                        If FormTemplateContext.GE.Fields.IndexOf(DataField) >= 0 Then
                            Dim fld As ZalleviaDataFieldBase = FormTemplateContext.GE.Fields(DataField)
                            sColumnSQLDataType = FormTemplateContext.GE.Fields(DataField).SQLDataType.ToLower()
                            ' The currency branch runs when there is no explicit format, or when
                            ' the last format came from a currency lookup. A substring match on
                            ' "money" covers both money and smallmoney.
                            If (sFormat.Length = 0 OrElse Not m_CurrencyTypeField Is Nothing) AndAlso _
                              FormTemplateContext.GE.Fields(DataField).SQLDataType.IndexOf("money") >= 0 Then
                                If fld.SupportsMultipleCurrencies Then
                                    m_CurrencyTypeField = fld.CurrencyTypeFieldObject
                                    If Not m_CurrencyTypeField Is Nothing Then
                                        ' Makes sure the currency field raises AfterValueChanged,
                                        ' which m_CurrencyTypeField_AfterValueChanged needs in
                                        ' order to reformat this box.
                                        If (m_CurrencyTypeField.EventsToFire And ZalleviaDataFieldBase.ZalleviaDataFieldEvents.AfterValueChanged) <> _
                                          ZalleviaDataFieldBase.ZalleviaDataFieldEvents.AfterValueChanged Then
                                            m_CurrencyTypeField.EventsToFire = m_CurrencyTypeField.EventsToFire Or ZalleviaDataFieldBase.ZalleviaDataFieldEvents.AfterValueChanged
                                        End If
                                        ' Only a positive numeric currency id is looked up. The
                                        ' cached type's FormatString becomes both the stored and
                                        ' the current format.
                                        If IsNumeric(m_CurrencyTypeField.Value) AndAlso CInt(m_CurrencyTypeField.Value) > 0 Then
                                            Dim curtype As CurrencyTypeData = CurrencyTypeCache.CurrencyType(CInt(m_CurrencyTypeField.Value), False)
                                            If Not curtype Is Nothing Then
                                                m_sFormatString = curtype.FormatString
                                                sFormat = m_sFormatString
                                            End If
                                        End If
                                    End If
                                End If
                                ' No currency format was found, so the named "Currency" format is
                                ' used. It follows the current culture's currency settings.
                                If sFormat.Length = 0 Then
                                    sFormat = "Currency"
                                End If
                            End If
                            fld = Nothing
                        End If
                    End If
                End If

                If sFormat.Length > 0 Then
                    Dim oValue As Object = Value

                    ' The type name is lowercased, and it stays empty when there is no field, so
                    ' those values go to Case Else.
                    Select Case sColumnSQLDataType
                        ' Next, check to see if it's one of the exact pattern data types "money, decimal"
                        Case "smallmoney", "money", "decimal"
                            ' Numeric input is formatted as Decimal. Text that is not numeric is
                            ' first stripped down to characters that can appear in a currency
                            ' amount.
                            If IsNumeric(oValue) Then
                                ' if it's a numeric value, convert to decimal type
                                If Not TypeOf oValue Is Decimal Then oValue = CDec(oValue)
                                txtInner.Text = Microsoft.VisualBasic.Format(oValue, sFormat)
                            Else
                                ' pull out any of the following characters (formattings, numbers):
                                Dim sPattern As String = "0123456789()"
                                ' load the standard number format information based on the culture
                                Dim n As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
                                ' The allowed set is digits, parentheses, and the culture's
                                ' currency decimal and group separators, currency symbol and sign
                                ' characters. Example in en-US: "Total: 12.50" keeps only "12.50",
                                ' which is then formatted as 12.5.
                                sPattern = sPattern & n.CurrencyDecimalSeparator & n.CurrencyGroupSeparator & _
                                     n.CurrencySymbol & n.NegativeSign & n.PositiveSign
                                n = Nothing

                                Dim sValue As String = oValue.ToString
                                Dim sOut As String = ""
                                Dim sTest As String

                                Dim ix As Integer
                                ' Each character is tested on its own, so each letter of a
                                ' multi-character currency symbol is kept wherever it appears.
                                For ix = 0 To sValue.Length - 1
                                    sTest = sValue.Substring(ix, 1)
                                    If sPattern.IndexOf(sTest) >= 0 Then
                                        sOut = sOut & sTest
                                    End If
                                Next
                                ' If the stripped text is still not numeric, the box keeps its
                                ' current text.
                                If IsNumeric(sOut) Then
                                    txtInner.Text = Microsoft.VisualBasic.Format(CDec(sOut), sFormat)
                                End If
                            End If
                        Case "float", "real", "numeric"
                            If IsNumeric(oValue) Then
                                ' Double and Single pass through unchanged. Any other numeric
                                ' value becomes Double.
                                If Not TypeOf oValue Is Double AndAlso Not TypeOf oValue Is Single Then oValue = CDbl(oValue)
                                txtInner.Text = Microsoft.VisualBasic.Format(oValue, sFormat)
                            End If

                        Case "bigint", "int", "smallint", "tinyint"
                            If IsNumeric(oValue) Then
                                ' Values that are already integral pass through. Others become
                                ' Long, so numeric text such as "42" is formatted as an integer.
                                If Not TypeOf oValue Is Int64 AndAlso Not TypeOf oValue Is Int32 AndAlso Not TypeOf oValue Is Int16 AndAlso Not TypeOf oValue Is Byte Then oValue = CLng(oValue)
                                txtInner.Text = Format(oValue, sFormat)
                            End If
                        Case Else
                            txtInner.Text = Format(oValue, sFormat)
                    End Select
                Else
                    ' With no format, the raw text is written back unchanged.
                    txtInner.Text = Me.Value.ToString
                End If
            Else
                txtInner.Clear()
            End If
        Finally
            ' Resets the flag even when a conversion throws, for example CDec on a value out of
            ' Decimal range. Otherwise later user edits would be ignored.
            m_bFormatting = False
        End Try
    End Sub

    <Browsable(True), Category("Zallevia")> Public Property TextAlign() As HorizontalAlignment
        Get
            Return txtInner.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            txtInner.TextAlign = Value
            m_bTextAlignSet = True
        End Set
    End Property

    ''' <summary>
    ''' This property represents the maximum length of the characters in the control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property MaxLength() As Integer
        Get
            Return txtInner.MaxLength
        End Get
        Set(ByVal Value As Integer)
            txtInner.MaxLength = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns the text as a String, whatever type was assigned. The setter
    ''' writes the text under m_bFormatting, passes the value to the base, and then formats it
    ''' unless it came from typing.
    ''' </summary>
    <Browsable(False), Category("Zallevia")> Public Overrides Property Value() As Object
        Get
            Return txtInner.Text
        End Get
        Set(ByVal Value As Object)
            Dim newTypedValue As Boolean
            If Value Is Nothing Then
                txtInner.Clear()
            Else
                Try
                    m_bFormatting = True
                    InternalControl = Nothing
                    txtInner.Text = Value.ToString
                    InternalControl = txtInner
                Finally
                    m_bFormatting = False
                End Try
            End If
            ' Example: a value typed by the user sets m_bNewTypedValue in TextChanged. It is saved
            ' here, so the FormatValue call below is skipped and the user's text stays as typed.
            newTypedValue = m_bNewTypedValue ' this is a hack to overcome a bug
            ' where m_bnewtypedvalue gets set to false in the property
            ' setter of the MyBase.
            m_bNewTypedValue = False
            MyBase.Value = Value
            ' Formatting runs only for values set by code, and not while a key press is pending.
            If Not Value Is Nothing AndAlso newTypedValue = False AndAlso m_bKeyPressed = False Then
                FormatValue()
            End If
        End Set
    End Property

    ''' <summary>
    ''' When data transfer is on, the DataField must exist in the field collection, or configuration
    ''' throws. For char-type columns other than (MAX), the length limit is taken from the column
    ''' size. Example: nvarchar(50) with SQLFieldSize 50 gives MaxLength 50. A length already set,
    ''' such as 20, is kept because it differs from MAX_LENGTH.
    ''' </summary>
    Private Sub SetMaxLength()
        If Not FormTemplateContext.GE Is Nothing Then
            'this would happen if we are in basic edit mode and are using display only field info
            If Not DisableGeDataTransfer AndAlso (DataField Is Nothing OrElse FormTemplateContext.GE.Fields(DataField) Is Nothing) Then
                Throw New FormComponentException(Me.Name & " has been configured with an invalid DataField [" & Convert.ToString(DataField) & "]. Please set the DisableGEDataTransfer to false or set a DataField property.")
            End If
            ' InStr matches char, varchar, nchar and nvarchar alike.
            If m_bUseMaskedEdit = False AndAlso DisableGeDataTransfer = False AndAlso InStr(1, FormTemplateContext.GE.Fields(DataField).SQLDataType, "char") > 0 Then
                Dim type As String = FormTemplateContext.GE.Fields(DataField).SQLDataType.ToUpper ' its a varchar or nvarchar type
                If String.Compare(type, "NVARCHAR(MAX)", True) = 0 OrElse String.Compare(type, "VARCHAR(MAX)", True) = 0 Then
                    ' do nothing
                Else
                    If Me.txtInner.MaxLength = MAX_LENGTH Then
                        Me.txtInner.MaxLength = FormTemplateContext.GE.Fields(DataField).SQLFieldSize
                    End If

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' The button is usable only when the control is editable and the inner box is enabled. Nothing
    ''' changes when no GE is present.
    ''' </summary>
    Private Sub SetCommandEnabled()
        If Not FormTemplateContext.GE Is Nothing Then
            If Me.Edit And Me.txtInner.Enabled Then
                cmdExt.Enabled = True
            Else
                cmdExt.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Base metadata is applied first. The extension type is then set before the length limit and
    ''' the button's enabled state.
    ''' </summary>
    Protected Overrides Sub SetControlMetaData()
        MyBase.SetControlMetaData()
        SetCommandExtension()
        SetMaxLength()
        SetCommandEnabled()
    End Sub

    ''' <summary>
    ''' Reads the Multiline, TextAlign and ExtendedType template properties. An ExtendedType
    ''' template property takes precedence over the field's own ExtendedType.
    ''' </summary>
    Protected Overrides Sub DoFormComponentConfigRunMode(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        ' Cleared so values loaded after reconfiguration are formatted again.
        m_bKeyPressed = False
        MyBase.DoFormComponentConfigRunMode(FormTemplateContext)
        Dim sAlign As String

        ' get properties set in the Zallevia Record Template
        With FormTemplateContext.Properties
            If Not .GetProperty("Multiline") Is Nothing Then
                MultiLine = CBool(.GetProperty("Multiline"))
            End If

            If Not .GetProperty("TextAlign") Is Nothing Then
                sAlign = .GetProperty("TextAlign").ToString.ToUpper
                ' Accepts 0, 1 or 2 or the names, including both spellings of centre. Any other
                ' text falls back to SetTextAlignByDataType.
                If sAlign = "0" OrElse sAlign = "LEFT" Then
                    TextAlign = HorizontalAlignment.Left
                ElseIf sAlign = "1" OrElse sAlign = "RIGHT" Then
                    TextAlign = HorizontalAlignment.Right
                ElseIf sAlign = "2" OrElse sAlign = "CENTER" OrElse sAlign = "CENTRE" Then
                    TextAlign = HorizontalAlignment.Center
                Else
                    SetTextAlignByDataType()
                End If
            End If

            If Not .GetProperty("ExtendedType") Is Nothing Then
                Me.ExtendedType = ConvertExtendedType.StringToExtendedType(CStr(.GetProperty("ExtendedType")))
            ElseIf Not FormTemplateContext.GE Is Nothing AndAlso FormTemplateContext.GE.Fields.IndexOf(Me.DataField) >= 0 Then
                Me.ExtendedType = ConvertExtendedType.StringToExtendedType(FormTemplateContext.GE.Fields(Me.DataField).ExtendedType)
            End If
        End With
    End Sub

    Public Overrides Sub BoundControlConfig()
        m_bKeyPressed = False
        MyBase.BoundControlConfig()
        SetTextAlignByDataType()
    End Sub

    ''' <summary>
    ''' Empty hook for subclasses to align by data type. It is called from BoundControlConfig and
    ''' for an unrecognised TextAlign value.
    ''' </summary>
    Protected Overridable Sub SetTextAlignByDataType()
    End Sub

    Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.HandleCreated
        ' In design mode, lays the control out once its handle exists so the designer shows the
        ' arranged parts.
        If Me.DesignMode Then
            BoundTextBox_Layout(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' A multi-line box is stretched to the control's height. After the shared layout the button
    ''' sits one pixel right of the text box.
    ''' </summary>
    Private Sub BoundTextBox_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs) Handles MyBase.Layout

        If Me.MultiLine Then
            InternalControl.Height = Me.Height
        End If
        LayoutLabelControls(0, Me, ShowLabel, Label, txtInner, lblNoAccess, Me.ExtendedType, cmdExt)
        cmdExt.Left = txtInner.Right + 1
    End Sub

    ''' <summary>
    ''' Runs on PostConfig and from SetControlMetaData. It maps the template's ExtendedType text,
    ''' including the "FILE FOLDER" spelling and the "CGIREPOSITORYOBJECT" alias. Other names are
    ''' applied only when they convert to something other than Null, so an unknown name keeps the
    ''' current type. An empty string sets Null, which derives the type from the SQL type. A missing
    ''' property changes nothing and skips formatting.
    ''' </summary>
    Private Sub SetCommandExtension() Handles MyBase.PostConfig

        Dim sExt As String = CStr(FormTemplateContext.Properties.GetProperty("ExtendedType"))
        If Not sExt Is Nothing Then
            If sExt.Length > 0 Then
                Select Case UCase(sExt)
                    Case "WEBURL"
                        ExtendedType = ExtendedType.WebUrl
                    Case "EMAIL"
                        ExtendedType = ExtendedType.Email
                    Case "DATETIME"
                        ExtendedType = ExtendedType.DateTime
                    Case "REPOSITORYOBJECT", "CGIREPOSITORYOBJECT"
                        ExtendedType = ExtendedType.RepositoryObject
                    Case "FILE"
                        ExtendedType = ExtendedType.File
                    Case "FILE FOLDER"
                        ExtendedType = ExtendedType.FileFolder
                    Case Else
                        If ConvertExtendedType.StringToExtendedType(sExt) <> ExtendedType.Null Then ExtendedType = ConvertExtendedType.StringToExtendedType(sExt)
                End Select
            Else
                ExtendedType = ExtendedType.Null
            End If
            'Handles common actions
            FormatValue()
        End If
    End Sub

    ''' <summary>
    ''' Runs the action for the current extended type. Every picker writes its result back through
    ''' Value, so the new text is formatted as well.
    ''' </summary>
    Private Sub cmdExt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExt.Click
        Select Case ExtendedType
            Case ExtendedType.WebUrl
                Dim procurl As Process
                Dim webUri As Uri = Nothing
                ' Runs only for a non-empty value that TryGetWebUri accepts as http or https.
                ' Otherwise the error message is shown.
                If Not (Value Is Nothing) AndAlso Len(CStr(Value)) > 0 AndAlso TryGetWebUri(CStr(Value), webUri) Then
                    procurl = New Process
                    Try
                        ' Mono (6.6 on) no longer hands an address to the desktop's opener, so on Unix the
                        ' opener (xdg-open) is started with it.
                        If Environment.OSVersion.Platform = PlatformID.Unix Then
                            procurl.StartInfo.FileName = "xdg-open"
                            procurl.StartInfo.Arguments = webUri.AbsoluteUri
                        Else
                            procurl.StartInfo.FileName = webUri.AbsoluteUri
                        End If
                        procurl.StartInfo.CreateNoWindow = False
                        procurl.Start()
                    Catch ex As Exception
                        ' MsgBox function returns a value, but we ignore it.
                        MsgBox(BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxEmailError"), MsgBoxStyle.Information, BoundControls.BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                    End Try
                Else
                    ' MsgBox function returns a value, but we ignore it.
                    MsgBox(BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxEmailError"), MsgBoxStyle.Information, BoundControls.BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                End If
            Case ExtendedType.Email
                If Not (Value Is Nothing) AndAlso Len(CStr(Value)) > 0 Then
                    'Check if message not sent to Outlook then
                    If Not TryMSOutlook(CStr(Value)) Then
                        Dim procurl As New Process
                        Try
                            procurl.StartInfo.FileName = "mailto:" & CStr(Value)
                            procurl.StartInfo.CreateNoWindow = False
                            procurl.Start()
                        Catch ex As Exception
                            ' MsgBox function returns a value, but we ignore it.
                            MsgBox(BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxEmailError"), MsgBoxStyle.Information, BoundControls.BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                        End Try
                    End If
                Else
                    ' MsgBox function returns a value, but we ignore it.
                    MsgBox(BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxEmailError"), MsgBoxStyle.Information, BoundControls.BoundControlResourceString.ResourceManager.GetString("DataBrowser"))
                End If
            Case ExtendedType.DateTime
                Dim frmSelectDate As New ZalleviaSelectDate
                ' The picker starts at the current date only when the text parses as a date. The
                ' chosen short date string then replaces Value.
                If Not (Value Is Nothing) AndAlso Len(CStr(Value)) > 0 AndAlso IsDate(Value) Then
                    frmSelectDate.TheDate = Date.Parse(CStr(Value))
                End If

                If frmSelectDate.ShowDialog(Me) = DialogResult.OK Then
                    Value = frmSelectDate.ShortDate
                End If
                frmSelectDate.Dispose()
            Case ExtendedType.RepositoryObject
                Dim sID As String
                If Value Is Nothing Then
                    sID = ""
                Else
                    sID = Value.ToString
                End If
                Dim objRepository As New Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository(MyApplication.UserCredentials)
                ' Value changes only when the selection dialog returns True.
                If objRepository.DisplayObjectSelectionDialog(sID) Then
                    Value = sID
                End If
            Case ExtendedType.File
                Dim sFile As String
                ' Value changes only when the dialog returns OK.
                If ShowOpenFileDialog(sFile, "Select File", "All Files (*.*)|*.*", "", "") = DialogResult.OK Then
                    Value = sFile
                End If
            Case ExtendedType.FileFolder
                Dim fb As New FolderBrowserDialog
                fb.Description = BoundControls.BoundControlResourceString.ResourceManager.GetString("TextBoxFolderDialog")
                ' The dialog is owned by the parent form, and the path is written only on OK.
                If fb.ShowDialog(Me.ParentForm) = DialogResult.OK Then
                    Value = fb.SelectedPath
                End If
            Case Else
                'Do Nothing
        End Select
    End Sub

    Private Shared Function TryGetWebUri(ByVal sValue As String, ByRef webUri As Uri) As Boolean
        Dim sText As String = sValue.Trim()
        If Not Uri.TryCreate(sText, UriKind.Absolute, webUri) Then
            If Not Uri.TryCreate(Uri.UriSchemeHttp & Uri.SchemeDelimiter & sText, UriKind.Absolute, webUri) Then
                Return False
            End If
        End If
        Return String.Equals(webUri.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) OrElse _
            String.Equals(webUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub BoundTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
        DoPostal_Leave()
        ' Leaving the control ends the typing state, so code-set values are formatted again.
        m_bKeyPressed = False
    End Sub

    Private Sub txtInner_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtInner.KeyDown
        Select Case e.KeyCode
            Case Keys.Tab
                ' Tab sends focus to the extension button when it is shown and can take focus.
                If cmdExt.CanFocus And cmdExt.Visible Then
                    cmdExt.Focus()
                End If
            Case Else
                ' Any other key marks the text as being typed, which stops the Value setter from
                ' reformatting it.
                m_bKeyPressed = True
        End Select

    End Sub

    Private Sub txtInner_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInner.Leave
        ' Routes the inner box's Leave through OnLeave so formatting also runs when focus leaves
        ' the inner box.
        Me.OnLeave(e)
        m_bKeyPressed = False
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        ' Formats before the base Leave handling, so it sees the formatted text.
        FormatValue()
        MyBase.OnLeave(e)
        m_bKeyPressed = False
    End Sub

    Private Sub txtInner_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInner.LostFocus
        ' Forwards the inner box's LostFocus as this control's own.
        Me.OnLostFocus(e)
        m_bKeyPressed = False
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        ' An exception from SetCommandEnabled is published rather than thrown, and the base
        ' handler runs either way.
        Try
            SetCommandEnabled()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
            MyBase.OnEnabledChanged(e)
        End Try
    End Sub

    Private Sub txtInner_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInner.TextChanged
        ' User edits go straight to MyBase.Value and mark the value as typed (for the postal-code
        ' look-up on leaving), while text written by formatting is skipped.
        If Not m_bFormatting Then
            ' Value reads back txtInner.Text, so the base receives the text as typed.
            MyBase.Value = Value
            m_bNewTypedValue = True
        End If
    End Sub

    Private Sub m_CurrencyTypeField_AfterValueChanged(ByVal sender As ZalleviaDataFieldBase, ByVal e As AfterValueChangedEventArgs) Handles m_CurrencyTypeField.AfterValueChanged
        ' With the format cleared and m_CurrencyTypeField still set, FormatValue looks up the new
        ' currency's format again. Example: a currency id that is zero or not numeric falls back
        ' to the "Currency" format.
        m_sFormatString = ""
        FormatValue()
    End Sub
#End Region

End Class
