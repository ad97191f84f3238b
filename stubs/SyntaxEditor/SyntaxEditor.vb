' Stands in for ActiproSoftware.SyntaxEditor's SyntaxEditor control (Windows Forms): a plain text box (no colouring,
' no folding shown) over a Document. Typing raises OnKeyTyped, the language's triggers (OnTrigger) and auto-replace
' (OnAutoReplacePerformed); Enter raises OnSmartIndent; resting the mouse on a token raises OnTokenMouseHover and
' shows its tooltip; the IntelliPrompt member list is a plain pop-up list.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace ActiproSoftware.SyntaxEditor

    Public Enum SyntaxEditorSplitType
        None
    End Enum

    Public Class SyntaxEditor
        Inherits RichTextBox

        Private m_Document As Document
        Private ReadOnly m_View As EditorView
        Private ReadOnly m_IntelliPrompt As IntelliPrompt
        Private m_Replacing, m_SuppressChar As Boolean
        Private m_KeyData As Keys
        Private WithEvents m_HoverTimer As New Timer With {.Interval = 600}
        Private m_HoverPoint As Point
        Private ReadOnly m_Tip As New ToolTip
        Private Shared s_Images As ImageList

        Public Sub New()
            Multiline = True
            AcceptsTab = True
            WordWrap = False
            DetectUrls = False
            ScrollBars = RichTextBoxScrollBars.Both
            m_View = New EditorView(Me)
            m_IntelliPrompt = New IntelliPrompt(Me)
            Document = New Document
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                m_HoverTimer.Dispose()
                m_Tip.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' Display options of the original control; the stand-in draws no margins, hints or split views.
        Public Property LineNumberMarginVisible As Boolean
        Public Property VerticalScrollBarHintEnabled As Boolean
        Public Property SplitType As SyntaxEditorSplitType

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Document As Document
            Get
                Return m_Document
            End Get
            Set(ByVal value As Document)
                If m_Document IsNot Nothing Then m_Document.Editor = Nothing
                Dim text As String = value.Text
                m_Document = value
                value.Editor = Me
                Me.Text = text
            End Set
        End Property

        <Browsable(False)> Public ReadOnly Property SelectedView As EditorView
            Get
                Return m_View
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property IntelliPrompt As IntelliPrompt
            Get
                Return m_IntelliPrompt
            End Get
        End Property

        ''' <summary>Images for member lists by kind: method 0, property 4, field 8, enum member 16, namespace 22,
        ''' class 26, delegate 30, interface 34, enum 38, structure 42 (a letter on a coloured square).</summary>
        Public Shared ReadOnly Property ReflectionImageList As ImageList
            Get
                If s_Images Is Nothing Then
                    Dim letters As String = "MMMMPPPPFFFFVVVVKKKK  NNNNCCCCDDDDIIIIEEEESSSS"
                    Dim images As New ImageList With {.ImageSize = New Size(16, 16)}
                    For Each letter As Char In letters
                        Dim bmp As New Bitmap(16, 16)
                        Using g As Graphics = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 7, FontStyle.Bold)
                            g.FillRectangle(Brushes.SteelBlue, 1, 1, 14, 14)
                            TextRenderer.DrawText(g, letter, f, New Rectangle(0, 0, 16, 16), Color.White)
                        End Using
                        images.Images.Add(bmp)
                    Next
                    s_Images = images
                End If
                Return s_Images
            End Get
        End Property

        ''' <summary>The text with each line end as one LF, so offsets in the box and the document agree.</summary>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                m_Replacing = True
                Try
                    MyBase.Text = Global.ActiproSoftware.SyntaxEditor.Document.Normalize(value)
                    If m_Document IsNot Nothing AndAlso m_Document.Text <> MyBase.Text Then m_Document.Update(MyBase.Text, DocumentModificationFlags.OutliningCollapsed)
                Finally
                    m_Replacing = False
                End Try
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            Dim current As String = MyBase.Text
            If current.IndexOf(ControlChars.Cr) >= 0 Then
                ' Pasted CR LF line ends: keep one character per line end, the caret where it was.
                Dim caret As Integer = SelectionStart - current.Substring(0, SelectionStart).Count(Function(c) c = ControlChars.Cr)
                MyBase.Text = Global.ActiproSoftware.SyntaxEditor.Document.Normalize(current)
                SelectionStart = caret
                Return
            End If
            If m_Document Is Nothing Then Return
            m_Document.Update(current, If(m_Replacing, DocumentModificationFlags.OutliningCollapsed, DocumentModificationFlags.None))
            m_IntelliPrompt.MemberList.Follow()
            MyBase.OnTextChanged(e)
        End Sub

#Region "Hooks"
        ''' <summary>
        ''' These overridable hooks have empty bodies in this stub and raise no public events, so
        ''' only a subclass that overrides them sees typed keys, triggers, smart indent, token
        ''' hover, auto-replace and language changes; the Actipro control also exposes these as
        ''' events that other code can handle.
        ''' </summary>
        Protected Overridable Sub OnTrigger(ByVal e As TriggerEventArgs)
        End Sub
        Protected Overridable Sub OnKeyTyped(ByVal e As KeyTypedEventArgs)
        End Sub
        Protected Overridable Sub OnSmartIndent(ByVal e As SmartIndentEventArgs)
        End Sub
        Protected Overridable Sub OnTokenMouseHover(ByVal e As TokenMouseEventArgs)
        End Sub
        Protected Overridable Sub OnAutoReplacePerformed(ByVal e As AutoReplaceEventArgs)
        End Sub
        Protected Overridable Sub OnDocumentSyntaxLanguageLoading(ByVal e As SyntaxLanguageEventArgs)
        End Sub
        Protected Overridable Sub OnDocumentSyntaxLanguageLoaded(ByVal e As SyntaxLanguageEventArgs)
        End Sub
        ''' <summary>Raised when the selected member-list item has no description yet.</summary>
        Protected Overridable Sub OnIntelliPromptMemberListItemDescriptionRequested(ByVal e As EventArgs)
        End Sub

        Friend Sub RaiseLanguageEvent(ByVal language As SyntaxLanguage, ByVal loaded As Boolean)
            If loaded Then OnDocumentSyntaxLanguageLoaded(New SyntaxLanguageEventArgs(language)) Else OnDocumentSyntaxLanguageLoading(New SyntaxLanguageEventArgs(language))
        End Sub

        Friend Sub RaiseDescriptionRequested()
            OnIntelliPromptMemberListItemDescriptionRequested(EventArgs.Empty)
        End Sub
#End Region

#Region "Keyboard"
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return (keyData = Keys.Escape AndAlso m_IntelliPrompt.MemberList.Visible) OrElse MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            m_KeyData = e.KeyData
            m_SuppressChar = False
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            If m_IntelliPrompt.MemberList.HandleKey(e.KeyCode) Then
                e.SuppressKeyPress = True
            ElseIf e.KeyData = Keys.Enter Then
                e.SuppressKeyPress = True
                SmartIndent()
            ElseIf e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F24 Then
                OnKeyTyped(New KeyTypedEventArgs(ChrW(0), e.KeyData))
            End If
            m_SuppressChar = e.SuppressKeyPress
        End Sub

        ''' <summary>Inserts a typed character itself so that auto-replace, OnKeyTyped and triggers see it in place.</summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If m_SuppressChar Then e.Handled = True
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) Then Return
            e.Handled = True
            Dim language As SyntaxLanguage = m_Document.Language
            If Not language.IsWordChar(e.KeyChar) Then
                m_IntelliPrompt.MemberList.Hide()
                AutoReplaceWord()
            End If
            m_View.InsertText(e.KeyChar)
            OnKeyTyped(New KeyTypedEventArgs(e.KeyChar, m_KeyData))
            Dim i As Integer = m_Document.Tokens.IndexOf(SelectionStart - 1)
            If i < m_Document.Tokens.Count AndAlso Not m_Document.Tokens(i).InSpan Then
                For Each trigger As Trigger In language.Triggers
                    If trigger.Character = e.KeyChar Then OnTrigger(New TriggerEventArgs(trigger))
                Next
            End If
        End Sub

        ''' <summary>Replaces the word before the caret by its auto-replace entry, or by the keyword's own case.</summary>
        Private Sub AutoReplaceWord()
            Dim caret As Integer = SelectionStart, start As Integer = SelectionStart
            Dim text As String = MyBase.Text
            Do While start > 0 AndAlso m_Document.Language.IsWordChar(text(start - 1))
                start -= 1
            Loop
            If start = caret OrElse m_Document.Tokens(m_Document.Tokens.IndexOf(start)).InSpan Then Return
            Dim word As String = text.Substring(start, caret - start)
            Dim entry As AutoReplaceEntry = m_Document.Language.AutoReplace.Find(Function(a) a.FindText = word)
            Dim replacement As String = If(entry IsNot Nothing, entry.ReplaceText, If(m_Document.AutoCaseCorrectEnabled, m_Document.Language.CorrectCase(word), Nothing))
            If replacement Is Nothing OrElse replacement = word Then Return
            [Select](start, caret - start)
            m_View.InsertText(replacement)
            If entry IsNot Nothing Then OnAutoReplacePerformed(New AutoReplaceEventArgs)
        End Sub

        ''' <summary>Enter: the new line is indented like the current one, as many more levels as OnSmartIndent adds.</summary>
        Private Sub SmartIndent()
            Dim text As String = MyBase.Text
            Dim lineStart As Integer = If(SelectionStart > 0, text.LastIndexOf(ControlChars.Lf, SelectionStart - 1) + 1, 0)
            Dim lead As String = text.Substring(lineStart, SelectionStart - lineStart)
            lead = lead.Substring(0, lead.Length - lead.TrimStart(" "c, ControlChars.Tab).Length)
            Dim e As New SmartIndentEventArgs With {.IndentAmount = lead.Replace("    ", vbTab).Count(Function(c) c = ControlChars.Tab)}
            OnSmartIndent(e)
            Dim unit As String = If(lead.StartsWith(" "), "    ", vbTab)
            m_View.InsertText(vbLf & String.Concat(Enumerable.Repeat(unit, Math.Max(e.IndentAmount, 0))))
        End Sub
#End Region

#Region "Mouse"
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Location = m_HoverPoint Then Return
            m_HoverPoint = e.Location
            m_Tip.Hide(Me)
            m_HoverTimer.Stop()
            m_HoverTimer.Start()
        End Sub

        Private Function TokenAt(ByVal location As Point) As Token
            Dim i As Integer = m_Document.Tokens.IndexOf(GetCharIndexFromPosition(location))
            Return If(i < m_Document.Tokens.Count, m_Document.Tokens(i), Nothing)
        End Function

        Private Sub HoverTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_HoverTimer.Tick
            m_HoverTimer.Stop()
            Dim token As Token = TokenAt(m_HoverPoint)
            If token Is Nothing OrElse token.IsWhitespace Then Return
            Dim args As New TokenMouseEventArgs(token)
            OnTokenMouseHover(args)
            If Not String.IsNullOrEmpty(args.ToolTipText) Then m_Tip.Show(PlainText(args.ToolTipText), Me, m_HoverPoint.X, m_HoverPoint.Y + FontHeight + 4, 8000)
        End Sub

        ''' <summary>A click closes the member list; Ctrl + click on a web address in a comment opens it.</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            m_IntelliPrompt.MemberList.Hide()
            Dim token As Token = TokenAt(e.Location)
            If ModifierKeys = Keys.Control AndAlso token IsNot Nothing AndAlso token.IsUrl Then
                Dim url As String = m_Document.GetTokenText(token)
                Process.Start(If(url.StartsWith("www.", StringComparison.OrdinalIgnoreCase), "http://" & url, url))
            End If
        End Sub

        ''' <summary>Tooltip and description markup (&lt;b&gt;, &lt;span&gt;, &lt;br/&gt;) shown as plain text.</summary>
        Friend Shared Function PlainText(ByVal markup As String) As String
            Return Net.WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(markup, "<br\s*/?>", vbLf, RegexOptions.IgnoreCase), "<[^>]*>", ""))
        End Function
#End Region
    End Class

    Public Class EditorView
        Private ReadOnly m_Editor As SyntaxEditor

        Friend Sub New(ByVal editor As SyntaxEditor)
            m_Editor = editor
            Selection = New Selection(editor)
        End Sub

        Public ReadOnly Property Selection As Selection

        ''' <summary>Replaces the selection with the text and puts the caret after it.</summary>
        Public Sub InsertText(ByVal text As String)
            text = Document.Normalize(text)
            Dim start As Integer = m_Editor.SelectionStart
            m_Editor.SelectedText = text
            m_Editor.Select(start + text.Length, 0)
            m_Editor.Invalidate() ' Mono leaves the lines after a multi-line insert half drawn.
        End Sub
    End Class

    Public Class Selection
        Private ReadOnly m_Editor As SyntaxEditor

        Friend Sub New(ByVal editor As SyntaxEditor)
            m_Editor = editor
        End Sub

        ''' <summary>The first selected offset.</summary>
        Public ReadOnly Property FirstOffset As Integer
            Get
                Return m_Editor.SelectionStart
            End Get
        End Property

        ''' <summary>The offset where the selection ends, at the caret.</summary>
        Public ReadOnly Property EndOffset As Integer
            Get
                Return m_Editor.SelectionStart + m_Editor.SelectionLength
            End Get
        End Property
    End Class

#Region "Event arguments"
    Public Class TriggerEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal trigger As Trigger)
            Me.Trigger = trigger
        End Sub
        Public ReadOnly Property Trigger As Trigger
    End Class

    Public Class KeyTypedEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal keyChar As Char, ByVal keyData As Keys)
            Me.KeyChar = keyChar
            Me.KeyData = keyData
        End Sub
        ''' <summary>The character typed, or character 0 for a function key.</summary>
        Public ReadOnly Property KeyChar As Char
        Public ReadOnly Property KeyData As Keys
    End Class

    Public Class SyntaxLanguageEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal language As SyntaxLanguage)
            Me.Language = language
        End Sub
        Public ReadOnly Property Language As SyntaxLanguage
    End Class

    Public Class SmartIndentEventArgs
        Inherits EventArgs
        ''' <summary>Indent levels for the new line: those of the current line, plus what handlers add.</summary>
        Public Property IndentAmount As Integer
    End Class

    Public Class TokenMouseEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal token As Token)
            Me.Token = token
        End Sub
        Public ReadOnly Property Token As Token
        Public Property ToolTipText As String
    End Class

    Public Class AutoReplaceEventArgs
        Inherits EventArgs
    End Class
#End Region
End Namespace
