''' <summary>
''' Mirrors a TreeView's nodes with Node objects so any node can be found by numeric ID or by its
''' TreeNode's hash code. RootNode keeps the top-level NodeCollection and the shared TreeView that
''' root-level Node constructors attach to, so a RootNode must exist first. Building a Node attaches
''' its TreeNode, but registering it needs a separate Add call.
''' </summary>
Friend NotInheritable Class NodeCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Shared by every collection at every depth, so IDs must be unique across the whole tree, not
    ''' per level.
    ''' </summary>
    Friend Shared m_Nodes As New Hashtable
    ''' <summary>
    ''' Lets a TreeNode be mapped back to its Node through its hash code.
    ''' </summary>
    Friend Shared m_HashCode As New Hashtable
    Default Friend ReadOnly Property item(ByVal index As Integer) As Node
        Get
            Return CType(List.Item(index), Node)
        End Get
    End Property
    Friend Shared ReadOnly Property Key(ByVal ID As Long) As Node
        Get
            Return CType(m_Nodes(CStr(ID)), Node)
        End Get
    End Property
    Friend Shared ReadOnly Property HashNode(ByVal Code As Integer) As Node
        Get
            Return CType(m_HashCode(CStr(Code)), Node)
        End Get
    End Property
    Friend Sub Remove(ByVal ID As Long)
        Try
            Key(ID).TreeNode.Nodes.Clear()
            MyBase.List.Remove(m_Nodes(CStr(ID)))
            ' Key(ID) must still resolve here, so the ID entry is dropped last; an unknown ID
            ' makes Key return Nothing and the exception is swallowed.
            m_HashCode.Remove(CStr(Key(ID).TreeNode.GetHashCode))
            m_Nodes.Remove(CStr(ID))
        Catch ex As Exception

        End Try
    End Sub
    Friend Sub Add(ByVal Node As Node)
        Try
            ' A duplicate ID throws here and nothing is stored; a duplicate hash code throws on
            ' the next line after the ID entry already exists.
            m_Nodes.Add(CStr(Node.ID), Node)
            m_HashCode.Add(CStr(Node.TreeNode.GetHashCode), Node)
            List.Add(Node)
        Catch ex As Exception

        End Try
    End Sub


End Class

Friend NotInheritable Class RootNode
    Friend Shared WithEvents tvNotes As TreeView
    Friend m_Children As NodeCollection

    Friend Sub New(ByVal tv As TreeView)
        m_Children = New NodeCollection()
        tvNotes = tv
    End Sub

    Friend ReadOnly Property Children() As NodeCollection
        Get
            Return m_Children
        End Get
    End Property

    Friend Sub clear()
        Dim i As Integer
        For i = 0 To m_Children.Count - 1
            InnerClear(m_Children.item(i))
        Next
        m_Children.Clear()
        NodeCollection.m_Nodes.Clear()
        NodeCollection.m_HashCode.Clear()
        tvNotes.Nodes.Clear()

    End Sub
    Private Sub InnerClear(ByVal Node As Node)
        Dim i As Integer
        ' Going from the last index down means removing item i never shifts children not yet
        ' visited.
        For i = Node.Children.Count - 1 To 0 Step -1
            InnerClear(Node.Children.item(i))
            Node.Children.Remove(Node.Children.item(i).ID)
        Next
    End Sub

End Class

Friend NotInheritable Class Node
    Friend m_ID As Long
    Friend m_Node As TreeNode
    Friend m_Text As String
    Friend m_Children As NodeCollection
    Private m_Parent As Node

    Friend ReadOnly Property ID() As Long
        Get
            Return m_ID
        End Get
    End Property
    Friend ReadOnly Property TreeNode() As TreeNode
        Get
            Return m_Node
        End Get
    End Property
    Friend ReadOnly Property Children() As NodeCollection
        Get
            Return m_Children
        End Get
    End Property
    Friend ReadOnly Property Text() As String
        Get
            Return m_Text
        End Get
    End Property
    Friend Property Parent() As Node
        Get
            Return m_Parent
        End Get
        Set(ByVal Value As Node)
            m_Parent = Value
        End Set
    End Property

    ''' <summary>
    ''' Attaches the TreeNode under the parent's TreeNode only; parent must not be Nothing.
    ''' </summary>
    Friend Sub New(ByVal id As Long, ByVal text As String, ByVal parent As Node)
        m_Children = New NodeCollection
        m_ID = id
        Me.Parent = parent
        m_Node = New TreeNode(text, 0, 0)
        m_Text = text
        Me.Parent.TreeNode.Nodes.Add(m_Node)
    End Sub

    Friend Sub New(ByVal id As Long, ByVal text As String, ByVal root As RootNode)
        m_Children = New NodeCollection
        m_ID = id
        m_Text = text
        m_Node = New TreeNode(text, 0, 0)
        RootNode.tvNotes.Nodes.Add(m_Node)
    End Sub

End Class
