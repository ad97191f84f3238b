Imports ActiproSoftware.SyntaxEditor
Imports System.Reflection
Imports System.ComponentModel

''' <summary>
''' Outlining for VB.NET: Namespace, Class, Module, Structure, Interface, Enum, Sub and Function blocks up to their
''' End, and #Region directives, which fold to their label and are collapsed when the document reports outlining
''' collapsed. Also VB typo corrections and method signatures for member-list descriptions.
''' </summary>
Public Class SemanticVBDotNetParser
    Inherits ZalleviaSemanticDefaultParser

#Region " Private Variables "
    Private Shared ReadOnly BlockWords As String() = {"Namespace", "Class", "Module", "Structure", "Interface", "Enum", "Sub", "Function"}
    ' A block word after one of these starts no block (End Sub, Exit Function, Declare Function, As Class ...).
    Private Shared ReadOnly NoBlockBefore As String() = {"End", "Exit", "Declare", "Delegate", "MustOverride", "As", "Auto", "Ansi", "Unicode"}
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
        Dim token As Token = tokenStream.Peek()
        Select Case token.Key
            Case "RegionPreProcessorDirectiveStartToken"
                outliningKey = "RegionPreProcessorDirective"
                tokenAction = OutliningNodeAction.Start
            Case "EndRegionPreProcessorDirectiveStartToken"
                outliningKey = "RegionPreProcessorDirective"
                tokenAction = OutliningNodeAction.End
            Case "ReservedWordToken"
                Dim word As String = tokenStream.Document.GetTokenText(token)
                If String.Equals(word, "End", StringComparison.OrdinalIgnoreCase) Then
                    ' End Sub, End Class ...: the next word names the block that ends.
                    word = Find(BlockWords, Neighbour(tokenStream, 1))
                    If word IsNot Nothing Then
                        outliningKey = word
                        tokenAction = OutliningNodeAction.End
                    End If
                ElseIf Find(BlockWords, word) IsNot Nothing Then
                    ' A block starts at the start of a line or after modifiers such as Public or Shared; after an
                    ' operator or a comma the word starts a lambda, which has no node.
                    Dim before As String = Neighbour(tokenStream, -1)
                    If before = "" OrElse (Char.IsLetter(before(0)) AndAlso Find(NoBlockBefore, before) Is Nothing) Then
                        outliningKey = Find(BlockWords, word)
                        tokenAction = OutliningNodeAction.Start
                    End If
                End If
        End Select
    End Sub

    Public Overrides Sub PostParse(ByVal document As Document, ByVal modification As DocumentModification)
        If modification.HasFlag(DocumentModificationFlags.OutliningCollapsed) Then
            document.Outlining.RootNode.CollapseDescendants("RegionPreProcessorDirective")
        End If
    End Sub

    ''' <summary>A region folds to its label: #Region "Helpers" shows Helpers.</summary>
    Public Overrides Sub SetOutliningNodeCollapsedText(ByVal node As OutliningNode)
        Dim tokens As TokenCollection = node.Document.Tokens
        Dim index As Integer = tokens.IndexOf(node.StartOffset)
        If tokens(index).Key <> "RegionPreProcessorDirectiveStartToken" Then Return
        Dim text As String = String.Empty
        index += 1
        Do While index < tokens.Count AndAlso tokens(index).Key <> "PreProcessorDirectiveEndToken"
            text &= tokens.Document.GetTokenText(tokens(index))
            index += 1
        Loop
        node.CollapsedText = text.Trim().Trim(""""c)
    End Sub

    ''' <summary>
    ''' Corrects these typos as they are typed ("fro" is added by the editor itself).
    ''' </summary>
    Public Overrides Sub AddAutoReplaceKeys(ByVal lang As SyntaxLanguage)
        lang.AutoReplace.AddRange(New AutoReplaceEntry() { _
            New AutoReplaceEntry("stirng", "String"), _
            New AutoReplaceEntry("retrun", "Return"), _
            New AutoReplaceEntry("fucntion", "Function") _
        })
    End Sub

    ''' <summary>
    ''' The method's VB signature: &lt;b&gt;Name&lt;/b&gt;(ByVal x As System.Int32) As System.String, then the
    ''' method's DescriptionAttribute, if any, after a blank line.
    ''' </summary>
    Public Overrides Function GetMethodIntellipromptDescription(ByVal methodInfo As MethodInfo, ByVal type As Type, ByVal sItem As String) As String
        Dim params As New List(Of String)
        For Each p As ParameterInfo In methodInfo.GetParameters()
            params.Add(GetKeywordXMLMarkup(True) & If(p.ParameterType.IsByRef, "ByRef ", "ByVal ") & GetKeywordXMLMarkup(False) & p.Name & _
                GetKeywordXMLMarkup(True) & " As " & GetKeywordXMLMarkup(False) & p.ParameterType.ToString().TrimEnd("&"c))
        Next
        Dim sReturn As String = "<b>" & sItem & "</b>(" & String.Join(", ", params.ToArray()) & ")"
        If methodInfo.ReturnType IsNot GetType(Void) Then
            sReturn &= GetKeywordXMLMarkup(True) & " As " & GetKeywordXMLMarkup(False) & methodInfo.ReturnType.ToString()
        End If
        Dim da As DescriptionAttribute = CType(Attribute.GetCustomAttribute(methodInfo, GetType(DescriptionAttribute)), DescriptionAttribute)
        If da IsNot Nothing AndAlso da.Description.Length > 0 Then sReturn &= "<br/><br/>" & da.Description
        Return sReturn
    End Function
#End Region

#Region " Private Methods "
    Private Shared Function Find(ByVal words As String(), ByVal word As String) As String
        For Each w As String In words
            If String.Equals(w, word, StringComparison.OrdinalIgnoreCase) Then Return w
        Next
        Return Nothing
    End Function

    ''' <summary>The text of the nearest token in the direction (1 or -1) that is not white space, or "" where the
    ''' line ends first.</summary>
    Private Shared Function Neighbour(ByVal tokenStream As TokenStream, ByVal direction As Integer) As String
        Do
            tokenStream.Position += direction
            Dim token As Token = tokenStream.Peek()
            If token Is Nothing Then Return ""
            Dim text As String = tokenStream.Document.GetTokenText(token)
            If text.Contains(ControlChars.Lf) Then Return ""
            If Not token.IsWhitespace Then Return text
        Loop
    End Function
#End Region
End Class
