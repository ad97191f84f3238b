' Stores one pending change to a field as a field name with optional new and old string values,
' and keeps such changes in a list that accepts only that exact type. The list's hooks compare
' each item's runtime type to the type looked up by name, so subclasses are refused along with
' other types.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic
Imports Infragistics.Win

#Region "STPendingDataChange"
Public Class STPendingDataChange
    ''' <summary>
    ''' The field name is set only here and stays fixed; any value not passed stays Nothing until
    ''' assigned through its property.
    ''' </summary>
    Sub New(ByVal sField As String)
        m_sField = sField
    End Sub
    Sub New(ByVal sField As String, ByVal sNewValue As String)
        m_sField = sField
        m_sNewValue = sNewValue
    End Sub
    Sub New(ByVal sField As String, ByVal sNewValue As String, ByVal sOldValue As String)
        m_sField = sField
        m_sNewValue = sNewValue
        m_sOldValue = sOldValue
    End Sub

    Public ReadOnly Property Field() As String
        Get
            Return m_sField
        End Get
    End Property

    ''' <summary>
    ''' New and old values can be replaced in place, so an entry already in the list can be updated
    ''' without removing it.
    ''' </summary>
    Public Property NewValue() As String
        Get
            Return m_sNewValue
        End Get
        Set(ByVal Value As String)
            m_sNewValue = Value
        End Set
    End Property

    Public Property OldValue() As String
        Get
            Return m_sOldValue
        End Get
        Set(ByVal Value As String)
            m_sOldValue = Value
        End Set
    End Property


    Private m_sField As String
    Private m_sOldValue As String
    Private m_sNewValue As String

End Class

#End Region
#Region "STPendingDataChanges"
Public Class STPendingDataChanges
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Reads cast the stored object back; writes pass through OnValidate and OnSet first, so a
    ''' wrong type throws before the slot changes.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As STPendingDataChange
        Get
            Return CType(List(index), STPendingDataChange)
        End Get
        Set(ByVal value As STPendingDataChange)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position of the added entry, so the first change added to an empty
    ''' list returns 0.
    ''' </summary>
    Public Function Add(ByVal value As STPendingDataChange) As Integer
        Return (List.Add(value))
    End Function

    Public Function IndexOf(ByVal value As STPendingDataChange) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As STPendingDataChange)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As STPendingDataChange)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As STPendingDataChange) As Boolean
        ' If value is not of type STPendingDataChange, this will return false.
        Return (List.Contains(value))
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As [Object])
        ' The Is test on Type objects makes the match exact, and a Nothing value fails at GetType
        ' before any ArgumentException is built.
        If Not (value.[GetType]() Is Type.GetType("Zallevia.Framework.WindowsControls.STPendingDataChange")) Then
            Throw New ArgumentException("value must be of type STPendingDataChange.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As [Object])
        If Not (value.[GetType]() Is Type.GetType("Zallevia.Framework.WindowsControls.STPendingDataChange")) Then
            Throw New ArgumentException("value must be of type STPendingDataChange.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
        If Not (newValue.[GetType]() Is Type.GetType("Zallevia.Framework.WindowsControls.STPendingDataChange")) Then
            Throw New ArgumentException("newValue must be of type STPendingDataChange.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before each insert, remove and set, so the type checks in the
    ''' other hooks run a second time.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As [Object])
        If Not (value.[GetType]() Is Type.GetType("Zallevia.Framework.WindowsControls.STPendingDataChange")) Then
            Throw New ArgumentException("value must be of type STPendingDataChange.")
        End If
    End Sub
End Class


#End Region
