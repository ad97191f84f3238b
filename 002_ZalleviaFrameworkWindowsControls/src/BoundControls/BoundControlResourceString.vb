Namespace BoundControls

    ''' <summary>The bound controls' own texts (BoundControlStrings.resx).</summary>
    Friend NotInheritable Class BoundControlResourceString

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("Zallevia.Framework.WindowsControls.BoundControlStrings", GetType(BoundControlResourceString).Assembly)

    End Class

End Namespace
