Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTree


''' <summary>
''' Class that identifies an item (node) in the Zallevia Tree object
''' </summary>
''' <remarks></remarks>
Public Class NodeInfo
    ''' <summary>
    ''' Describes one tree item. ID and SharedLink use -1 for "none", and OwnerID uses an empty
    ''' string. Only NodeType, SharedLink and Loaded can change after construction.
    ''' </summary>
    Private m_NodeType As NodeType      'course, service, event, etc.
    Private m_sOwnerID As String = ""      'course code, service code, event code, etc.
    Private m_i64ID As Int64 = -1       'entity record ID, 
    Private m_i64SharedLink As Int64 = -1  'used for shared views.
    Private m_bLoaded As Boolean = False

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="NodeType">Node type in the Zallevia Tree, e.g., Course, Service, ...</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NodeType As NodeType)
        ' Passes -1 for both ID and SharedLink, so a type-only node has no record and no shared
        ' link.
        Me.New(NodeType, -1, -1)
    End Sub

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="NodeType">Node type in the Zallevia Tree, e.g., Course, Service, ...</param>
    ''' <param name="ID">Entity Record ID</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NodeType As NodeType, ByVal ID As Int64)
        Me.New(NodeType, ID, -1)
    End Sub

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="NodeType">Node type in the Zallevia Tree, e.g., Course, Service, ...</param>
    ''' <param name="ID">Entity Record ID</param>
    ''' <param name="SharedLink">ID of a Shared node</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NodeType As NodeType, ByVal ID As Int64, ByVal SharedLink As Int64)
        ' This overload never sets OwnerID, so it keeps its initial empty string.
        m_NodeType = NodeType
        m_i64ID = ID
        m_i64SharedLink = SharedLink
    End Sub

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="NodeType">Node type in the Zallevia Tree, e.g., Course, Service, ...</param>
    ''' <param name="ID">Entity Record ID</param>
    ''' <param name="OwnerID">Code column value</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NodeType As NodeType, ByVal ID As Int64, ByVal OwnerID As String)
        m_NodeType = NodeType
        m_i64ID = ID
        ' Trim drops leading and trailing spaces, so a padded code value such as " ABC " is stored
        ' as "ABC". Trim also turns Nothing into an empty string.
        m_sOwnerID = Trim(OwnerID)
    End Sub

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="NodeType">Node type in the Zallevia Tree, e.g., Course, Service, ...</param>
    ''' <param name="ID">TypeEntity Record ID</param>
    ''' <param name="OwnerID">Code column value</param>
    ''' <param name="SharedLink">ID of a Shared node</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NodeType As NodeType, ByVal ID As Int64, ByVal OwnerID As String, ByVal SharedLink As Int64)
        m_NodeType = NodeType
        m_i64ID = ID
        m_sOwnerID = Trim(OwnerID)
        m_i64SharedLink = SharedLink
    End Sub

    ''' <summary>
    ''' Node type in the Zallevia Tree, e.g., Course, Service, ...
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NodeType() As NodeType
        Get
            Return m_NodeType
        End Get
        Set(ByVal Value As NodeType)
            m_NodeType = Value
        End Set
    End Property

    ''' <summary>
    ''' Entity Record ID
    ''' </summary>
    ''' <value></value>
    ''' <returns>Int64</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ID() As Int64
        Get
            Return m_i64ID
        End Get
    End Property

    ''' <summary>
    ''' ID of a Shared node
    ''' </summary>
    ''' <value></value>
    ''' <returns>Int64</returns>
    ''' <remarks></remarks>
    Public Property SharedLink() As Int64
        Get
            Return m_i64SharedLink
        End Get
        Set(ByVal Value As Int64)
            m_i64SharedLink = Value
        End Set
    End Property

    ''' <summary>
    ''' Codes Column value
    ''' </summary>
    ''' <value></value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OwnerID() As String
        Get
            Return m_sOwnerID
        End Get
    End Property

    ''' <summary>
    ''' True if the node has been loaded with child items
    ''' </summary>
    ''' <value></value>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Property Loaded() As Boolean
        Get
            Return m_bLoaded
        End Get
        Set(ByVal Value As Boolean)
            ' Starts False. The code that fills in the children sets it, so a node is not loaded
            ' twice.
            m_bLoaded = value
        End Set
    End Property

End Class

''' <summary>
''' Class that identifies an item (node) in the Zallevia Tree object
''' </summary>
''' <remarks></remarks>
Public Class TreeNodeInfo
    Inherits NodeInfo
    Private m_oNode As UltraTreeNode    'specific tree node

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="NodeType">Node type in the Zallevia Tree, e.g., Course, Service, ...</param>
    ''' <param name="ID">Entity Record ID</param>
    ''' <param name="OwnerID">Code column value</param>
    ''' <param name="SharedLink">ID of a Shared node</param>
    ''' <param name="Node">UltraTreeNode object</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NodeType As NodeType, ByVal ID As Int64, ByVal OwnerID As String, ByVal SharedLink As Int64, ByVal Node As UltraTreeNode)
        MyBase.New(NodeType, ID, OwnerID, SharedLink)
        m_oNode = Node
    End Sub

    ''' <summary>
    ''' UltraTreeNode object
    ''' </summary>
    ''' <value></value>
    ''' <returns>UltraTreeNode</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Node() As UltraTreeNode
        Get
            Return m_oNode
        End Get
    End Property

    ''' <summary>
    ''' Entity Record ID
    ''' </summary>
    ''' <value></value>
    ''' <returns>Int64</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EntityID() As Int64
        Get
            ' This is the ID of the nearest Service node at or above this node. It is not this
            ' node's own ID unless this node is itself a Service.
            Return GetNodeID(NodeType.Service)
        End Get
    End Property


    Public ReadOnly Property ViewCategoryID() As Int64
        Get
            Return GetNodeID(NodeType.ViewFolder)
        End Get
    End Property
    ''' <summary>
    ''' Return the ID for any parent node
    ''' </summary>
    ''' <param name="NodeType">Node type in the Zallevia Tree, e.g., Course, Service, ...</param>
    ''' <value></value>
    ''' <returns>Int64</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property GetNodeID(ByVal NodeType As NodeType) As Int64
        Get
            ' A TreeNodeInfo with no tree node attached gives -1, the same result as "no ancestor
            ' of that type".
            If m_oNode Is Nothing Then
                Return -1
            Else
                Dim oParent As UltraTreeNode
                Dim oNode As NodeInfo
                ' The search starts at this node, not at its parent. A node of the requested type
                ' therefore returns its own ID.
                oParent = m_oNode
                Do While oParent IsNot Nothing
                    ' Every node from here up to the root must carry a NodeInfo in its Tag. Any
                    ' other object makes CType throw, and an empty Tag fails on the next line.
                    oNode = CType(oParent.Tag, NodeInfo)
                    ' The nearest match wins. With ViewFolder nested in ViewFolder, the inner
                    ' folder's ID is returned.
                    If oNode.NodeType = NodeType Then
                        Return oNode.ID
                    End If
                    oParent = oParent.Parent
                Loop
                ' The root was passed without finding the type.
                Return -1
            End If
        End Get
    End Property

End Class
