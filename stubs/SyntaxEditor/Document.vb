' Stands in for the document model of ActiproSoftware.SyntaxEditor (Document, tokens, token and text streams,
' outlining): the text of an editor, cut into tokens by its SyntaxLanguage and outlined by the language's parser.
Namespace ActiproSoftware.SyntaxEditor

    Public Enum OutliningMode
        None
        Automatic
    End Enum

    Public Enum OutliningNodeAction
        None
        Start
        [End]
    End Enum

    <Flags()> Public Enum DocumentModificationFlags
        None = 0
        ''' <summary>The whole text was replaced (set or loaded), so the outlining opens collapsed.</summary>
        OutliningCollapsed = 1
    End Enum

    ''' <summary>The text of an editor with its tokens, language and outlining. Line ends are kept as a single LF.</summary>
    Public Class Document
        Private m_Text As String = ""
        Private m_Language As New SyntaxLanguage("PlainText")
        Private m_Tokens As TokenCollection
        Private ReadOnly m_Outlining As OutliningManager
        ''' <summary>The editor showing this document, told of language loads and given text changes.</summary>
        Friend Editor As SyntaxEditor

        Public Sub New()
            m_Outlining = New OutliningManager(Me)
            Update("", DocumentModificationFlags.None)
        End Sub

        Public Property LineModificationMarkingEnabled As Boolean
        ''' <summary>When set, a keyword typed in another case is corrected to the language's spelling.</summary>
        Public Property AutoCaseCorrectEnabled As Boolean

        Public Property Text As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                If Editor Is Nothing Then Update(Normalize(value), DocumentModificationFlags.OutliningCollapsed) Else Editor.Text = value
            End Set
        End Property

        Public ReadOnly Property Language As SyntaxLanguage
            Get
                Return m_Language
            End Get
        End Property

        Public ReadOnly Property Tokens As TokenCollection
            Get
                Return m_Tokens
            End Get
        End Property

        Public ReadOnly Property Outlining As OutliningManager
            Get
                Return m_Outlining
            End Get
        End Property

        Public Function GetTokenText(ByVal token As Token) As String
            Return m_Text.Substring(token.StartOffset, token.Length)
        End Function

        Public Function GetTokenStream(ByVal tokenIndex As Integer) As TokenStream
            Return New TokenStream(m_Tokens, tokenIndex)
        End Function

        Public Function GetTextStream(ByVal offset As Integer) As TextStream
            Return New TextStream(Me, offset)
        End Function

        ''' <summary>
        ''' Loads a language definition file (the plain XML format described in SyntaxLanguage) and lexes the text
        ''' with it. The editor hears of it before (to attach a parser) and after the language is in place.
        ''' The files are not encrypted; encryptionKey is taken for the callers' sake.
        ''' </summary>
        Public Sub LoadLanguageFromXml(ByVal path As String, ByVal encryptionKey As Integer)
            Dim lang As SyntaxLanguage = SyntaxLanguage.Load(path)
            If Editor IsNot Nothing Then Editor.RaiseLanguageEvent(lang, False)
            m_Language = lang
            Update(m_Text, DocumentModificationFlags.None)
            If Editor IsNot Nothing Then Editor.RaiseLanguageEvent(lang, True)
        End Sub

        Friend Shared Function Normalize(ByVal text As String) As String
            Return If(text, "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
        End Function

        ''' <summary>Takes new text: lexes it, rebuilds the outlining and lets the parser see the result.</summary>
        Friend Sub Update(ByVal text As String, ByVal flags As DocumentModificationFlags)
            m_Text = text
            m_Tokens = New TokenCollection(Me, m_Language.Lex(text))
            Dim parser As SemanticDefaultParser = m_Language.SemanticParser
            m_Outlining.Build(parser)
            If parser IsNot Nothing Then parser.PostParse(Me, New DocumentModification(flags))
        End Sub
    End Class

    Public Class DocumentModification
        Private ReadOnly m_Flags As DocumentModificationFlags

        Friend Sub New(ByVal flags As DocumentModificationFlags)
            m_Flags = flags
        End Sub

        Public Function HasFlag(ByVal flag As DocumentModificationFlags) As Boolean
            Return (m_Flags And flag) = flag
        End Function
    End Class

    Public Class Token
        ''' <summary>Set on the tokens of a span (comment, string, directive, tag): no triggers or auto-replace there.</summary>
        Friend InSpan As Boolean
        Friend IsUrl As Boolean

        Friend Sub New(ByVal language As SyntaxLanguage, ByVal key As String, ByVal start As Integer, ByVal length As Integer, Optional ByVal whitespace As Boolean = False)
            Me.Language = language : Me.Key = key : StartOffset = start : Me.Length = length : IsWhitespace = whitespace
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property Language As SyntaxLanguage
        Public ReadOnly Property StartOffset As Integer
        Public ReadOnly Property Length As Integer
        Public ReadOnly Property IsWhitespace As Boolean

        ''' <summary>The offset just past the token.</summary>
        Public ReadOnly Property EndOffset As Integer
            Get
                Return StartOffset + Length
            End Get
        End Property
    End Class

    Public Class TokenCollection
        Inherits ObjectModel.ReadOnlyCollection(Of Token)

        Friend Sub New(ByVal document As Document, ByVal tokens As IList(Of Token))
            MyBase.New(tokens)
            Me.Document = document
        End Sub

        Public ReadOnly Property Document As Document

        ''' <summary>The index of the token holding the offset: 0 before the text, Count at or past its end.</summary>
        Public Overloads Function IndexOf(ByVal offset As Integer) As Integer
            Dim lo As Integer = 0, hi As Integer = Count - 1
            Do While lo <= hi
                Dim mid As Integer = (lo + hi) \ 2
                If Me(mid).EndOffset <= offset Then
                    lo = mid + 1
                ElseIf Me(mid).StartOffset > offset Then
                    hi = mid - 1
                Else
                    Return mid
                End If
            Loop
            Return lo
        End Function
    End Class

    ''' <summary>A cursor over the tokens: Position is the index of the token Peek and Read return next.</summary>
    Public Class TokenStream
        Private ReadOnly m_Tokens As TokenCollection

        Friend Sub New(ByVal tokens As TokenCollection, ByVal position As Integer)
            m_Tokens = tokens
            Me.Position = position
        End Sub

        Public Property Position As Integer

        Public ReadOnly Property Document As Document
            Get
                Return m_Tokens.Document
            End Get
        End Property

        ''' <summary>The token at Position, or Nothing past either end.</summary>
        Public Function Peek() As Token
            Return If(Position >= 0 AndAlso Position < m_Tokens.Count, m_Tokens(Position), Nothing)
        End Function

        Public Function Read() As Token
            Read = Peek()
            Position += 1
        End Function

        ''' <summary>Steps back one token and returns it.</summary>
        Public Function ReadReverse() As Token
            Position -= 1
            Return Peek()
        End Function
    End Class

    ''' <summary>A cursor over the text by character offset, moving token by token.</summary>
    Public Class TextStream
        Private ReadOnly m_Document As Document

        Friend Sub New(ByVal document As Document, ByVal offset As Integer)
            m_Document = document
            Position = offset
        End Sub

        Public Property Position As Integer

        ''' <summary>The token holding Position, or Nothing at the end of the text.</summary>
        Public ReadOnly Property CurrentToken As Token
            Get
                Dim i As Integer = m_Document.Tokens.IndexOf(Position)
                Return If(i < m_Document.Tokens.Count, m_Document.Tokens(i), Nothing)
            End Get
        End Property

        ''' <summary>Moves to the start of the token before the one holding Position.</summary>
        Public Sub GoToPreviousToken()
            Dim i As Integer = m_Document.Tokens.IndexOf(Position) - 1
            Position = If(i >= 0, m_Document.Tokens(i).StartOffset, 0)
        End Sub
    End Class

    Public Class OutliningManager
        Private ReadOnly m_Document As Document
        Private m_Root As OutliningNode

        Friend Sub New(ByVal document As Document)
            m_Document = document
        End Sub

        Public Property Mode As OutliningMode

        Public ReadOnly Property RootNode As OutliningNode
            Get
                Return m_Root
            End Get
        End Property

        ''' <summary>
        ''' In automatic mode, asks the parser for each token whether it starts or ends a node of some key; an end
        ''' closes the innermost open node of its key (and any opened inside it), nodes left open run to the end.
        ''' </summary>
        Friend Sub Build(ByVal parser As SemanticDefaultParser)
            Dim text As String = m_Document.Text
            m_Root = New OutliningNode(m_Document, "", 0, text.Length)
            If Mode <> OutliningMode.Automatic OrElse parser Is Nothing OrElse parser.AutomaticOutliningSupportType = AutomaticOutliningSupportType.None Then Return
            Dim open As New List(Of OutliningNode) From {m_Root}
            Dim tokens As TokenCollection = m_Document.Tokens
            For i As Integer = 0 To tokens.Count - 1
                Dim key As String = Nothing, action As OutliningNodeAction = OutliningNodeAction.None
                parser.GetTokenOutliningAction(m_Document.GetTokenStream(i), key, action)
                If action = OutliningNodeAction.Start Then
                    Dim node As New OutliningNode(m_Document, key, tokens(i).StartOffset, text.Length)
                    open(open.Count - 1).Children.Add(node)
                    open.Add(node)
                ElseIf action = OutliningNodeAction.End Then
                    Dim j As Integer = open.FindLastIndex(Function(n) n.Key = key)
                    If j > 0 Then
                        open(j).EndOffset = tokens(i).EndOffset
                        open.RemoveRange(j, open.Count - j)
                    End If
                End If
            Next
            SetCollapsedText(m_Root, parser)
        End Sub

        Private Shared Sub SetCollapsedText(ByVal node As OutliningNode, ByVal parser As SemanticDefaultParser)
            For Each child As OutliningNode In node.Children
                parser.SetOutliningNodeCollapsedText(child)
                SetCollapsedText(child, parser)
            Next
        End Sub
    End Class

    ''' <summary>A foldable range of the text; the stand-in keeps its state but shows the text unfolded.</summary>
    Public Class OutliningNode
        Friend ReadOnly Key As String
        Friend EndOffset As Integer
        Friend ReadOnly Children As New List(Of OutliningNode)

        Friend Sub New(ByVal document As Document, ByVal key As String, ByVal start As Integer, ByVal endOffset As Integer)
            Me.Document = document : Me.Key = key : StartOffset = start : Me.EndOffset = endOffset
        End Sub

        Public ReadOnly Property Document As Document
        Public ReadOnly Property StartOffset As Integer

        Public Property CollapsedText As String = "..."
        Public Property Expanded As Boolean = True

        ''' <summary>Collapses every node below this one that has the given key.</summary>
        Public Sub CollapseDescendants(ByVal key As String)
            For Each child As OutliningNode In Children
                If child.Key = key Then child.Expanded = False
                child.CollapseDescendants(key)
            Next
        End Sub
    End Class
End Namespace
