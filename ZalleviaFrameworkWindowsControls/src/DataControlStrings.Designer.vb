Namespace BoundControls
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
Friend Class DataControlResourceString
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
    Friend Sub New()
        MyBase.New
    End Sub
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zallevia.Framework.WindowsControls.DataControlStrings", GetType(DataControlResourceString).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Friend Shared ReadOnly Property CloneFailed() As String
        Get
            Return ResourceManager.GetString("CloneFailed", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ConfigGE() As String
        Get
            Return ResourceManager.GetString("ConfigGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ContactSysAdmin() As String
        Get
            Return ResourceManager.GetString("ContactSysAdmin", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property CreatePermission() As String
        Get
            Return ResourceManager.GetString("CreatePermission", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DataBrowser() As String
        Get
            Return ResourceManager.GetString("DataBrowser", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteCheck() As String
        Get
            Return ResourceManager.GetString("DeleteCheck", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteCheckCaption() As String
        Get
            Return ResourceManager.GetString("DeleteCheckCaption", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteErrorLogRequest() As String
        Get
            Return ResourceManager.GetString("DeleteErrorLogRequest", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteFailed() As String
        Get
            Return ResourceManager.GetString("DeleteFailed", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteFailedCaption() As String
        Get
            Return ResourceManager.GetString("DeleteFailedCaption", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteFailedWithDependencies() As String
        Get
            Return ResourceManager.GetString("DeleteFailedWithDependencies", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteReason() As String
        Get
            Return ResourceManager.GetString("DeleteReason", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteRecordID() As String
        Get
            Return ResourceManager.GetString("DeleteRecordID", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DeleteResponseRequest() As String
        Get
            Return ResourceManager.GetString("DeleteResponseRequest", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExistingRecordLineFour() As String
        Get
            Return ResourceManager.GetString("ExistingRecordLineFour", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExistingRecordLineOne() As String
        Get
            Return ResourceManager.GetString("ExistingRecordLineOne", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExistingRecordLineThree() As String
        Get
            Return ResourceManager.GetString("ExistingRecordLineThree", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExistingRecordLineTwo() As String
        Get
            Return ResourceManager.GetString("ExistingRecordLineTwo", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExistingRecordTitlePostRecordID() As String
        Get
            Return ResourceManager.GetString("ExistingRecordTitlePostRecordID", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExistingRecordTitlePreRecordID() As String
        Get
            Return ResourceManager.GetString("ExistingRecordTitlePreRecordID", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property FindDialogHideAdvanced() As String
        Get
            Return ResourceManager.GetString("FindDialogHideAdvanced", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property FindDialogShowAdvanced() As String
        Get
            Return ResourceManager.GetString("FindDialogShowAdvanced", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property InitializeObject() As String
        Get
            Return ResourceManager.GetString("InitializeObject", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MenuShowChangeChanges() As String
        Get
            Return ResourceManager.GetString("MenuShowChangeChanges", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MenuShowChangeNoChange() As String
        Get
            Return ResourceManager.GetString("MenuShowChangeNoChange", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property NewRecordCaption() As String
        Get
            Return ResourceManager.GetString("NewRecordCaption", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property NewRecordLineFour() As String
        Get
            Return ResourceManager.GetString("NewRecordLineFour", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property NewRecordLineOne() As String
        Get
            Return ResourceManager.GetString("NewRecordLineOne", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property NewRecordLineThree() As String
        Get
            Return ResourceManager.GetString("NewRecordLineThree", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property NewRecordLineTwo() As String
        Get
            Return ResourceManager.GetString("NewRecordLineTwo", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property NewRecordTitlePostEnttiyName() As String
        Get
            Return ResourceManager.GetString("NewRecordTitlePostEnttiyName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property NewRecordTitlePreEnttiyName() As String
        Get
            Return ResourceManager.GetString("NewRecordTitlePreEnttiyName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ReadPermission() As String
        Get
            Return ResourceManager.GetString("ReadPermission", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RecordCaption() As String
        Get
            Return ResourceManager.GetString("RecordCaption", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RecordHistoryAfterSave() As String
        Get
            Return ResourceManager.GetString("RecordHistoryAfterSave", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RecordIDLabel() As String
        Get
            Return ResourceManager.GetString("RecordIDLabel", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RecordNoLongerExists() As String
        Get
            Return ResourceManager.GetString("RecordNoLongerExists", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RevertRecordChanges() As String
        Get
            Return ResourceManager.GetString("RevertRecordChanges", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RevertRecordQuestion() As String
        Get
            Return ResourceManager.GetString("RevertRecordQuestion", resourceCulture)
        End Get
    End Property
End Class
End Namespace
