' Presents a comma-separated list of choices as radio buttons inside a group box and reports which
' one is chosen. Setting Options rebuilds the buttons, checks the first one, and lays them out in
' a row or a column depending on Style. Each newly checked button stores its name as the selection
' and raises OptionSelected, and SelectedOption reads that cached name or checks a button by name.
' FormComponentConfig supplies the template context that the Text and Options setters use to
' localize labels, and it sets Style, Text and Options in that order. The remaining members
' forward show, hide, refresh, focus and click calls for the form-component interface.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Collections.Generic

Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic

''' <summary>
''' Allows a collection of options to be presented similar to a radio button group.
''' </summary>
Public Class GroupedOptions
    Inherits System.Windows.Forms.GroupBox
    Implements IFormComponent

#Region " Class Level Variables "

    ''' <summary>
    ''' Holds the last selection name. Nothing means not yet known, and an empty string means the
    ''' setter cleared it. It can hold a value that matches no button, because the setter stores the
    ''' value before searching for it.
    ''' </summary>
    Private m_sSelectedOption As String
    Private m_oStyle As LayoutStyle = LayoutStyle.Horizontal
    ''' <summary>
    ''' Holds the buttons in the order their options appear in the list, and positioning walks them
    ''' in this order.
    ''' </summary>
    Private m_Options As New List(Of RadioButton)
    ''' <summary>
    ''' Holds the Options string as last stored, with Nothing turned into an empty string.
    ''' </summary>
    Private m_sOptions As String

    ''' <summary>
    ''' Set by FormComponentConfig. While it is Nothing, the Text and Options setters skip
    ''' localization.
    ''' </summary>
    Private m_oFormTemplateContext As ZalleviaFormTemplateContext

#End Region

    Public Delegate Sub OptionSelectedHandler(ByVal Sender As Object, ByVal e As OptionSelectedEventArgs)
    ''' <summary>
    ''' Raised when a button becomes checked, including the first button that is checked
    ''' automatically each time Options rebuilds the list.
    ''' </summary>
    Public Event OptionSelected As OptionSelectedHandler

    ''' <summary>
    ''' Carries the selected option's name, or an empty string when the sender was not a radio
    ''' button.
    ''' </summary>
    Public Class OptionSelectedEventArgs
        Inherits EventArgs

        Private m_sSelectedOption As String

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal SelectedOption As String)
            Me.SelectedOption = SelectedOption
        End Sub

        Public Property SelectedOption() As String
            Get
                Return m_sSelectedOption
            End Get
            Set(ByVal Value As String)
                ' Nothing becomes an empty string, so handlers never see Nothing.
                If Value Is Nothing Then Value = String.Empty
                m_sSelectedOption = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Gets or sets the value for the Text property.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = String.Empty
            End If

            ' Localization needs the whole chain of context, GE and credentials. If any link is
            ' missing, the text is shown as given.
            If Me.FormTemplateContext IsNot Nothing AndAlso Me.FormTemplateContext.GE IsNot Nothing AndAlso Me.FormTemplateContext.GE.UserCredentials IsNot Nothing Then
                Try
                    'support localized text
                    Dim sLocalText As String = CultureUtility.GetCultureLocal(value, Me.FormTemplateContext.GE.UserCredentials.CultureID, Me.FormTemplateContext.GE.UserCredentials)
                    ' A Nothing lookup result keeps the original text, and an exception is
                    ' published and also leaves the original text.
                    If sLocalText IsNot Nothing Then
                        value = sLocalText
                    End If
                Catch ex As Exception
                    Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
                End Try
            End If
            MyBase.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a comma-delimited list of options
    ''' </summary>
    ''' <remarks>Required property</remarks>
    <Browsable(True)> _
    Public Property Options() As String
        Get
            Return m_sOptions
        End Get
        Set(ByVal Value As String)
            ' Layout stays suspended while buttons are removed and added, and every exit path
            ' below resumes it.
            Me.SuspendLayout()

            If Value = Nothing Then Value = String.Empty
            ' An unchanged list returns early, so the existing buttons and the current selection
            ' are kept.
            If Zallevia.Framework.Application.Equality.Equals(Value, m_sOptions, True, True, False) Then
                Me.ResumeLayout(False)
                Exit Property
            End If
            m_sOptions = Value

            'get the cultureID - used by GetCultureLocal to get the correct localization text
            Dim oUserCredential As UserCredentials = Nothing
            Dim lCultureID As Long = -1
            ' With no context, the culture ID stays -1 and the credentials stay Nothing, and the
            ' loop below skips localization anyway.
            If Me.FormTemplateContext IsNot Nothing Then
                oUserCredential = Me.FormTemplateContext.GE.UserCredentials
                lCultureID = Me.FormTemplateContext.GE.UserCredentials.CultureID
            End If

            Me.Controls.Clear()
            ' The previous list's buttons are disposed, freeing their handles and handlers.
            For Each RadioButton As RadioButton In m_Options
                RadioButton.Dispose()
            Next
            m_Options.Clear()
            ' The cached selection belonged to the old buttons.
            m_sSelectedOption = Nothing
            ' In Visual Basic an empty string equals Nothing, so an empty list leaves the box
            ' with no buttons and no selection.
            If m_sOptions = Nothing Then
                Me.ResumeLayout(True)
                Exit Property
            End If
            ' Split does no trimming, so "Red, Blue" yields the names "Red" and " Blue" with its
            ' leading space, and a repeated option gives two buttons with the same Name.
            For Each sOption As String In m_sOptions.Split(","c)
                Dim RadioButton As New RadioButton()
                ' Name keeps the raw option so SelectedOption can find the button and events can
                ' report it, even when the shown text is localized.
                RadioButton.Name = sOption

                RadioButton.Padding = New Padding(0, 0, 2, 0)
                RadioButton.AutoSize = True
                RadioButton.AutoEllipsis = True

                If Me.FormTemplateContext IsNot Nothing Then
                    'need to add this to support string localization.
                    RadioButton.Text = CultureUtility.GetCultureLocal(sOption, lCultureID, oUserCredential)
                    ' An empty or Nothing localized text falls back to the raw option.
                    If RadioButton.Text = Nothing Then
                        RadioButton.Text = sOption
                    End If
                Else
                    RadioButton.Text = sOption
                End If

                ' CheckedChanged also fires on the button losing its check; the handler ignores that
                ' side of a switch.
                AddHandler RadioButton.CheckedChanged, AddressOf HandleRadioChecked
                m_Options.Add(RadioButton)
            Next
            ' The buttons become siblings in one container, so checking one of them unchecks the
            ' others.
            Me.Controls.AddRange(m_Options.ToArray())

            ' Checking the first button fires HandleRadioChecked, which stores its name as the
            ' selection and raises OptionSelected before this setter returns.
            If m_Options.Count > 0 Then m_Options(0).Checked = True
            Me.ResumeLayout(True)

            Me.PositionRadioButtons()
        End Set
    End Property

    ''' <summary>
    ''' Returns the first checked button in list order, or Nothing when none is checked or the list
    ''' is empty.
    ''' </summary>
    Private Function GetSelectedOption() As RadioButton
        For Each RadioButton As RadioButton In m_Options
            If RadioButton.Checked Then Return RadioButton
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the currently selected option
    ''' </summary>
    ''' <value>Gets, Sets</value>
    <Browsable(False)> _
    Public Property SelectedOption() As String
        Get
            ' Filled only while still Nothing, and only from a checked button, so with no
            ' options it stays Nothing. A value stored by the setter or a click is returned as is.
            If m_sSelectedOption Is Nothing AndAlso GetSelectedOption() IsNot Nothing Then m_sSelectedOption = GetSelectedOption.Text
            Return m_sSelectedOption
        End Get
        Set(ByVal Value As String)
            ' Nothing or an empty string clears the stored selection to an empty string but leaves
            ' the currently checked button checked.
            If Value = Nothing Then
                m_sSelectedOption = String.Empty
            Else
                Dim oControls() As Control
                m_sSelectedOption = Value
                ' Searches direct children by Name, which is the raw option text rather than the
                ' localized label.
                oControls = Me.Controls.Find(Value, False)
                If oControls.Length > 0 Then
                    Dim RadioButton As RadioButton = TryCast(oControls(0), RadioButton)
                    If Not RadioButton Is Nothing Then
                        ' Checking fires HandleRadioChecked, which overwrites the stored value
                        ' with the button's Name and raises OptionSelected. If the button was
                        ' already checked, no event fires, and if nothing matches, the value stays
                        ' stored while the checked button is unchanged.
                        RadioButton.Checked = True
                    Else
                        Try
                            Dim ex As New Zallevia.Framework.WindowsControls.FormComponentException("The Option does not exist in the Group.")
                            ex.AdditionalInformation.Add("Option", Value)
                        Catch e As Exception
                            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(e)
                        End Try
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defines the layout style.
    ''' </summary>
    Public Enum LayoutStyle
        Vertical = 0
        Horizontal = 1
    End Enum

    ''' <summary>
    ''' GrowOnly lets the box enlarge to fit its buttons without shrinking below its set size.
    ''' Selectable is turned off so the box itself does not take focus.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly

        Me.Style = LayoutStyle.Horizontal
        Me.SetStyle(System.Windows.Forms.ControlStyles.Selectable, False)
    End Sub

    ''' <summary>
    ''' Gets or sets the layout style
    ''' </summary>
    ''' <remarks>Optional value, Defaults to Horizontal. Gets, Sets</remarks>
    <Browsable(True)> _
    Public Property Style() As LayoutStyle
        Get
            Return m_oStyle
        End Get
        Set(ByVal Value As LayoutStyle)
            ' Changing the style re-lays out the existing buttons immediately.
            m_oStyle = Value
            Me.PositionRadioButtons()
        End Set
    End Property
    Protected Overridable Sub OnOptionSelected(ByVal e As OptionSelectedEventArgs)
        RaiseEvent OptionSelected(Me, e)
    End Sub

    Private Sub HandleRadioChecked(ByVal Sender As Object, ByVal e As EventArgs)
        ' Exceptions, including those thrown by OptionSelected handlers, are published and not
        ' rethrown.
        Try
            Dim RadioButton As RadioButton = TryCast(Sender, RadioButton)
            ' The button that loses its check reports nothing; only the newly checked one does.
            If RadioButton IsNot Nothing AndAlso Not RadioButton.Checked Then Return
            ' A sender that is not a radio button raises the event with an empty option and leaves
            ' the stored selection untouched.
            If RadioButton Is Nothing Then
                OnOptionSelected(New OptionSelectedEventArgs())
            Else
                m_sSelectedOption = RadioButton.Name
                OnOptionSelected(New OptionSelectedEventArgs(RadioButton.Name))
            End If
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        ' Only a change of bounds repositions the buttons, since horizontal centering depends on
        ' the client height.
        If e.AffectedProperty = "Bounds" Then
            Me.PositionRadioButtons()
        End If
    End Sub

    Private Sub PositionRadioButtons()
        ' Layout is suspended while buttons move and resumed with False, so this call runs no
        ' layout pass at once.
        Me.SuspendLayout()
        Select Case Me.Style
            Case LayoutStyle.Horizontal
                Me.PositionHorizontal()
            Case LayoutStyle.Vertical
                Me.PositionVertical()
            ' Any value outside the enum falls back to horizontal.
            Case Else
                Me.PositionHorizontal()
        End Select
        Me.ResumeLayout(False)
    End Sub

    Private Sub PositionVertical()
        If m_Options.Count > 0 Then
            ' Each button starts 4 pixels under the previous one's bottom. With buttons 17 pixels
            ' tall, the tops are 14, 35 and 56.
            Dim Left As Integer = 14, Top As Integer = 14
            For Each RadioButton As RadioButton In m_Options
                RadioButton.Location = New Point(Left, Top)
                Top = 4 + RadioButton.Bottom
            Next
        End If
    End Sub

    Private Sub PositionHorizontal()
        If m_Options.Count > 0 Then
            Dim Left As Integer = 14
            ' With a client height of 40 and a first button 17 pixels tall, this gives 20 - 8.5 =
            ' 11.5, which CInt rounds to the even 12, so Top is 16. Every button shares this row,
            ' centered on the first button's height.
            Dim Top As Integer = 4 + CInt(Me.ClientSize.Height / 2 - m_Options(0).Height / 2)
            For Each RadioButton As RadioButton In m_Options
                RadioButton.Location = New Point(Left, Top)
                ' The next left is 4 pixels past this button's right edge. With buttons 60 pixels
                ' wide, the lefts are 14, 78 and 142.
                Left = 4 + RadioButton.Right
            Next
        End If
    End Sub

    ''' <summary>
    ''' Raised from OnClick for the interface's Click event.
    ''' </summary>
    Private Event FormComponentClick As IFormComponent.ClickEventHandler Implements IFormComponent.Click

    Public ReadOnly Property Control() As System.Windows.Forms.Control Implements IFormComponent.Control
        Get
            Return Me
        End Get
    End Property

    Private Event FormComponentDoubleClick As IFormComponent.DoubleClickEventHandler Implements IFormComponent.DoubleClick

    Public Sub FormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext) Implements IFormComponent.FormComponentConfig
        ' The context is stored first so the Text and Options setters below can localize.
        m_oFormTemplateContext = FormTemplateContext
        Try
            ' IsDefined matches a string name case-sensitively or a number by its value. Anything
            ' undefined falls to Horizontal, and a value that makes the check throw is published
            ' and also ends in Horizontal.
            If [Enum].IsDefined(GetType(LayoutStyle), FormTemplateContext.Properties("Style")) Then
                Style = CType([Enum].Parse(GetType(LayoutStyle), FormTemplateContext.Properties("Style").ToString, True), LayoutStyle)
            Else
                Style = LayoutStyle.Horizontal
            End If
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            Style = LayoutStyle.Horizontal
        End Try
        ' Convert.ToString turns Nothing into an empty string, so absent properties give no text
        ' and no options.
        Me.Text = Convert.ToString(FormTemplateContext.Properties("Text"))
        ' Options goes last so its buttons are built with the context in place and can localize
        ' their labels.
        Me.Options = Convert.ToString(FormTemplateContext.Properties("Options"))
    End Sub

    Public ReadOnly Property FormTemplateContext() As ZalleviaFormTemplateContext Implements IFormComponent.FormTemplateContext
        Get
            Return m_oFormTemplateContext
        End Get
    End Property

    Private Event FormComponentGotFocus As IFormComponent.GotFocusEventHandler Implements IFormComponent.GotFocus

    Public Shadows Sub Hide() Implements IFormComponent.Hide
        MyBase.Hide()
    End Sub

    Private Event FormComponentLostFocus As IFormComponent.LostFocusEventHandler Implements IFormComponent.LostFocus

    Public Shadows Sub Refresh() Implements IFormComponent.Refresh
        MyBase.Refresh()
    End Sub

    Public Shadows Sub Show() Implements IFormComponent.Show
        ' Shows the control without forcing a repaint.
        Show(False)
    End Sub

    ''' <summary>
    ''' Shows the control and, when Refresh is True, repaints it at once.
    ''' </summary>
    Public Shadows Sub Show(ByVal Refresh As Boolean) Implements IFormComponent.Show
        MyBase.Show()
        If Refresh Then MyBase.Refresh()
    End Sub
    Public Sub TransferDataToObject(ByRef Cancel As Boolean) Implements IFormComponent.TransferDataToObject

    End Sub

    Public Event ValueChanged As IFormComponent.ValueChangedEventHandler

    ''' <summary>
    ''' Focus events are forwarded to the interface events after the base class has handled them.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)

        'promote 6.0 (bug 31763)
        RaiseEvent FormComponentLostFocus(Me, e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

        'promote 6.0 (bug 31763)
        RaiseEvent FormComponentGotFocus(Me, e)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        RaiseEvent FormComponentClick(Me, e)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        MyBase.OnDoubleClick(e)
        RaiseEvent FormComponentDoubleClick(Me, e)
    End Sub

End Class
