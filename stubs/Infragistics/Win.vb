' Stand-in for Infragistics.Win (Infragistics NetAdvantage for Windows Forms): the appearance object and the
' enumerations that the controls set. Written from the calls in the Windows Controls part.
Namespace Infragistics.Win

    ''' <summary>
    ''' The look of a control or tool. Image is an Image, or an index into the owner's image list.
    ''' </summary>
    Public Class Appearance
        Private m_Image As Object

        Friend Event Changed As EventHandler

        Public Property Image() As Object
            Get
                Return m_Image
            End Get
            Set(ByVal value As Object)
                m_Image = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BorderColor() As Color
        Public Property BorderColor3DBase() As Color
        Public Property AlphaLevel() As Short

        ''' <summary>The image itself, or the one at the index in the given list; Nothing when there is none.</summary>
        Friend Function GetImage(ByVal list As ImageList) As Image
            If TypeOf m_Image Is Image Then Return CType(m_Image, Image)
            If TypeOf m_Image Is Integer AndAlso list IsNot Nothing AndAlso CInt(m_Image) >= 0 AndAlso CInt(m_Image) < list.Images.Count Then
                Return list.Images(CInt(m_Image))
            End If
            Return Nothing
        End Function
    End Class

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    ''' <summary>Border of a picture box: None and Default draw none, any other style a single line.</summary>
    Public Enum UIElementBorderStyle
        [Default] = 0
        None = 1
        Solid = 2
    End Enum

    ''' <summary>Button look: Default draws a standard button, any other style a flat one.</summary>
    Public Enum UIElementButtonStyle
        [Default] = 0
        Office2003Button = 12
    End Enum

End Namespace
