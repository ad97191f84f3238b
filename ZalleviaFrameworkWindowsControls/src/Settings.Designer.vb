''' <summary>The part's application settings (read through My.Settings); it defines none of its own.</summary>
Partial Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

#Region " Private Variables "
    Private Shared m_Default As Settings = CType(Synchronized(New Settings()), Settings)
#End Region

#Region " Properties "
    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return m_Default
        End Get
    End Property
#End Region
End Class
