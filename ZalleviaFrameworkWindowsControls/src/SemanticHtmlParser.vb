Imports ActiproSoftware.SyntaxEditor

''' <summary>
''' Outlining for HTML: each element from its start tag to the matching end tag (not empty elements such as br or
''' img, self-closed tags or declarations such as !DOCTYPE), and each comment, which folds to "&lt;!----&gt;".
''' </summary>
Public Class SemanticHtmlParser
    Inherits SemanticDefaultParser

#Region " Private Variables "
    Private Shared ReadOnly EmptyElements As String() = {"area", "base", "br", "col", "hr", "img", "input", "link", "meta", "param"}
#End Region

#Region " Public Properties "
    Public Overrides ReadOnly Property AutomaticOutliningSupportType() As AutomaticOutliningSupportType
        Get
            Return AutomaticOutliningSupportType.Full
        End Get
    End Property
#End Region

#Region " Public Methods "
    Public Overrides Sub GetTokenOutliningAction(ByVal tokenStream As TokenStream, ByRef outliningKey As String, ByRef tokenAction As OutliningNodeAction)
        Dim key As String = tokenStream.Read().Key
        Select Case key
            Case "CommentStartToken"
                outliningKey = "Comment"
                tokenAction = OutliningNodeAction.Start
            Case "CommentEndToken"
                outliningKey = "Comment"
                tokenAction = OutliningNodeAction.End
            Case "StartTagStartToken", "EndTagStartToken"
                ' The tag's text (name and attributes) follows the "<" or "</".
                Dim tag As Token = tokenStream.Peek()
                If tag Is Nothing OrElse tag.Key <> "TagToken" Then Return
                Dim text As String = tokenStream.Document.GetTokenText(tag).Trim()
                Dim name As String = text.Split(" "c, ControlChars.Tab, ControlChars.Lf, "/"c)(0).ToLower()
                If name.Length = 0 OrElse Not Char.IsLetter(name(0)) OrElse Array.IndexOf(EmptyElements, name) >= 0 OrElse text.EndsWith("/") Then Return
                outliningKey = "Element:" & name
                tokenAction = If(key = "EndTagStartToken", OutliningNodeAction.End, OutliningNodeAction.Start)
        End Select
    End Sub

    Public Overrides Sub SetOutliningNodeCollapsedText(ByVal node As OutliningNode)
        Dim tokens As TokenCollection = node.Document.Tokens
        If tokens(tokens.IndexOf(node.StartOffset)).Key = "CommentStartToken" Then node.CollapsedText = "<!---->"
    End Sub
#End Region
End Class
