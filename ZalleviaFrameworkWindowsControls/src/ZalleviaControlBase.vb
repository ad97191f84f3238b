Imports System.ComponentModel
Imports System.Windows.Forms
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports System.Drawing


''' <summary>
''' This is the base for the data-bound controls. It forwards the inner control's events with
''' itself as sender, registers itself with its IDataControl, and provides field and entity
''' help.
''' </summary>
<ToolboxItem(False)> _
Public Class ZalleviaControlBase
    Inherits System.Windows.Forms.UserControl
    Implements IZalleviaControlBase

    '###############################################################################################
#Region " Private Variables "
    Protected m_iDataControl As IDataControl = Nothing
    Protected m_oFormTemplateContext As ZalleviaFormTemplateContext = Nothing
    Protected m_oZalleviaApplication As Zallevia.Framework.Application.ZalleviaApplication = Nothing
    Protected WithEvents m_oInternalControl As Control = Nothing
    ''' <summary>
    ''' When True, a missing GE no longer fails configuration, and ConfigHelp leaves field help
    ''' unset.
    ''' </summary>
    Private m_bDisableGeDataTransfer As Boolean = False
#End Region
    '###############################################################################################
#Region " Protected Properties & Methods "
    ''' <summary>
    ''' This is shared, so one design-time credential applies to every instance.
    ''' </summary>
    Protected Shared Property DesignTimeUserCredential() As UserCredentials


        Get
            Return m_DesignTimeUserCredential
        End Get
        Set(ByVal value As UserCredentials)
            m_DesignTimeUserCredential = value
        End Set
    End Property

    Private Shared m_DesignTimeUserCredential As UserCredentials

    '-------------------------------------------------------------------------------
    ' Name: InternalControl
    ' Type: Control
    ' Gets or sets the inner Windows Forms Control that is the primary control
    ' that is used to display data in a Form.  It is the Windows Forms Control that is
    ' transferred to and from the GE.  Any Windows Forms Control properties and bahavior
    ' needed from any given Windows Forms Control in the ObreZo Assembly 
    ' should be encapsulated by Zallevia.Framework.WindowsControls.ZalleviaControlBase
    ' commonly as as property called "Control" and that property should access the
    ' InternalControl property value.
    '-------------------------------------------------------------------------------

    <Browsable(False)> _
    Protected Overridable Property InternalControl() As Control
        Get
            Return m_oInternalControl
        End Get
        Set(ByVal Value As Control)
            m_oInternalControl = Value
        End Set
    End Property

    '###############################################################################################

#Region "Events"
    ' Events support for KeyDown, KeyPress, KeyUp, 
    ' MouseDown,  MouseEnter, MouseHover, MouseLeave, MouseMove
    ' MouseUp, MouseWheel, TextChanged, Validated, Validating


    Public Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Implements IZalleviaControlBase.KeyDown
    Public Event KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Implements IZalleviaControlBase.KeyPress
    Public Event KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Implements IZalleviaControlBase.KeyUp
    Public Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IZalleviaControlBase.MouseDown
    Public Event MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Implements IZalleviaControlBase.MouseEnter
    Public Event MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Implements IZalleviaControlBase.MouseHover
    Public Event MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Implements IZalleviaControlBase.MouseLeave
    Public Event MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IZalleviaControlBase.MouseMove

    'Control specific and duplicate events
    Public Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Shadows hides the UserControl's own Validated and Validating events. Subscribers through
    ''' this type get the inner control's validation, and e.Cancel reaches it through the shared
    ''' args.
    ''' </summary>
    Public Shadows Event Validated(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IZalleviaControlBase.VisibleChanged


    Public Event Click(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.Click
    Public Event DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.DoubleClick
    Public Event GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.GotFocus
    Public Event LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Implements IFormComponent.LostFocus
    ''' <summary>
    ''' ValueChanged is raised only through RaiseValueChanged, which subclasses must call
    ''' themselves.
    ''' </summary>
    Public Event ValueChanged As IFormComponent.ValueChangedEventHandler

    ''' <summary>
    ''' Raises the ValueChanged event.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="OldValue">The old value.</param>
    ''' <param name="NewValue">The new value.</param>
    ''' <remarks>Subclasses should call this method to raise the event.</remarks>
    Public Sub RaiseValueChanged(ByVal sender As Object, ByVal OldValue As Object, ByVal NewValue As Object)
        RaiseEvent ValueChanged(sender, OldValue, NewValue)
    End Sub


#End Region


    ''' <summary>
    ''' Each handler re-raises the inner control's event with Me as sender, so subscribers see
    ''' this control and not InternalControl.
    ''' </summary>
    Private Sub InnerControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.Click
        RaiseEvent Click(Me, e)
    End Sub

    Private Sub InnerControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

#Region "Events"
    ' Events support for KeyDown, KeyPress, KeyUp, 

    Private Sub InnerControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_oInternalControl.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub

    Private Sub InnerControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles m_oInternalControl.KeyPress
        RaiseEvent KeyPress(Me, e)
    End Sub

    Private Sub InnerControl_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_oInternalControl.KeyUp
        RaiseEvent KeyUp(Me, e)
    End Sub


    ' MouseDown,  MouseEnter, MouseHover, MouseLeave, MouseMove
    Private Sub InnerControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_oInternalControl.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub

    Private Sub InnerControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.MouseEnter
        RaiseEvent MouseEnter(Me, e)
    End Sub

    Private Sub InnerControl_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.MouseHover
        RaiseEvent MouseHover(Me, e)
    End Sub

    Private Sub InnerControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.MouseLeave
        RaiseEvent MouseLeave(Me, e)
    End Sub

    Private Sub InnerControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_oInternalControl.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub


    ' MouseUp, MouseWheel
    Private Sub m_oInternalControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_oInternalControl.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub
    Private Sub m_oInternalControl_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_oInternalControl.MouseWheel
        RaiseEvent MouseWheel(Me, e)
    End Sub

    ' TextChanged, Validated, Validating, VisibleChanged
    Private Sub m_oInternalControl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.TextChanged
        If Not (m_oFormTemplateContext Is Nothing) AndAlso Not (m_oFormTemplateContext.Properties Is Nothing) _
            AndAlso Not (m_oFormTemplateContext.GE Is Nothing) Then
            Dim oProp As Object = m_oFormTemplateContext.Properties.GetProperty("FieldName")
            If Not (oProp Is Nothing) Then
                m_oFormTemplateContext.GE.GetValue(oProp.ToString)
            End If
        End If
        ' These events are raised whether or not a form context is present.
        RaiseEvent TextChanged(Me, e)
        RaiseEvent ZalleviaControlBaseTextChanged(Me, e)
    End Sub

    Private Sub m_oInternalControl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.Validated
        RaiseEvent Validated(Me, e)
    End Sub

    Private Sub m_oInternalControl_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles m_oInternalControl.Validating
        RaiseEvent Validating(Me, e)
    End Sub

    Private Sub InnerControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.VisibleChanged
        RaiseEvent VisibleChanged(Me, e)
    End Sub

    ' Special Support for IFormComponent

    Private Sub m_oInternalControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.LostFocus
        RaiseEvent LostFocus(Me, e)
    End Sub


    Private Sub m_oInternalControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oInternalControl.GotFocus
        RaiseEvent GotFocus(Me, e)
    End Sub


#End Region

#End Region
    '###############################################################################################
#Region " Public Properties & Methods "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The data control is discovered only at design time. At run time, DataControl must be
    ''' assigned.
    ''' </summary>
    Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        If Me.DesignMode Then
            Debug.WriteLine("BoundControl_HandleCreated: " & Me.Name)
            DiscoverDataControl.SetDC(Me)
        End If
    End Sub

    ''' <summary>
    ''' The six members take values 0 to 5, the same count as the images loaded into imgControl.
    ''' </summary>
    Protected Enum ControlImages As Integer
        [Date]
        Email
        File
        Folder
        Repository
        Web

    End Enum


#End Region
    '###############################################################################################
#Region " IFormComponent Implementation "
    ' Methods for IFormComponent
    <Category("Zallevia"), _
            Browsable(True)> _
    Public Property DisableGeDataTransfer() As Boolean
        Get
            Return m_bDisableGeDataTransfer
        End Get
        Set(ByVal Value As Boolean)
            m_bDisableGeDataTransfer = Value

        End Set
    End Property

    ''' <summary>
    ''' Uses the DataControl as the source of the object otherwise uses the default zallevia application object
    ''' </summary>
    ''' <value>Zallevia Application object</value>
    ''' <remarks>Can be used to get a reference for the Zallevia Application object</remarks>
    Protected ReadOnly Property MyApplication() As ZalleviaApplication
        Get
            ' Without a DataControl, the application is built once from UserCredential and
            ' cached. If no credential exists yet, Nothing is returned and no application is
            ' cached, so the next call tries again.
            If DataControl Is Nothing Then           'at design
                If m_oZalleviaApplication Is Nothing Then  'one time set when this class is constructed
                    If UserCredential Is Nothing Then
                        Return Nothing
                    End If
                    m_oZalleviaApplication = New ZalleviaApplication(Me.UserCredential)
                End If
                Return m_oZalleviaApplication
            Else                                'run time
                Return DataControl.MyApplication
            End If
        End Get
    End Property

    Private m_uUserCredential As UserCredentials
    Protected ReadOnly Property UserCredential() As UserCredentials
        Get
            ' A credential given through SetUserCredential takes precedence over the
            ' DataControl and the GE.
            If m_uUserCredential IsNot Nothing Then
                Return m_uUserCredential
            End If
            If Me.DataControl Is Nothing Then           'at design
                If FormTemplateContext.GE Is Nothing Then
                    Return Nothing
                End If
                Return FormTemplateContext.GE.UserCredentials
            Else                                'run time
                Return Me.DataControl.UserCredential
            End If
        End Get
    End Property

    ''' <summary>
    ''' This function sets Application object which should be used when Databind serives are not used in control e.g. consumerinfocontrol.
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Public Sub SetUserCredential(ByVal Value As UserCredentials)
        ' This replaces the application immediately. A later DataControl assignment overwrites
        ' m_oZalleviaApplication, while m_uUserCredential keeps this value.
        Me.m_oZalleviaApplication = New ZalleviaApplication(Value)
        m_uUserCredential = Value
    End Sub

    <Category("Zallevia"), _
      Browsable(True)> _
    Public Property DataControl() As IDataControl Implements IZalleviaControlBase.DataControl
        Get
            Return m_iDataControl
        End Get
        Set(ByVal Value As IDataControl)
            ' If both the old and new values are Nothing, there is nothing to add or remove.
            If Value Is Nothing AndAlso m_iDataControl Is Nothing Then
                'no effective change, return now
                Exit Property
            End If

            If Not m_iDataControl Is Nothing Then
                If Value Is Nothing Then
                    'remove from list of bound controls
                    m_iDataControl.BoundControls.Remove(Me)
                Else
                    If Not CType(m_iDataControl, Control).GetHashCode = CType(Value, Control).GetHashCode Then
                        m_iDataControl.BoundControls.Remove(Me)
                    End If
                End If
            End If
            If Not Value Is Nothing Then
                Value.BoundControls.Add(Me)             'add us to the current data control
                ' A new data control overwrites the application and form context. Setting
                ' DataControl to Nothing keeps both from before.
                m_oZalleviaApplication = Value.MyApplication
                m_oFormTemplateContext = Value.FormTemplateContext
            End If
            ' The field is assigned last so that the removal above still sees the previous
            ' data control.
            m_iDataControl = Value
        End Set
    End Property

    ''' <summary>
    ''' This default does nothing and leaves Cancel unchanged.
    ''' </summary>
    Public Overridable Sub TransferDataToObject(ByRef Cancel As Boolean) Implements IFormComponent.TransferDataToObject

    End Sub

    Private m_bEnabledChanging As Boolean
    Private m_bFormEnabled As Boolean = True

    ''' <summary>
    ''' Mono repaints a control through Refresh when it, or its form, is enabled or disabled; a modal dialog disables
    ''' its owner form, and the data control then refreshes its bound controls. True for such a repaint, which must
    ''' not reload the data: a component's own dialog reads its selection only after the dialog closes.
    ''' </summary>
    Protected Function EnablingRepaint() As Boolean
        If m_bEnabledChanging Then Return True
        Dim oForm As Form = FindForm()
        Dim bFormEnabled As Boolean = oForm Is Nothing OrElse oForm.Enabled
        If bFormEnabled = m_bFormEnabled Then Return False
        m_bFormEnabled = bFormEnabled
        Return True
    End Function

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        m_bEnabledChanging = True
        Try
            MyBase.OnEnabledChanged(e)
        Finally
            m_bEnabledChanging = False
        End Try
    End Sub

    ''' <summary>
    ''' This returns the wrapper itself, not InternalControl.
    ''' </summary>
    Public ReadOnly Property Control() As Control Implements IFormComponent.Control
        Get
            Return Me
        End Get
    End Property

    Public Overridable Sub BoundControlConfig() Implements IZalleviaControlBase.BoundControlConfig

    End Sub

    ''' <summary>
    ''' Both messages name this control and tell the caller to disable GE transfer or supply the
    ''' missing object.
    ''' </summary>
    Protected Sub RequiredGECheck(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        If FormTemplateContext Is Nothing Then
            Throw New ZalleviaFormTemplateContextIsNull(Name & " is required to have a FormTemplateContext, but it does not. Please disable the transfer to GE or provide a FormTemplateContext.")
        End If
        If FormTemplateContext.GE Is Nothing Then
            Throw New ZalleviaFormTemplateContextGenericEntityIsNull(Name & " is required to have a FormTemplateContext GE, but it does not. Please disable the transfer to GE or provide a FormTemplateContext with a valid GE.")
        End If
    End Sub

    Protected Sub RequiredPropertiesCheck(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        If FormTemplateContext Is Nothing Then
            Throw New ZalleviaFormTemplateContextIsNull("")
        End If
        If FormTemplateContext.Properties Is Nothing Then
            Throw New ZalleviaFormTemplateContextPropertiesIsNull("")
        End If
    End Sub

    Private Sub FormComponentConfigRequireObjectsCheck(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        If FormTemplateContext Is Nothing Then
            Throw New ZalleviaFormTemplateContextIsNull("")
        End If
        ' The GE is required only while transfer to the GE is enabled. Properties are always
        ' required.
        If DisableGeDataTransfer = False AndAlso FormTemplateContext.GE Is Nothing Then
            Throw New ZalleviaFormTemplateContextGenericEntityIsNull("")
        End If
        If FormTemplateContext.Properties Is Nothing Then
            Throw New ZalleviaFormTemplateContextPropertiesIsNull("")
        End If
    End Sub

    Protected Overridable Sub DoFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)

    End Sub

    Protected Sub FormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        ' m_oFormTemplateContext keeps a persistent copy of FormTemplateContext for later use
        If m_oFormTemplateContext IsNot Nothing AndAlso FormTemplateContext Is Nothing Then
            FormTemplateContext = m_oFormTemplateContext
        Else
            m_oFormTemplateContext = FormTemplateContext
        End If

        ' The order matters: required objects are checked first, then the subclass hook runs,
        ' and BoundControlConfig runs last. A failed check throws before any subclass
        ' configuration runs.
        FormComponentConfigRequireObjectsCheck(FormTemplateContext)
        DoFormComponentConfig(FormTemplateContext)
        BoundControlConfig()
    End Sub

    Private Sub IFormComponent_FormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext) Implements IFormComponent.FormComponentConfig
        Me.FormComponentConfig(FormTemplateContext)
    End Sub

    ReadOnly Property FormTemplateContext() As ZalleviaFormTemplateContext Implements IFormComponent.FormTemplateContext
        Get
            ' With no stored context and no DataControl, each call returns a new empty
            ' context. Anything set on it is not kept.
            If Not m_oFormTemplateContext Is Nothing Then
                Return m_oFormTemplateContext
            ElseIf DataControl Is Nothing Then
                Return New ZalleviaFormTemplateContext
            Else
                Return DataControl.FormTemplateContext
            End If
        End Get
    End Property

    ''' <summary>
    ''' The interface's Hide and Show reach these overridable hooks, so subclasses can change
    ''' what showing and hiding do.
    ''' </summary>
    Protected Overridable Sub FormComponentHide()
        Me.Hide()
    End Sub

    Private Sub IFormComponent_Hide() Implements IFormComponent.Hide
        FormComponentHide()
    End Sub

    Public Overrides Sub Refresh() Implements IFormComponent.Refresh
        MyBase.Refresh()
    End Sub

    Protected Overridable Sub FormComponentShow()
        Me.Show()
    End Sub

    Private Sub IFormComponent_Show() Implements IFormComponent.Show
        FormComponentShow()
    End Sub

    ''' <summary>
    ''' Refresh, when requested, runs before the control is shown.
    ''' </summary>
    Protected Overridable Sub FormComponentShow(ByVal Refresh As Boolean)
        If Refresh Then Me.Refresh()
        Me.Show()
    End Sub

    Private Sub IFormComponent_Show(ByVal Refresh As Boolean) Implements IFormComponent.Show
        FormComponentShow(Refresh)
    End Sub

    Public Overridable Sub ClearData() Implements IZalleviaControlBase.ClearData
    End Sub

#End Region
#Region "Shared Methods"
    ''' <summary>
    ''' Values are compared in this order: same reference, then Object.Equals, then string form.
    ''' For example, 5 and "5" fail Equals but match as strings. With Trim and IgnoreCase, "
    ''' Abc" matches "abc". ToLower uses the current culture.
    ''' </summary>
    Protected Shared Function AreValuesEqual( _
          ByVal ValueOne As Object, _
          ByVal ValueTwo As Object, _
          ByVal IgnoreCase As Boolean, _
          ByVal Trim As Boolean _
          ) As Boolean
        ' First, check to see if we have the same instance
        ' (could be the same object or both could be null)
        If Object.ReferenceEquals(ValueOne, ValueTwo) Then
            Return True
        Else
            ' Test to see if ValueOne is null or not
            ' (if it is null and ValueTwo is not, ValueOne cannot equal
            ' Value Two)
            If ValueOne Is Nothing Then
                Return False
            Else
                ' Call Object.Equals to test the two values
                ' (ValueOne is not null, so there shouldn't be any problem calling
                ' a member on it)
                If ValueOne.Equals(ValueTwo) Then
                    Return True
                Else
                    ' Final test - compare as strings (string comparisons are
                    ' the primary reason for this function in the first place)
                    ' Convert for more predictable results if one is a string and
                    ' one is null
                    Dim strOne As String = Convert.ToString(ValueOne)
                    Dim strTwo As String = Convert.ToString(ValueTwo)
                    If Trim Then
                        strOne = strOne.Trim()
                        strTwo = strTwo.Trim()
                    End If
                    If IgnoreCase Then
                        strOne = strOne.ToLower()
                        strTwo = strTwo.ToLower()
                    End If
                    Return strOne.Equals(strTwo)
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' This opens a new Outlook mail with the given recipient for the user to edit and send;
    ''' nothing is sent here. Any failure, such as Outlook not being available, returns False
    ''' instead of throwing.
    ''' </summary>
    Protected Shared Function TryMSOutlook(ByVal sAddr As String) As Boolean
        Try
            Dim oApp As New Microsoft.Office.Interop.Outlook.ApplicationClass
            Dim oMsg As Microsoft.Office.Interop.Outlook.MailItem = CType(oApp.CreateItem _
                (Microsoft.Office.Interop.Outlook.OlItemType.olMailItem), _
                Microsoft.Office.Interop.Outlook.MailItem)

            oMsg.Recipients.Add(sAddr)
            oMsg.Display()
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

#End Region

#Region "IZalleviaControlBase"

    ''' <summary>
    ''' Fired when a control's text has been changed
    ''' </summary>
    ''' <param name="sender">Object that fires the event</param>
    ''' <param name="e">Standard EventsArgs for a windows event</param>
    ''' <remarks></remarks>
    Private Event ZalleviaControlBaseTextChanged(ByVal sender As Object, ByVal e As EventArgs) Implements IZalleviaControlBase.TextChanged

#End Region


    '###############################################################################################
#Region " Private Variables "

    Private m_CurrencyTypeCache As CurrencyTypeCache

#End Region

#Region " Protected Properties & Methods "

    ''' <summary>
    ''' ZalleviaApplication Object
    ''' </summary>
    ''' <value>ZalleviaApplication</value>
    ''' <remarks>ZalleviaApplication object</remarks>
    Protected Overridable ReadOnly Property ZalleviaApplication() As ZalleviaApplication
        Get
            ' This is built lazily from the GE's credentials, and only when a context with a
            ' GE exists; otherwise it stays Nothing. Unlike MyApplication, it never consults
            ' the DataControl.
            If (m_oZalleviaApplication Is Nothing) AndAlso (Not m_oFormTemplateContext Is Nothing) AndAlso _
               (Not m_oFormTemplateContext.GE Is Nothing) Then
                m_oZalleviaApplication = New ZalleviaApplication(m_oFormTemplateContext.GE.UserCredentials)
            End If

            Return m_oZalleviaApplication
        End Get
    End Property
    ''' <summary>
    ''' CurrencyTypeCache Object
    ''' </summary>
    ''' <value>CurrencyTypeCache</value>
    ''' <remarks>Gets the current CurrencyTypeCache object</remarks>
    Protected Overridable ReadOnly Property CurrencyTypeCache() As CurrencyTypeCache
        Get
            ' The cache is created once, from whatever ZalleviaApplication returns on first
            ' access, and is not rebuilt if the application changes later.
            If m_CurrencyTypeCache Is Nothing Then
                'Set the CurrencyTypeCahce for the control
                m_CurrencyTypeCache = New CurrencyTypeCache(ZalleviaApplication)
            End If
            Return m_CurrencyTypeCache
        End Get
    End Property

#End Region

#Region " Code for providing Help for this control and the underlying GE"
    ''' <summary>
    ''' Text to show as help for this control. subclasses can set this to show.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property FieldHelp() As FieldHelp
        Get
            Return m_oFieldHelp
        End Get
    End Property

    Private m_oFieldHelp As FieldHelp

    ''' <summary>
    ''' Provides the desired text for showing as the help dialog Title
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected Overridable ReadOnly Property HelpTitle() As String
        Get
            Return "Zallevia Help"
        End Get
    End Property

    ''' <summary>
    ''' Indicates if the help dialog should show the full help link for the entity
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected Overridable ReadOnly Property ShowDisplayHelpHyperlink() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Provides access to the help text used by the respective controls
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected Overridable Property HelpText() As String


        Get
            Return m_sHelpText
        End Get
        Set(ByVal Value As String)
            m_sHelpText = Value
        End Set
    End Property


    Dim m_sHelpText As String

    ''' <summary>
    ''' Provides access to the display name used by the respective controls
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected Overridable Property DisplayName() As String
        Get
            Return m_sDisplayName
        End Get
        Set(ByVal Value As String)
            m_sDisplayName = Value
        End Set
    End Property


    Dim m_sDisplayName As String

    Dim m_oObjRep As Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository
    Public ReadOnly Property ObjectRepository() As Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository
        Get
            ' The repository is created once. ZalleviaApplication must already be non-Nothing
            ' at first access.
            If m_oObjRep Is Nothing Then
                m_oObjRep = New Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository(ZalleviaApplication.UserCredentials)
            End If
            Return m_oObjRep
        End Get
    End Property

    ''' <summary>
    ''' Displays the field level help box in the appropriate location
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub DisplayControlHelp()
        Try
            Dim pt As Point
            ' Location is relative to this control, so PointToScreen gives the inner control's
            ' screen position. If InternalControl or m_oFieldHelp is Nothing, the exception
            ' goes to the outer Catch and is published.
            pt = PointToScreen(InternalControl.Location)

            ' For example, with a working area 1000 high the limit is 950. A control at screen
            ' Y 900 with Height 60 gives 960, so the help box is placed above at 900 minus the
            ' help height. Otherwise it is placed at 960, just below the control. Only the
            ' primary screen's working-area height is compared.
            If (pt.Y + Me.Height) > Screen.PrimaryScreen.WorkingArea.Height - 50 Then
                'The form is pretty much getting to the bottom
                'so, lets show the field level help above the control itself
                pt.Y = pt.Y - m_oFieldHelp.Height
            Else
                pt.Y = pt.Y + Me.Height
            End If

            'Call the helper function to setup all the help 
            '(help, display and other flags)


            m_oFieldHelp.lblTitle.Text = HelpTitle
            ' If setting the text or link fails, the box still shows, and the error message
            ' goes into HelpText.
            Try
                m_oFieldHelp.txtDisplay.Text = HelpText
                m_oFieldHelp.lnkFullHelp.Visible = ShowDisplayHelpHyperlink
            Catch ex As Exception
                m_oFieldHelp.txtDisplay.Text = HelpText
                m_oFieldHelp.HelpText = "There was a problem displaying the field level help text for " & _
                                         "this field:" & ControlChars.NewLine & ex.Message

            End Try

            m_oFieldHelp.Location = pt
            ' Reset runs before ShowDialog. ShowDialog blocks until the box closes, so
            ' FullHelpClicked is read only after the user has finished with it.
            m_oFieldHelp.Reset()
            m_oFieldHelp.ShowDialog()

            If m_oFieldHelp.FullHelpClicked Then
                DisplayEntityHelp()
            Else
                Try
                    ' Focus returns to the inner control after the help closes. A failure to
                    ' focus is ignored.
                    InternalControl.Focus()
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub ZalleviaControlBase_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only Shift+F1 opens field help, and only after ConfigHelp has assigned m_oFieldHelp.
        If e.KeyCode = Keys.F1 AndAlso e.Shift Then
            'Display the appropriate help
            If Not Me.FieldHelp Is Nothing Then
                DisplayControlHelp()
            End If
        End If
    End Sub


    'The event delegate for BeforeDisplayEntityHelp
    Public Event BeforeDisplayEntityHelp(ByRef Cancel As Boolean)

    'The event delegate for AfterDisplayEntityHelp
    Public Event AfterDisplayEntityHelp()


    ''' <summary>
    ''' Returns the help object to be used to displayEntityHelp
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property HelpObject() As String
        Get
            Try
                Dim sObject As String
                sObject = GetEntitySpecificHelpObject()
                ' A Nothing, empty or whitespace-only entity help object falls back to the
                ' default object.
                If sObject Is Nothing OrElse sObject.Trim.Length = 0 Then
                    sObject = GetDefaultHelpObject()
                End If
                Return sObject
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the help topic URL to be used to displayEntityHelp
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property HelpURL() As String
        Get
            Try
                Return GetEntitySpecificHelpTopicURL()
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Displays the help for the current entity
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub DisplayEntityHelp()
        Try
            Dim sObject As String = Nothing
            Dim sTopic As String = HelpURL
            Dim bCancel As Boolean = False

            ' Handlers can set Cancel to True to skip the help. When it is not cancelled,
            ' AfterDisplayEntityHelp is raised even if no help object was found.
            RaiseEvent BeforeDisplayEntityHelp(bCancel)
            If Not bCancel Then
                sObject = ObjectRepository.RetrieveObjectByName(HelpObject)

                If Not sObject Is Nothing AndAlso sObject.Trim.Length > 0 Then
                    ' With a non-empty topic the help opens at that topic; otherwise it opens
                    ' at the object's default page.
                    If sTopic IsNot Nothing AndAlso sTopic.Trim.Length > 0 Then
                        Help.ShowHelp(ParentForm, sObject, sTopic)
                    Else
                        Help.ShowHelp(ParentForm, sObject)
                    End If
                End If

                RaiseEvent AfterDisplayEntityHelp()
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Public Overridable Function GetEntitySpecificHelpTopicURL() As String
        ' This needs m_oFormTemplateContext and its GE to be set. Exceptions are published and
        ' turned into Nothing by HelpURL.
        Return ZalleviaApplication.Entity(m_oFormTemplateContext.GE.EntityName).EntityMetaData.HelpUrl
    End Function

    Public Overridable Function GetEntitySpecificHelpObject() As String
        Return ZalleviaApplication.Entity(m_oFormTemplateContext.GE.EntityName).EntityMetaData.HelpObject
    End Function

    Public Overridable Function GetDefaultHelpObject() As String
        Return "Zallevia Shell.Zallevia Help"
    End Function


    ''' <summary>
    ''' Configures the control to handle a help request
    ''' </summary>
    ''' <param name="FTC"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub ConfigHelp(ByVal FTC As ZalleviaFormTemplateContext)
        If Not DisableGeDataTransfer AndAlso Not FTC Is Nothing Then
            ' A single shared FieldHelp instance serves every control, so title, text, link
            ' visibility and location are all set again on each display. This only happens
            ' when transfer to the GE is enabled and a context is given. The help text reads
            ' FTC.GE, so the GE must be set here.
            m_oFieldHelp = Zallevia.Framework.WindowsControls.FieldHelp.SharedInstance
            ' The entity's culture-specific display name is built into the default field help
            ' text.
            m_sHelpText = ("No specific help is available for this field. Click on the link below to open the help topic for '" & FTC.GE.EntityDisplayNameWCulture & "'.")
        End If
    End Sub

#End Region


End Class
