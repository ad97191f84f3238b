' Stand-in for Infragistics.Win.UltraWinTree.UltraTreeNode (Infragistics NetAdvantage): a Windows Forms tree node
' whose Parent is typed as an UltraTreeNode.
Namespace Infragistics.Win.UltraWinTree

    Public Class UltraTreeNode
        Inherits TreeNode

        Public Shadows ReadOnly Property Parent() As UltraTreeNode
            Get
                Return TryCast(MyBase.Parent, UltraTreeNode)
            End Get
        End Property
    End Class

End Namespace
