Namespace BoundControls
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Class ExceptionResourceString

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
        MyBase.New()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zallevia.Framework.WindowsControls.ExceptionStrings", GetType(ExceptionResourceString).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    ''' <summary>The text stored under the key, or the key itself when there is none.</summary>
    Friend Shared Function GetString(ByVal Name As String) As String
        Return If(ResourceManager.GetString(Name, resourceCulture), Name)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property ZalleviaBoundComboBoxKeyEnabled() As String
        Get
            Return ResourceManager.GetString("ZalleviaBoundComboBoxKeyEnabled", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaBoundComboBoxKeyNotEnabled() As String
        Get
            Return ResourceManager.GetString("ZalleviaBoundComboBoxKeyNotEnabled", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaBoundDataComboColumnDoesNotExist() As String
        Get
            Return ResourceManager.GetString("ZalleviaBoundDataComboColumnDoesNotExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaControlAlreadyExistsException() As String
        Get
            Return ResourceManager.GetString("ZalleviaControlAlreadyExistsException", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaControlDoesNotExistException() As String
        Get
            Return ResourceManager.GetString("ZalleviaControlDoesNotExistException", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaDataFieldDoesNotExist() As String
        Get
            Return ResourceManager.GetString("ZalleviaDataFieldDoesNotExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaFormComponentException() As String
        Get
            Return ResourceManager.GetString("ZalleviaFormComponentException", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaFormTemplateContextDoesNotExist() As String
        Get
            Return ResourceManager.GetString("ZalleviaFormTemplateContextDoesNotExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ZalleviaLinkBoxEntityNameDoesNotExist() As String
        Get
            Return ResourceManager.GetString("ZalleviaLinkBoxEntityNameDoesNotExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SystemNotImplemented() As String
        Get
            Return ResourceManager.GetString("SystemNotImplemented", resourceCulture)
        End Get
    End Property

End Class
End Namespace
