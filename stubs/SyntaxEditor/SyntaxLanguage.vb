' Stands in for the languages of ActiproSoftware.SyntaxEditor (SyntaxLanguage, its lexer and XML definition,
' auto-replace entries, triggers and the SemanticDefaultParser base of outlining parsers).
Imports System.Xml
Imports System.Text.RegularExpressions

Namespace ActiproSoftware.SyntaxEditor

    Public Enum AutomaticOutliningSupportType
        None
        Full
    End Enum

    ''' <summary>
    ''' A language read from a plain XML file:
    ''' <code>
    ''' &lt;Language Key="VB.NET" CaseSensitive="False" WordChars=""&gt;
    '''   &lt;Words Key="ReservedWordToken"&gt;As Dim If Then&lt;/Words&gt;          words (space-separated) and their token key
    '''   &lt;Symbols Key="OperatorToken"&gt;= &amp;lt;&amp;gt; +&lt;/Symbols&gt;       literal symbols and their token key
    '''   &lt;Span Start="'" StartKey="CommentStartToken" Key="CommentDefaultToken"
    '''         End="" EndKey="CommentEndToken" UrlKey="CommentURLToken" Escape=""/&gt;
    '''   &lt;Trigger Key="MemberListTrigger" Char="."/&gt;
    ''' &lt;/Language&gt;
    ''' </code>
    ''' The lexer takes the longest Symbols or Span start at each place (one ending in a letter only where no letter
    ''' follows), else a run of white space (WhitespaceToken), a word (letters, digits, _ and WordChars: NumberToken when
    ''' it starts with a digit, the Words key when listed, else IdentifierToken) or one other character (DefaultToken).
    ''' A span's text up to End (the end of the line when End is empty; the line end is then the end token) has the
    ''' span's Key, with web addresses in it as UrlKey; Escape makes the next character plain.
    ''' </summary>
    Public Class SyntaxLanguage
        Private m_CaseSensitive As Boolean
        Private m_WordChars As String = ""
        Private m_Words As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        Private m_Rules As New List(Of Rule)
        Friend ReadOnly Triggers As New List(Of Trigger)
        Private Shared ReadOnly UrlPattern As New Regex("(https?://|www\.)\S+", RegexOptions.IgnoreCase)

        Private Class Rule
            Public Start, StartKey, Key, [End], EndKey, UrlKey, Escape As String
            Public IsSpan As Boolean
        End Class

        Friend Sub New(ByVal key As String)
            Me.Key = key
        End Sub

        Public ReadOnly Property Key As String
        Public Property SemanticParser As SemanticDefaultParser
        Public ReadOnly Property AutoReplace As New AutoReplaceEntryCollection

        Friend Shared Function Load(ByVal path As String) As SyntaxLanguage
            Dim xml As New XmlDocument
            xml.Load(path)
            Dim root As XmlElement = xml.DocumentElement
            Dim lang As New SyntaxLanguage(root.GetAttribute("Key"))
            lang.m_CaseSensitive = String.Equals(root.GetAttribute("CaseSensitive"), "True", StringComparison.OrdinalIgnoreCase)
            lang.m_WordChars = root.GetAttribute("WordChars")
            If lang.m_CaseSensitive Then lang.m_Words = New Dictionary(Of String, String())(StringComparer.Ordinal)
            For Each el As XmlElement In root.SelectNodes("*")
                Dim key As String = el.GetAttribute("Key")
                Dim items As String() = el.InnerText.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Select Case el.Name
                    Case "Words"
                        For Each word As String In items
                            lang.m_Words(word) = New String() {key, word}
                        Next
                    Case "Symbols"
                        For Each symbol As String In items
                            lang.m_Rules.Add(New Rule With {.Start = symbol, .StartKey = key})
                        Next
                    Case "Span"
                        lang.m_Rules.Add(New Rule With {.IsSpan = True, .Key = key, .Start = el.GetAttribute("Start"), .StartKey = el.GetAttribute("StartKey"),
                            .End = el.GetAttribute("End"), .EndKey = el.GetAttribute("EndKey"), .UrlKey = el.GetAttribute("UrlKey"), .Escape = el.GetAttribute("Escape")})
                    Case "Trigger"
                        lang.Triggers.Add(New Trigger(key, el.GetAttribute("Char")))
                End Select
            Next
            lang.m_Rules = lang.m_Rules.OrderByDescending(Function(r) r.Start.Length).ToList()
            Return lang
        End Function

        Friend Function IsWordChar(ByVal c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse m_WordChars.IndexOf(c) >= 0
        End Function

        ''' <summary>The language's own spelling of a keyword typed in another case, or Nothing.</summary>
        Friend Function CorrectCase(ByVal word As String) As String
            If m_CaseSensitive OrElse Not m_Words.ContainsKey(word) Then Return Nothing
            Return m_Words(word)(1)
        End Function

        Private Function Matches(ByVal text As String, ByVal pos As Integer, ByVal literal As String) As Boolean
            If literal.Length = 0 OrElse pos + literal.Length > text.Length Then Return False
            If String.Compare(text, pos, literal, 0, literal.Length, If(m_CaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) <> 0 Then Return False
            Dim after As Integer = pos + literal.Length
            Return Not (IsWordChar(literal(literal.Length - 1)) AndAlso after < text.Length AndAlso IsWordChar(text(after)))
        End Function

        Friend Function Lex(ByVal text As String) As List(Of Token)
            Dim tokens As New List(Of Token)
            Dim pos As Integer = 0
            Do While pos < text.Length
                Dim start As Integer = pos
                Dim at As Integer = pos
                Dim rule As Rule = m_Rules.FirstOrDefault(Function(r) Matches(text, at, r.Start))
                If rule IsNot Nothing Then
                    tokens.Add(New Token(Me, rule.StartKey, pos, rule.Start.Length) With {.InSpan = rule.IsSpan})
                    pos += rule.Start.Length
                    If rule.IsSpan Then pos = LexSpan(text, pos, rule, tokens)
                ElseIf Char.IsWhiteSpace(text(pos)) Then
                    Do
                        pos += 1
                    Loop While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
                    tokens.Add(New Token(Me, "WhitespaceToken", start, pos - start, True))
                ElseIf IsWordChar(text(pos)) Then
                    Do
                        pos += 1
                    Loop While pos < text.Length AndAlso IsWordChar(text(pos))
                    Dim word As String = text.Substring(start, pos - start)
                    Dim key As String = "IdentifierToken"
                    If Char.IsDigit(word(0)) Then
                        key = "NumberToken"
                    ElseIf m_Words.ContainsKey(word) Then
                        key = m_Words(word)(0)
                    End If
                    tokens.Add(New Token(Me, key, start, pos - start))
                Else
                    pos += 1
                    tokens.Add(New Token(Me, "DefaultToken", start, 1))
                End If
            Loop
            Return tokens
        End Function

        ''' <summary>Adds the text and end tokens of a span whose start ends at pos; returns the offset after it.</summary>
        Private Function LexSpan(ByVal text As String, ByVal pos As Integer, ByVal rule As Rule, ByVal tokens As List(Of Token)) As Integer
            Dim endAt As Integer = pos, endLength As Integer = 0
            Do While endAt < text.Length
                If rule.Escape.Length > 0 AndAlso text(endAt) = rule.Escape(0) Then
                    endAt += 2
                    Continue Do
                End If
                If rule.End.Length = 0 AndAlso text(endAt) = ControlChars.Lf Then endLength = 1
                If rule.End.Length > 0 AndAlso Matches(text, endAt, rule.End) Then endLength = rule.End.Length
                If endLength > 0 Then Exit Do
                endAt += 1
            Loop
            endAt = Math.Min(endAt, text.Length)
            Dim bodyStart As Integer = pos
            If rule.UrlKey.Length > 0 Then
                For Each url As Match In UrlPattern.Matches(text.Substring(pos, endAt - pos))
                    AddSpanToken(tokens, rule.Key, bodyStart, pos + url.Index)
                    AddSpanToken(tokens, rule.UrlKey, pos + url.Index, pos + url.Index + url.Length).IsUrl = True
                    bodyStart = pos + url.Index + url.Length
                Next
            End If
            AddSpanToken(tokens, rule.Key, bodyStart, endAt)
            If endLength > 0 Then AddSpanToken(tokens, rule.EndKey, endAt, endAt + endLength)
            Return endAt + endLength
        End Function

        Private Function AddSpanToken(ByVal tokens As List(Of Token), ByVal key As String, ByVal start As Integer, ByVal [end] As Integer) As Token
            If [end] <= start Then Return New Token(Me, key, start, 0)
            Dim token As New Token(Me, key, start, [end] - start) With {.InSpan = True}
            tokens.Add(token)
            Return token
        End Function
    End Class

    Public Class Trigger
        Friend ReadOnly Character As String

        Friend Sub New(ByVal key As String, ByVal character As String)
            Me.Key = key
            Me.Character = character
        End Sub

        Public ReadOnly Property Key As String
    End Class

    ''' <summary>A word replaced by another when a character that ends a word is typed after it.</summary>
    Public Class AutoReplaceEntry
        Friend ReadOnly FindText, ReplaceText As String

        Public Sub New(ByVal findText As String, ByVal replaceText As String)
            Me.FindText = findText
            Me.ReplaceText = replaceText
        End Sub
    End Class

    Public Class AutoReplaceEntryCollection
        Inherits List(Of AutoReplaceEntry)
    End Class

    ''' <summary>
    ''' The base of a language's parser. After each change of the text the document asks it, token by token, where
    ''' outlining nodes start and end (when AutomaticOutliningSupportType is not None), for each node's collapsed
    ''' text, and then calls PostParse.
    ''' </summary>
    Public MustInherit Class SemanticDefaultParser
        Public Overridable ReadOnly Property AutomaticOutliningSupportType As AutomaticOutliningSupportType
            Get
                Return AutomaticOutliningSupportType.None
            End Get
        End Property

        Public Overridable Sub GetTokenOutliningAction(ByVal tokenStream As TokenStream, ByRef outliningKey As String, ByRef tokenAction As OutliningNodeAction)
        End Sub

        Public Overridable Sub PostParse(ByVal document As Document, ByVal modification As DocumentModification)
        End Sub

        Public Overridable Sub SetOutliningNodeCollapsedText(ByVal node As OutliningNode)
        End Sub
    End Class
End Namespace
