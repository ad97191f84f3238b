Imports ActiproSoftware.SyntaxEditor

''' <summary>
''' Outlining for CSS: each rule's { } block and each /* */ comment, which folds to "/**/".
''' </summary>
Public Class SemanticCssParser
    Inherits SemanticDefaultParser

#Region " Public Properties "
    Public Overrides ReadOnly Property AutomaticOutliningSupportType() As AutomaticOutliningSupportType
        Get
            ' Full asks the editor to outline automatically, calling GetTokenOutliningAction for
            ' tokens and SetOutliningNodeCollapsedText for nodes.
            Return AutomaticOutliningSupportType.Full
        End Get
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Only these four token keys set an action; for any other token the ByRef arguments keep their
    ''' passed values, so no node starts or ends. Peek reads the token without moving the stream.
    ''' </summary>
    Public Overrides Sub GetTokenOutliningAction(ByVal tokenStream As TokenStream, ByRef outliningKey As String, ByRef tokenAction As OutliningNodeAction)
        Select Case tokenStream.Peek().Key
            Case "OpenCurlyBraceToken"
                outliningKey = "RuleBlock"
                tokenAction = OutliningNodeAction.Start
            Case "CloseCurlyBraceToken"
                outliningKey = "RuleBlock"
                tokenAction = OutliningNodeAction.End
            Case "MultiLineCommentStartToken"
                outliningKey = "MultiLineComment"
                tokenAction = OutliningNodeAction.Start
            Case "MultiLineCommentEndToken"
                outliningKey = "MultiLineComment"
                tokenAction = OutliningNodeAction.End
        End Select
    End Sub

    Public Overrides Sub SetOutliningNodeCollapsedText(ByVal node As OutliningNode)
        Dim tokens As TokenCollection = node.Document.Tokens
        If tokens(tokens.IndexOf(node.StartOffset)).Key = "MultiLineCommentStartToken" Then node.CollapsedText = "/**/"
    End Sub
#End Region
End Class
