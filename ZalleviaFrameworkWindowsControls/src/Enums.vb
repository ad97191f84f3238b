Option Explicit On
Imports System
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports System.Runtime.CompilerServices

#Region " ENUMS and classes "
''' <summary>
''' Members take implicit values 0 to 5 in declaration order, so inserting or reordering one
''' changes the number of every later member wherever these values are stored as integers.
''' </summary>
Public Enum ZalleviaScriptLanguage
    VBDotNET
    SQL
    HTML
    XML
    CSharp
    Other
End Enum

''' <summary>
''' UnloadParent is first, so it is the value (0) of any CloseAction field that is never
''' assigned.
''' </summary>
Public Enum CloseAction
    UnloadParent
    HideParent
End Enum

''' <summary>
''' This enumeration is used by ZalleviaMaskedTextBox objects to determine
''' which extended field type to use.  This is used in conjunction with the
''' ZalleviaMaskedTextBox.UseBestMatch property
''' </summary>
Public Enum ExtendedType
    ''' <summary>
    ''' Null is the first member, so it is the value (0) of any ExtendedType field that is never
    ''' assigned.
    ''' </summary>
    [Null]
    WebUrl
    Email
    DateTime
    RepositoryObject
    File
    FileFolder
    PostalCode
    Country
    State
    County
    City
    USCongress
    AreaCode
    Password
End Enum


''' <summary>
''' RecordID is first, so an unset value field defaults to using the record Id.
''' </summary>
Public Enum BoundListBoxValueField
    ''' <summary>
    ''' Record Id value of selected item is used as value in the control
    ''' </summary>
    RecordID
    ''' <summary>
    ''' Record Name value of selected item is used as value in the control
    ''' </summary>
    RecordName
End Enum
#End Region


''' <summary>
''' Values follow declaration order, 0 for Root to 7 for User; add new members at the end to
''' keep stored numbers meaningful.
''' </summary>
Public Enum NodeType
    Root
    Application
    View
    ViewFolder
    ViewSharedFolder
    ViewLinkedFolder
    Service
    User
End Enum
