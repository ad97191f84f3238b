' Defines the exceptions thrown by the bound controls and form components. There are three roots
' on BaseApplicationException. ZalleviaBoundControlException treats its message as a resource key
' and resolves it when Message is read. ZalleviaFormComponentException and FormComponentException
' pass their message through unchanged. The derived classes only forward their constructors, so
' callers tell errors apart by type, and a Catch on a root also catches everything derived from
' it.
Imports Zallevia.Framework.ExceptionManagement
Imports System.Runtime.Serialization

#Region "ZalleviaBoundControlException"

<Serializable()> _
Public Class ZalleviaBoundControlException
    Inherits BaseApplicationException

    ''' <summary>
    ''' Reads the stored base message and returns its lookup through
    ''' BoundControls.ExceptionResourceString. The text is therefore resolved each time Message is
    ''' read, and every class derived from this one inherits the lookup.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return BoundControls.ExceptionResourceString.GetString(MyBase.Message)
        End Get
    End Property

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub

    ''' <summary>
    ''' Keeps the original failure as InnerException while the message stays a resource key.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

    ' <summary>
    ' This constructor is needed for serialization
    ' </summary>
    ' <param name="info"></param>
    ' <param name="context"></param>
    <System.Security.Permissions.SecurityPermission( _
    System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
ByVal context As StreamingContext)
        ' Adds nothing to the serialized data, since this class holds no state beyond what the
        ' base class writes. The attribute makes callers hold the SerializationFormatter
        ' permission.
        MyBase.GetObjectData(info, context)
    End Sub
    ''' <summary>
    ''' Used when an instance is deserialized; it restores the state written by GetObjectData.
    ''' </summary>
    Protected Sub New( _
ByVal info As SerializationInfo, _
ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
#End Region

#Region "ZalleviaControlAlreadyExistsException"

''' <summary>
''' Inherits the resource-key message lookup; a Catch on ZalleviaBoundControlException also catches
''' it.
''' </summary>
<Serializable()> _
Public Class ZalleviaControlAlreadyExistsException
    Inherits ZalleviaBoundControlException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

#End Region

#Region "ZalleviaControlDoesNotExistException"


<Serializable()> _
Public Class ZalleviaControlDoesNotExistException
    Inherits ZalleviaBoundControlException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
End Class

#End Region

#Region "ZalleviaFormComponentException"

''' <summary>
''' Derives directly from BaseApplicationException, so Message is not overridden and the text is
''' returned as given; ZalleviaBoundControlException handlers do not catch it.
''' </summary>
<Serializable()> _
Public Class ZalleviaFormComponentException
    Inherits BaseApplicationException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
    ' <summary>
    ' This constructor is needed for serialization
    ' </summary>
    ' <param name="info"></param>
    ' <param name="context"></param>
    <System.Security.Permissions.SecurityPermission( _
    System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' Restores a deserialized instance from the data written by GetObjectData.
    ''' </summary>
    Protected Sub New( _
ByVal info As SerializationInfo, _
ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

#End Region

#Region "ZalleviaFormTemplateContextIsNull"
''' <summary>
''' This class and the next two derive from ZalleviaFormComponentException, so one Catch of that
''' type handles all three.
''' </summary>
<Serializable()> _
    Public Class ZalleviaFormTemplateContextIsNull
    Inherits ZalleviaFormComponentException

    Public Sub New(ByVal Message As String)

        MyBase.New(Message)
    End Sub
End Class
#End Region

#Region "ZalleviaFormTemplateContextGenericEntityIsNull"
<Serializable()> _
Public Class ZalleviaFormTemplateContextGenericEntityIsNull
    Inherits ZalleviaFormComponentException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

#End Region

#Region "ZalleviaFormTemplateContextPropertiesIsNull"
<Serializable()> _
Public Class ZalleviaFormTemplateContextPropertiesIsNull
    Inherits ZalleviaFormComponentException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class
#End Region

#Region "ZalleviaFormTemplateContextDoesNotExist"
''' <summary>
''' Derives from ZalleviaBoundControlException, not ZalleviaFormComponentException. Its message is
''' therefore a resource key, and a Catch for the template-context errors above does not catch
''' it.
''' </summary>
<Serializable()> _
Public Class ZalleviaFormTemplateContextDoesNotExist
    Inherits ZalleviaBoundControlException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
End Class
#End Region

#Region "ZalleviaCreateSecurityException"

''' <summary>
''' A bound-control exception, so its message is looked up as a resource key.
''' </summary>
<Serializable()> _
Public Class ZalleviaCreateSecurityException
    Inherits ZalleviaBoundControlException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

#End Region

#Region "ZalleviaDataFieldDoesNotExist"
''' <summary>
''' Also a bound-control exception; its message goes through the same resource lookup.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataFieldDoesNotExist
    Inherits ZalleviaBoundControlException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
End Class
#End Region

#Region "ZalleviaLinkBoxException"
''' <summary>
''' MustInherit, so only subclasses such as ZalleviaLinkBoxEntityNameDoesNotExist can be thrown.
''' </summary>
<Serializable()> _
Public MustInherit Class ZalleviaLinkBoxException
    Inherits ZalleviaBoundControlException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
End Class
#End Region

#Region "ZalleviaLinkBoxEntityNameDoesNotExist"
<Serializable()> _
    Public Class ZalleviaLinkBoxEntityNameDoesNotExist
    Inherits ZalleviaLinkBoxException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
End Class
#End Region

#Region "ZalleviaBoundComboBoxException"
''' <summary>
''' Base for the two key-state errors below, so one Catch of this type handles both.
''' </summary>
<Serializable()> _
   Public Class ZalleviaBoundComboBoxException
    Inherits ZalleviaBoundControlException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
End Class

#End Region

#Region "ZalleviaBoundComboBoxKeyNotEnabled"

<Serializable()> _
Public Class ZalleviaBoundComboBoxKeyNotEnabled
    Inherits ZalleviaBoundComboBoxException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

#End Region

#Region "ZalleviaBoundComboBoxKeyEnabled"

<Serializable()> _
   Public Class ZalleviaBoundComboBoxKeyEnabled
    Inherits ZalleviaBoundComboBoxException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub
End Class

#End Region

#Region "ZalleviaBoundDataComboBoxException"
''' <summary>
''' Base for the data combobox errors; unlike most classes here, it also accepts an inner exception.
''' </summary>
<Serializable()> _
   Public Class ZalleviaBoundDataComboBoxException
    Inherits ZalleviaBoundControlException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

End Class
#End Region

#Region "ZalleviaBoundDataComboColumnDoesNotExist"
<Serializable()> _
Public Class ZalleviaBoundDataComboColumnDoesNotExist
    Inherits ZalleviaBoundDataComboBoxException
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    ''' <summary>
    ''' Forwards the inner exception through ZalleviaBoundDataComboBoxException to the bound-control
    ''' root.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
End Class

#End Region

#Region "FormComponentException"

''' <summary>
''' Unrelated to ZalleviaFormComponentException despite the similar name: catching one does not
''' catch the other. EmailControl throws this type when no email field item can be selected.
''' </summary>
<Serializable()> _
Public Class FormComponentException
    Inherits BaseApplicationException

    ''' <summary>
    ''' Supplies no message, so the text is whatever BaseApplicationException provides by default.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)

    End Sub



    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

End Class

#End Region
