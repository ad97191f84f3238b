' Stand-in for Infragistics.Win.Misc.UltraButton (Infragistics NetAdvantage): a Windows Forms button that shows its
' Appearance's image and draws flat, without outline, in the styles the controls pick.
Imports System.ComponentModel

Namespace Infragistics.Win.Misc

    Public Class UltraButton
        Inherits Button

        Private m_Appearance As Appearance
        Private m_ButtonStyle As UIElementButtonStyle
        Private m_ShowFocusRect As Boolean = True

        ''' <summary>Its Image (an Image) is shown on the button, also when it changes later.</summary>
        Public Property Appearance() As Appearance
            Get
                If m_Appearance Is Nothing Then Appearance = New Appearance()
                Return m_Appearance
            End Get
            Set(ByVal value As Appearance)
                If m_Appearance IsNot Nothing Then RemoveHandler m_Appearance.Changed, AddressOf ApplyAppearance
                m_Appearance = value
                If value IsNot Nothing Then AddHandler value.Changed, AddressOf ApplyAppearance
                ApplyAppearance(Nothing, EventArgs.Empty)
            End Set
        End Property

        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return m_ButtonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                m_ButtonStyle = value
                ' Every style other than Default draws as the same plain flat button, unlike
                ' Infragistics, where each ButtonStyle value has its own look.
                FlatStyle = If(value = UIElementButtonStyle.Default, FlatStyle.Standard, FlatStyle.Flat)
            End Set
        End Property

        Public Property ShowOutline() As Boolean
            Get
                Return FlatAppearance.BorderSize > 0
            End Get
            Set(ByVal value As Boolean)
                FlatAppearance.BorderSize = If(value, 1, 0)
            End Set
        End Property

        Public Property ShowFocusRect() As Boolean
            Get
                Return m_ShowFocusRect
            End Get
            Set(ByVal value As Boolean)
                m_ShowFocusRect = value
            End Set
        End Property

        ''' <summary>
        ''' Both properties are only stored and never drawn, so hovering changes nothing here,
        ''' unlike Infragistics, where HotTracking turns on the HotTrackAppearance while the mouse
        ''' is over the button.
        ''' </summary>
        Public Property HotTrackAppearance() As Appearance
        Public Property HotTracking() As Boolean
        ''' <summary>
        ''' Only stored and never read here, unlike Infragistics, where it chooses whether the
        ''' button is drawn with operating-system themes.
        ''' </summary>
        Public Property SupportThemes() As Boolean = True

        Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
            Get
                Return m_ShowFocusRect AndAlso MyBase.ShowFocusCues
            End Get
        End Property

        Private Sub ApplyAppearance(ByVal sender As Object, ByVal e As EventArgs)
            Image = If(m_Appearance Is Nothing, Nothing, m_Appearance.GetImage(Nothing))
            If m_Appearance IsNot Nothing AndAlso Not m_Appearance.BorderColor.IsEmpty Then FlatAppearance.BorderColor = m_Appearance.BorderColor
        End Sub
    End Class

End Namespace
