Namespace BoundControls

    ''' <summary>The bound controls' own texts (BoundControlStrings.resx).</summary>
    Friend NotInheritable Class BoundControlResourceString

#Region " Private Variables "
        ''' <summary>
        ''' Created once, on the class's first use, and shared by all callers; it reads
        ''' BoundControlStrings from this class's own assembly.
        ''' </summary>
        Private Shared m_ResourceManager As New Global.System.Resources.ResourceManager("Zallevia.Framework.WindowsControls.BoundControlStrings", GetType(BoundControlResourceString).Assembly)
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Private, so the class is reached only through its Shared members.
        ''' </summary>
        Private Sub New()
        End Sub
#End Region

#Region " Properties "
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                Return m_ResourceManager
            End Get
        End Property
#End Region

    End Class

End Namespace
