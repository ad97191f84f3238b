' Stand-in for Infragistics.Win.UltraWinEditors.UltraPictureBox (Infragistics NetAdvantage): a picture box that
' shows its Appearance's image and a border of the given style.
Namespace Infragistics.Win.UltraWinEditors

    Public Class UltraPictureBox
        Inherits PictureBox

        Private m_Appearance As Appearance
        Private m_BorderStyle As UIElementBorderStyle

        Public Property Appearance() As Appearance
            Get
                Return m_Appearance
            End Get
            Set(ByVal value As Appearance)
                m_Appearance = value
                Image = If(value Is Nothing, Nothing, value.GetImage(Nothing))
            End Set
        End Property

        Public Shadows Property BorderStyle() As UIElementBorderStyle
            Get
                Return m_BorderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                m_BorderStyle = value
                ' Every style above None shows as one plain line here, where Infragistics draws
                ' each style as named.
                MyBase.BorderStyle = If(value <= UIElementBorderStyle.None, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        Public Property BorderShadowColor() As Color
    End Class

End Namespace
