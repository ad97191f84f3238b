Imports ActiproSoftware.SyntaxEditor
Imports System.Reflection
Imports System.ComponentModel

''' <summary>
''' Base for editor parsers. Subclasses supply auto-replace entries and method tooltips, and
''' property tooltips are built here.
''' </summary>
Public MustInherit Class ZalleviaSemanticDefaultParser
    Inherits SemanticDefaultParser

    Public MustOverride Sub AddAutoReplaceKeys(ByVal lang As SyntaxLanguage)
    Public MustOverride Function GetMethodIntellipromptDescription(ByVal methodInfo As MethodInfo, ByVal type As Type, ByVal sItem As String) As String
    Public Overridable Function GetKeywordXMLMarkup(Optional ByVal Start As Boolean = True) As String
        If Start = True Then
            Return "<span style=""color: Blue;"">" 'Keyword
        Else
            Return "</span>"
        End If
    End Function
    ''' <summary>
    ''' The description is looked up by the name sItem on Type, and propInfo only supplies the
    ''' type name. For a String property Name described as "Caption", this gives
    ''' &lt;b&gt;Name&lt;/b&gt;&lt;span style="color: Blue;"&gt; As
    ''' &lt;/span&gt;System.String&lt;br/&gt;&lt;br/&gt;Caption. With no DescriptionAttribute,
    ''' the line breaks are left out.
    ''' </summary>
    Public Overridable Function GetPropertyIntellipromptDescription(ByVal propInfo As PropertyInfo, ByVal Type As Type, ByVal sItem As String) As String
        Dim sReturn As String
        sReturn = ""
        ' START USING PropertyDescriptor METHOD
        Dim descriptor As PropertyDescriptor = TypeDescriptor.GetProperties(Type)(sItem)
        ' The descriptor is Nothing when Type has no property named sItem, and the result then
        ' has only the name and type.
        If Not descriptor Is Nothing Then
            Dim ac As AttributeCollection = descriptor.Attributes
            If Not ac Is Nothing Then
                Dim da As DescriptionAttribute
                da = CType(ac(GetType(DescriptionAttribute)), DescriptionAttribute)
                If Not da Is Nothing Then sReturn = da.Description
            End If
        End If
        ' END USING PropertyDescriptor METHOD
        sReturn = "<b>" & sItem & "</b>" & GetKeywordXMLMarkup(True) & " As " & GetKeywordXMLMarkup(False) & propInfo.PropertyType.ToString() & _
            IIf(sReturn.Length = 0, "", "<br/><br/>").ToString() & sReturn
        Return sReturn
    End Function
End Class


Public Class SemanticCSharpParser
    Inherits ZalleviaSemanticDefaultParser

    ''' <summary>Gets a value indicating what type of regions are automatically created.</summary>
    Public Overrides ReadOnly Property AutomaticOutliningSupportType() As AutomaticOutliningSupportType
        Get
            ' Automatically create #region blocks
            Return AutomaticOutliningSupportType.Full
        End Get
    End Property

    ''' <summary>Retrieves the outlining information for the specified token.</summary>
    ''' <param name="tokenStream">The peekable <see cref="TokenStream"/> that can be used to retrieve the token to analyze as well as subsequent tokens.</param>
    ''' <param name="outliningKey">A unique <see cref="String"/> that identifies the type of node to create.</param>
    ''' <param name="tokenAction">One or more <see cref="OutliningNodeAction"/> flags that specify how the token should affect the outlining hierarchy.</param>
    Public Overrides Sub GetTokenOutliningAction(ByVal tokenStream As TokenStream, ByRef outliningKey As String, ByRef tokenAction As OutliningNodeAction)
        ' Peek does not consume the token. Tokens not listed leave outliningKey and
        ' tokenAction unchanged.
        Dim token As Token = tokenStream.Peek()
        Select Case token.Key
            Case "OpenCurlyBraceToken"
                outliningKey = "CodeBlock"
                tokenAction = OutliningNodeAction.Start
            Case "CloseCurlyBraceToken"
                outliningKey = "CodeBlock"
                tokenAction = OutliningNodeAction.End
            Case "MultiLineCommentStartToken"
                outliningKey = "MultiLineComment"
                tokenAction = OutliningNodeAction.Start
            Case "MultiLineCommentEndToken"
                outliningKey = "MultiLineComment"
                tokenAction = OutliningNodeAction.End
            Case "XMLCommentStartToken"
                outliningKey = "XMLComment"
                tokenAction = OutliningNodeAction.Start
            Case "XMLCommentEndToken"
                outliningKey = "XMLComment"
                tokenAction = OutliningNodeAction.End
            Case "RegionPreProcessorDirectiveStartToken"
                outliningKey = "RegionPreProcessorDirective"
                tokenAction = OutliningNodeAction.Start
            ' The end token must use the same key as the start token for the pair to close,
            ' and PostParse collapses by this key.
            Case "EndRegionPreProcessorDirectiveStartToken"
                outliningKey = "RegionPreProcessorDirective"
                tokenAction = OutliningNodeAction.End
        End Select
    End Sub

    ''' <summary>
    ''' Parses the token stream in the <see cref="DocumentModification"/> and caches any necessary semantic data in the specified <see cref="Document"/>.
    ''' </summary>
    ''' <param name="document">The associated <see cref="Document"/>.</param>
    ''' <param name="modification">The <see cref="DocumentModification">modifications</see> that occurred during the parse operation.</param>
    Public Overrides Sub PostParse(ByVal document As Document, ByVal modification As DocumentModification)
        ' When the document reports outlining collapsed, only #region nodes fold. Braced
        ' blocks and comments stay expanded.
        If modification.HasFlag(ActiproSoftware.SyntaxEditor.DocumentModificationFlags.OutliningCollapsed) Then
            document.Outlining.RootNode.CollapseDescendants("RegionPreProcessorDirective")
        End If
    End Sub

    ''' <summary>Sets a custom <see cref="OutliningNode.CollapsedText"/>.</summary>
    ''' <param name="node">The <see cref="OutliningNode"/> to set custom collapsed text for.</param>
    Public Overrides Sub SetOutliningNodeCollapsedText(ByVal node As OutliningNode)
        Dim index As Integer

        ' Get the token list
        Dim tokens As TokenCollection = node.Document.Tokens

        ' Find the index of the token are the start offset
        index = tokens.IndexOf(node.StartOffset)

        ' Handle certain code comments
        Select Case tokens(index).Key
            ' XML doc comments fold to the same placeholder as block comments.
            Case "MultiLineCommentStartToken", "XMLCommentStartToken"
                node.CollapsedText = "/**/"
            Case "RegionPreProcessorDirectiveStartToken"
                ' Initialize the text
                Dim text As String = String.Empty

                ' Loop through each token until you reach the end
                index += 1
                While index < tokens.Count
                    If tokens(index).Key = "PreProcessorDirectiveEndToken" Then
                        Exit While
                    End If
                    text &= tokens.Document.GetTokenText(tokens(index))
                    index += 1
                End While

                ' Update the collapsed text
                node.CollapsedText = (text.Trim())
        End Select
    End Sub

    ''' <summary>
    ''' Corrects these typos as they are typed.
    ''' </summary>
    Public Overrides Sub AddAutoReplaceKeys(ByVal lang As SyntaxLanguage)
        lang.AutoReplace.AddRange(New AutoReplaceEntry() { _
            New AutoReplaceEntry("itn", "int"), _
            New AutoReplaceEntry("fro", "for"), _
            New AutoReplaceEntry("stirng", "string") _
        })
    End Sub

    ''' <summary>
    ''' Method tooltips are always empty for C#.
    ''' </summary>
    Public Overrides Function GetMethodIntellipromptDescription(ByVal methodInfo As MethodInfo, ByVal type As Type, ByVal sItem As String) As String
        Return ""
    End Function
End Class

''' <summary>
''' Derives straight from SemanticDefaultParser, so it has none of the auto-replace or tooltip
''' members of the C# parser.
''' </summary>
Public Class SemanticSqlParser
    Inherits SemanticDefaultParser

    ''' <summary>Gets a value indicating what type of regions are automatically created.</summary>
    Public Overrides ReadOnly Property AutomaticOutliningSupportType() As AutomaticOutliningSupportType
        Get
            ' Automatically create #region blocks
            Return AutomaticOutliningSupportType.Full
        End Get
    End Property

    ''' <summary>Retrieves the outlining information for the specified token.</summary>
    ''' <param name="tokenStream">The peekable <see cref="TokenStream"/> that can be used to retrieve the token to analyze as well as subsequent tokens.</param>
    ''' <param name="outliningKey">A unique <see cref="String"/> that identifies the type of node to create.</param>
    ''' <param name="tokenAction">One or more <see cref="OutliningNodeAction"/> flags that specify how the token should affect the outlining hierarchy.</param>
    Public Overrides Sub GetTokenOutliningAction(ByVal tokenStream As TokenStream, ByRef outliningKey As String, ByRef tokenAction As OutliningNodeAction)
        Dim token As Token = tokenStream.Peek()
        Select Case token.Key
            Case "MultiLineCommentStartToken"
                outliningKey = "MultiLineComment"
                tokenAction = OutliningNodeAction.Start
            Case "MultiLineCommentEndToken"
                outliningKey = "MultiLineComment"
                tokenAction = OutliningNodeAction.End
            Case "RegionStartToken"
                outliningKey = "Region"
                tokenAction = OutliningNodeAction.Start
            ' The key must match both the start token's key and the one collapsed in
            ' PostParse.
            Case "EndRegionStartToken"
                outliningKey = "Region"
                tokenAction = OutliningNodeAction.End
        End Select
    End Sub

    ''' <summary>
    ''' Parses the token stream in the <see cref="DocumentModification"/> and caches any necessary semantic data in the specified <see cref="Document"/>.
    ''' </summary>
    ''' <param name="document">The associated <see cref="Document"/>.</param>
    ''' <param name="modification">The <see cref="DocumentModification">modifications</see> that occurred during the parse operation.</param>
    Public Overrides Sub PostParse(ByVal document As Document, ByVal modification As DocumentModification)
        If modification.HasFlag(ActiproSoftware.SyntaxEditor.DocumentModificationFlags.OutliningCollapsed) Then
            document.Outlining.RootNode.CollapseDescendants("Region")
        End If
    End Sub

    ''' <summary>Sets a custom <see cref="OutliningNode.CollapsedText"/>.</summary>
    ''' <param name="node">The <see cref="OutliningNode"/> to set custom collapsed text for.</param>
    Public Overrides Sub SetOutliningNodeCollapsedText(ByVal node As OutliningNode)
        Dim index As Integer


        ' Get the token list
        Dim tokens As TokenCollection = node.Document.Tokens

        ' Find the index of the token are the start offset
        index = tokens.IndexOf(node.StartOffset)

        ' Handle certain code comments
        Select Case tokens(index).Key
            Case "MultiLineCommentStartToken"
                node.CollapsedText = "/**/"
            Case "RegionStartToken"
                ' Initialize the text
                Dim text As String = String.Empty

                ' Loop through each token until you reach the end
                index += 1
                While index < tokens.Count
                    ' The region label is every token up to the comment-string end, or up to
                    ' the end of the document if that token is missing.
                    If tokens(index).Key = "CommentStringEndToken" Then
                        Exit While
                    End If
                    text &= tokens.Document.GetTokenText(tokens(index))
                    index += 1
                End While

                ' Update the collapsed text
                node.CollapsedText = (text.Trim())

        End Select
    End Sub
End Class
