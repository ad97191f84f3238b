Option Strict On

Imports System.ComponentModel

''' <summary>
''' This will display a check box control.
''' </summary>
<ToolboxItem(True), System.Drawing.ToolboxBitmap(GetType(ZalleviaCheckBox), "Zallevia.Framework.WindowsControls.ZalleviaCheckBox.bmp")> _
Partial Public Class ZalleviaCheckBox
    Inherits ZalleviaDataFieldControlBase

#Region "Internal Checkbox Properties"
    Public Event CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    <Browsable(True), Category("Zallevia")> _
     Public Property AutoCheck() As Boolean
        Get
            Return chkInternal.AutoCheck
        End Get
        Set(ByVal Value As Boolean)
            chkInternal.AutoCheck = Value
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property CheckState() As System.Windows.Forms.CheckState
        Get
            Return chkInternal.CheckState
        End Get
        Set(ByVal Value As System.Windows.Forms.CheckState)
            chkInternal.CheckState = Value
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property ThreeState() As Boolean
        Get
            Return chkInternal.ThreeState
        End Get
        Set(ByVal Value As Boolean)
            chkInternal.ThreeState = Value
        End Set
    End Property

    <Browsable(True), Category("Zallevia")> _
    Public Property CheckAlign() As System.Drawing.ContentAlignment
        Get
            Return chkInternal.CheckAlign
        End Get
        Set(ByVal Value As System.Drawing.ContentAlignment)
            chkInternal.CheckAlign = Value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors every check change into Value, so the bound value follows user clicks as well as
    ''' code.
    ''' </summary>
    Private Sub chkInternal_CheckedChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles chkInternal.CheckedChanged
        Me.Value = chkInternal.Checked
    End Sub

    ''' <summary>
    ''' Re-raised with the wrapper as sender, so handlers see this control rather than the inner
    ''' check box.
    ''' </summary>
    Private Sub chkInternal_CheckStateChanged(ByVal sender As Object, _
ByVal e As System.EventArgs) Handles chkInternal.CheckStateChanged
        'propagate checked changed in addition to the default notification
        RaiseEvent CheckStateChanged(Me, e)
    End Sub
#End Region


    ''' <summary>
    ''' This control never uses an extended type; assignments are ignored and reads always give
    ''' Null.
    ''' </summary>
    Protected Overrides Property ExtendedType() As ExtendedType
        Get
            Return ExtendedType.Null
        End Get
        Set(ByVal Value As ExtendedType)
        End Set
    End Property

    <System.ComponentModel.DefaultValue(CType(ContentAlignment.MiddleLeft, Integer)), Browsable(True), Category("Zallevia")> _
   Public Overrides Property LabelTextAlign() As System.Drawing.ContentAlignment
        Get
            Return chkInternal.TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            chkInternal.TextAlign = Value
        End Set
    End Property

    <Browsable(False), DefaultValue(False), Category("Zallevia")> _
    Public Overrides Property Value() As Object
        Get
            ' Checked is True for both Checked and Indeterminate, so a three-state box reads
            ' Indeterminate as True.
            Return chkInternal.Checked
        End Get
        Set(ByVal Value As Object)
            ' Assigning Checked raises CheckedChanged, which calls this setter again; the nested
            ' call assigns the same value, so no further event follows.
            Try
                chkInternal.Checked = CType(Value, Boolean)
                MyBase.Value = CType(Value, Boolean)
            Catch ex As InvalidCastException
                ' A value that cannot convert to Boolean leaves the box unchecked and the base
                ' value False instead of throwing.
                chkInternal.Checked = False
                MyBase.Value = False
            Catch
                Throw
            End Try
        End Set
    End Property

    Private Sub BoundCheckBox_Layout(ByVal sender As Object, _
      ByVal e As System.Windows.Forms.LayoutEventArgs) _
      Handles Me.Layout

        'Bug 2872 - Use label text if label is shown, else blank
        If Me.ShowLabel Then
            ' The caption is drawn as the check box's own text, not beside it, so the font
            ' switches here for required fields.
            Me.chkInternal.Text = Me.Label.Text
            If Me.Required Then
                Me.chkInternal.Font = Me.LabelRequiredFont
            Else
                Me.chkInternal.Font = Me.LabelFont
            End If
        Else
            Me.chkInternal.Text = ""
        End If
        chkInternal.Location = New System.Drawing.Point(0, 0)
        ' The control's height always follows the check box, whatever size the designer gave it.
        Me.Height = chkInternal.Height
        'Set the bounds of the Restricted control label to be the same as the CheckBox
        Me.lblNoAccess.SetBounds(InternalControl.Left, InternalControl.Top, InternalControl.Width, InternalControl.Height)

    End Sub

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' chkInternal exists only after InitializeComponent, so this assignment must come after
        ' it.
        InternalControl = chkInternal
    End Sub

    Public Sub New(ByVal DataField As String)
        Me.New()
        Me.DataField = DataField
    End Sub

    Protected Overrides Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        MyBase.DoFormComponentConfig(FormTemplateContext)
        With FormTemplateContext.Properties
            'Bug 4509:"Fieldname" property of Boolean containing formtemplate control is used at runtime - only FieldName shows up in configurable item properties 

            ' First, we set the Datafield value which will indirectly create and populate the control with data when the runtime
            ' configurable FormTemplate is loaded
            If Not .GetProperty("FieldName") Is Nothing AndAlso (Me.DataField Is Nothing OrElse Me.DataField.Length = 0) Then
                ' FieldName fills DataField only when it is still empty, so a field set in code or
                ' the designer wins.
                Me.DataField = CStr(.GetProperty("FieldName"))
            End If

            'set whether the label is shown
            If Not .GetProperty("ShowCaption") Is Nothing Then
                Me.ShowLabel = CBool(.GetProperty("ShowCaption"))
            End If

            'Issue 16898 
            'We need to update the font name of the control as well as the font name of the User Control.
            If Not .GetProperty("FontName") Is Nothing Then
                Me.InternalControl.Font = New Font(CStr(.GetProperty("FontName")), Me.InternalControl.Font.Size)
                Me.Font = New Font(CStr(.GetProperty("FontName")), Me.Font.Size)
            Else
                ' With no FontName configured, both fonts fall back to Tahoma on every
                ' configuration pass, keeping only the current sizes.
                Me.InternalControl.Font = New Font("Tahoma", Me.InternalControl.Font.Size)
                Me.Font = New Font("Tahoma", Me.Font.Size)
            End If


        End With
    End Sub

End Class
