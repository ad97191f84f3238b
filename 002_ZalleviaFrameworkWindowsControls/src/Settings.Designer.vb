''' <summary>The part's application settings (read through My.Settings); it defines none of its own.</summary>
Partial Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Public Shared ReadOnly Property [Default] As Settings = CType(Synchronized(New Settings()), Settings)
End Class
