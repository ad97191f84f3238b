Imports System.Collections.Specialized

Namespace Application

    ''' <summary>
    ''' Receives the messages of a coordinator it is registered with whose filter is one of its filters (any case), or
    ''' every message while it has no filter.
    ''' </summary>
    Public Class ZalleviaMessage

#Region " Private Variables "
        Private ReadOnly m_Filters As New List(Of String)
#End Region

#Region " Events "
        ''' <summary>Raised for each delivered message, with the filter and body it was sent with.</summary>
        Public Event MessageReceived(ByVal Filter As String, ByVal Message As String)
#End Region

#Region " Public Methods "
        Public Sub AddFilter(ByVal Filter As String)
            SyncLock m_Filters
                m_Filters.Add(Filter)
            End SyncLock
        End Sub
#End Region

#Region " Friend Methods "
        Friend Function Accepts(ByVal Filter As String) As Boolean
            SyncLock m_Filters
                If m_Filters.Count = 0 Then Return True
                For Each f As String In m_Filters
                    If String.Equals(f, Filter, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
                Return False
            End SyncLock
        End Function

        Friend Sub Deliver(ByVal Filter As String, ByVal Message As String)
            RaiseEvent MessageReceived(Filter, Message)
        End Sub
#End Region

    End Class

    ''' <summary>Delivers messages to the registered listeners whose filter matches.</summary>
    Public Class ZalleviaMessageCoordinator

#Region " Private Variables "
        Private ReadOnly m_Listeners As New List(Of ZalleviaMessage)
#End Region

#Region " Public Methods "
        Public Sub RegisterListener(ByVal Listener As ZalleviaMessage)
            If Listener Is Nothing Then Return
            SyncLock m_Listeners
                If Not m_Listeners.Contains(Listener) Then m_Listeners.Add(Listener)
            End SyncLock
        End Sub

        Public Sub UnRegisterListener(ByVal Listener As ZalleviaMessage)
            SyncLock m_Listeners
                m_Listeners.Remove(Listener)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Sends the message to every registered listener that accepts the filter, except the sender (Nothing when
        ''' the sender is not a listener). Listeners may register or unregister while a message is delivered.
        ''' </summary>
        Public Sub SendMessage(ByVal Sender As ZalleviaMessage, ByVal Filter As String, ByVal Message As String)
            Dim listeners() As ZalleviaMessage
            SyncLock m_Listeners
                listeners = m_Listeners.ToArray()
            End SyncLock
            For Each listener As ZalleviaMessage In listeners
                If listener IsNot Sender AndAlso listener.Accepts(Filter) Then listener.Deliver(Filter, Message)
            Next
        End Sub
#End Region

    End Class

    ''' <summary>The property bag and the message coordinator shared by the parts of a form or a process.</summary>
    Public Class ZalleviaContext

#Region " Private Variables "
        Private ReadOnly m_Coordinator As ZalleviaMessageCoordinator
        Private ReadOnly m_Properties As New ZalleviaProperties
#End Region

#Region " Properties "
        Public ReadOnly Property Coordinator() As ZalleviaMessageCoordinator
            Get
                Return m_Coordinator
            End Get
        End Property

        Public ReadOnly Property Properties() As ZalleviaProperties
            Get
                Return m_Properties
            End Get
        End Property
#End Region

#Region " Constructor "
        ''' <summary>A context with a coordinator of its own.</summary>
        Public Sub New()
            Me.New(New ZalleviaMessageCoordinator())
        End Sub

        Public Sub New(ByVal Coordinator As ZalleviaMessageCoordinator)
            m_Coordinator = If(Coordinator, New ZalleviaMessageCoordinator())
        End Sub
#End Region

    End Class

    ''' <summary>Named values in the order they were added; names are compared ignoring case.</summary>
    Public Class ZalleviaProperties
        Inherits NameObjectCollectionBase

#Region " Public Methods "
        ''' <summary>Sets the named value, adding the name when it is new.</summary>
        Public Sub AddProperty(ByVal Name As String, ByVal Value As Object)
            BaseSet(Name, Value)
        End Sub

        ''' <summary>The named value, or Nothing when the name is not there.</summary>
        Public Function GetProperty(ByVal Name As String) As Object
            Return BaseGet(Name)
        End Function

        Public Sub Remove(ByVal Name As String)
            BaseRemove(Name)
        End Sub

        ''' <summary>The position of the name, or -1.</summary>
        Public Function IndexOf(ByVal Name As String) As Integer
            For i As Integer = 0 To Count - 1
                If String.Equals(BaseGetKey(i), Name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function GetName(ByVal Index As Integer) As String
            Return BaseGetKey(Index)
        End Function
#End Region

#Region " Properties "
        Default Public Property Item(ByVal Name As String) As Object
            Get
                Return BaseGet(Name)
            End Get
            Set(ByVal value As Object)
                BaseSet(Name, value)
            End Set
        End Property

        Default Public Property Item(ByVal Index As Integer) As Object
            Get
                Return BaseGet(Index)
            End Get
            Set(ByVal value As Object)
                BaseSet(Index, value)
            End Set
        End Property
#End Region

    End Class

End Namespace
