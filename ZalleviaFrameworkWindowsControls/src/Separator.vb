Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' A simple W2K style separator control.  It draws a line in paint.  If the control is set to horizontal, the width is used.
''' </summary>
Public Class Separator

#Region "Constructor"
    ''' <summary>
    ''' Only a 2-pixel etched line is ever drawn, so the size is clamped to a thickness of 2 in
    ''' SetBoundsCore, OnLayout and the Style setter.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ' don't want this control to be selectable since it's just a line, like a label
        Me.SetStyle(ControlStyles.Selectable, False)
    End Sub

    Private m_bStyleSet As Boolean = False
#End Region

#Region "Design Issues"
    ''' <remarks>Inherited from Control.  </remarks>
    Public Overrides Property MaximumSize() As System.Drawing.Size
        Get
            Return m_oMaximumSize
        End Get
        Set(ByVal Value As System.Drawing.Size)
            m_oMaximumSize = Value
            MyBase.MaximumSize = Value
        End Set
    End Property


    ''' <summary>
    ''' Sets the bounds of the control.
    ''' </summary>
    ''' <param name="x">Left position, in pixels.</param>
    ''' <param name="y">Top position, in pixels</param>
    ''' <param name="width">Width in pixels.</param>
    ''' <param name="height">Height in pixels</param>
    ''' <param name="Specified">Specifies which bound we are affecting</param>
    ''' <remarks>This method prevents the Thickness in pixels from exceeding 2.</remarks>
    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, _
                ByVal width As Integer, ByVal height As Integer, _
                ByVal specified As System.Windows.Forms.BoundsSpecified)

        ' Only the thickness is clamped; the length is left as requested. For example, a
        ' Horizontal separator given 300x10 becomes 300x2.
        Select Case Me.Style
            Case SeparatorStyle.Horizontal
                If height > 2 Then
                    height = 2
                    ' The height is marked as specified so the clamped value counts as an explicit
                    ' bound.
                    specified = specified Or BoundsSpecified.Height
                End If

            Case SeparatorStyle.Vertical
                If width > 2 Then
                    width = 2
                    specified = specified Or BoundsSpecified.Width
                End If
        End Select

        MyBase.SetBoundsCore(x, y, width, height, specified)

    End Sub

    Protected Overloads Overrides Sub OnLayout(ByVal e As System.Windows.Forms.LayoutEventArgs)

        ' Bounds can also change through layout, such as docking or anchoring, without passing the
        ' limit above, so the thickness is clamped again here.
        If e.AffectedProperty IsNot Nothing AndAlso String.Compare(e.AffectedProperty.Trim(), "Bounds", StringComparison.InvariantCultureIgnoreCase) = 0 Then
            Select Case Me.Style
                Case SeparatorStyle.Horizontal
                    If Me.Height > 2 Then Me.Height = 2
                Case SeparatorStyle.Vertical
                    If Me.Width > 2 Then Me.Width = 2
            End Select
        End If
        MyBase.OnLayout(e)
    End Sub

    Public Overrides Property MinimumSize() As System.Drawing.Size
        Get
            Return m_oMinimumSize
        End Get
        Set(ByVal Value As System.Drawing.Size)
            m_oMinimumSize = Value
            MyBase.MinimumSize = Value
        End Set
    End Property

    Private m_oStyle As SeparatorStyle = SeparatorStyle.Horizontal
    ''' <summary>
    ''' Separator style as Horizontal or Vertical.  
    ''' </summary>
    ''' <remarks>
    ''' If the style is Horizontal then the Size is the default Size (W2K style)
    ''' Otherwise, it should be the last Size set using Size.  Use Maximum/Minimum Size to establish guidelines</remarks>
    <Browsable(True), DefaultValue(GetType(SeparatorStyle), "Horizontal")> _
    Public Property Style() As SeparatorStyle
        Get
            Return m_oStyle
        End Get
        Set(ByVal Value As SeparatorStyle)
            ' Returning early keeps setting the same style from resizing the control a second
            ' time.
            If Value = Me.Style Then
                ' The style is unchanged.  Just leave.
                Exit Property
            End If
            m_oStyle = Value

            Select Case Value
                Case SeparatorStyle.Horizontal
                    ' When the control is longer than it is wide, its old length carries over. For
                    ' example, a 2x100 vertical separator becomes 100x2; otherwise the width is
                    ' kept and the height becomes 2.
                    If Me.Height > 2 AndAlso Me.Width < Me.Height Then
                        'Thick enough to be a Horizontal separator
                        Me.SetBounds(0, 0, Me.Height, 2, BoundsSpecified.Size)
                    Else
                        ' With BoundsSpecified.Size only the width and height are applied, so the
                        ' 0, 0 position is ignored and the location stays where it was.
                        Me.SetBounds(0, 0, Me.Width, 2, BoundsSpecified.Size)
                    End If
                Case SeparatorStyle.Vertical
                    If Me.Width > 2 AndAlso Me.Height < Me.Width Then
                        'Thick enough to be a Vertical separator                        
                        Me.SetBounds(0, 0, 2, Me.Width, BoundsSpecified.Size)
                    Else
                        'not thick enough.  Need to make it thicker
                        Me.SetBounds(0, 0, 2, Me.Height, BoundsSpecified.Size)
                    End If
            End Select

            'Now, it is important to specify Maximum and Minimum size to prevent a layout error when code sets bounds
            Me.MaximumSize = Me.MaximumSize
            Me.MinimumSize = Me.MinimumSize
            m_bStyleSet = True

        End Set
    End Property

    Protected Overloads Overrides Sub OnFormComponentConfig(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        MyBase.OnFormComponentConfig(FormTemplateContext)

        Dim DefaultStyle As Object

        ' If there is no "Style" entry, the separator becomes Horizontal. Otherwise the value is
        ' parsed by enum name or numeric value, so "0" gives Vertical.
        DefaultStyle = Me.FormTemplateContext.Properties.Item("Style")

        Try
            'Configure Property defaults from Configuration settings
            If DefaultStyle Is Nothing Then
                Me.Style = SeparatorStyle.Horizontal
            Else
                Me.Style = CType([Enum].Parse(GetType(SeparatorStyle), DefaultStyle.ToString()), _
                                SeparatorStyle)
            End If
        Catch ex As Exception
            ' An unparseable value is published and the control falls back to Horizontal instead
            ' of failing configuration.
            ExceptionManagement.ExceptionManager.Publish(ex)
            Me.Style = SeparatorStyle.Horizontal
        End Try

    End Sub

#End Region   'Design Issues

#Region "Public Properties"
    ''' <summary>
    ''' This is the style of the control, either Horizontal or Vertical
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SeparatorStyle
        [Vertical] = 0
        [Horizontal] = 1
    End Enum
#End Region    'Public Properties

#Region "Painting"
    ''' <summary>
    ''' The dark line on the top or left and the light line on the bottom or right give the etched
    ''' look. Both lines fit within the 2-pixel thickness.
    ''' </summary>
    Protected Overridable Sub DrawHorizontalSeparator(ByVal pevent As PaintEventArgs)
        With pevent.Graphics
            .Clear(Me.BackColor)
            .DrawLine(Drawing.SystemPens.ControlDark, 0, 0, Me.Width, 0)
            .DrawLine(Drawing.SystemPens.ControlLightLight, 0, 1, Me.Width, 1)
        End With

    End Sub

    Protected Overridable Sub DrawVerticalSeparator(ByVal pevent As PaintEventArgs)
        With pevent.Graphics
            .Clear(Me.BackColor)
            .DrawLine(Drawing.SystemPens.ControlDark, 0, 0, 0, Me.Height)
            .DrawLine(Drawing.SystemPens.ControlLightLight, 1, 0, 1, Me.Height)
        End With

    End Sub

#End Region 'Painting

    ''' <summary>
    ''' Draws on the control.
    ''' </summary>
    ''' <param name="pevent">The event arguments passed in by the form.</param>
    ''' <remarks>This draws the line based on the style setting.</remarks>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        Select Case Me.Style
            Case SeparatorStyle.Horizontal
                DrawHorizontalSeparator(pevent)
            Case SeparatorStyle.Vertical
                DrawVerticalSeparator(pevent)
            ' An integer cast to a value outside the enum is drawn as Horizontal.
            Case Else
                DrawHorizontalSeparator(pevent)
        End Select
    End Sub

    Private m_oMaximumSize As Drawing.Size
    Private m_oMinimumSize As Drawing.Size

End Class
