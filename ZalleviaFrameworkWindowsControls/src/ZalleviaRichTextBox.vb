' Wraps a RichTextBox in a data-bound field control and adds a formatting toolbar that acts on the
' current selection. Most members pass straight through to the inner box. Value maps the bound
' value to either the RTF markup or the plain text, chosen by ValueSource at the moment of each
' call. Every TextChanged copies the current content into MyBase.Value and sets m_bNewTypedValue.
' Layout handlers place the inner panel beside the label, so set ValueSource before assigning
' Value, because the getter, setter and TextChanged handler all switch on it.
Imports System.ComponentModel
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application

<System.ComponentModel.ToolboxItem(True), ToolboxBitmap(GetType(ZalleviaRichTextBox), "Zallevia.Framework.WindowsControls.ZalleviaRichTextBox.bmp")> Public Class ZalleviaRichTextBox
    Inherits ZalleviaDataFieldControlBase
#Region "Data Members"

    ''' <summary>
    ''' Becomes True the first time MultiLine is set to True and stays True, so the default of
    ''' vertical scrollbars is forced only once and later MultiLine changes keep whatever ScrollBars
    ''' value has been set.
    ''' </summary>
    Private m_bDefaultRichTextBoxScrollBar As Boolean = False

#End Region

#Region "Component Designer generated code"
    ''' <summary>
    ''' Chooses which form of the box's content is the bound value: the plain Text or the Rtf
    ''' markup.
    ''' </summary>
    Public Enum RichTextBoxValueSource
        Text
        RichText
    End Enum
    ''' <summary>
    ''' Defaults to RichText, so Value reads and writes RTF markup unless a caller switches it.
    ''' </summary>
    Private m_ValueSource As RichTextBoxValueSource = RichTextBoxValueSource.RichText
    ''' <summary>
    ''' Set by the Value setter when the assigned string contained Environment.NewLine; while True,
    ''' the getter turns each vbLf back into Environment.NewLine.
    ''' </summary>
    Private m_bHasEnvironmentNewLine As Boolean = False


    <Browsable(True)> _
   <Category("Zallevia")> _
   Public Overridable Property ValueSource() As RichTextBoxValueSource
        Get
            Return m_ValueSource
        End Get
        Set(ByVal Value As RichTextBoxValueSource)
            ' Changing the source does not refresh MyBase.Value; the new choice takes effect at
            ' the next TextChanged or Value assignment.
            m_ValueSource = Value
        End Set
    End Property
    <Browsable(True)> _
           <Category("Zallevia")> _
    Public Property Lines() As String()
        Get
            ' Setting Lines replaces the box's text, and the resulting TextChanged writes the new
            ' content into the bound value.
            Return RichTextBox.Lines
        End Get
        Set(ByVal Value As String())
            RichTextBox.Lines = Value
        End Set
    End Property
    <Browsable(True)> _
           <Category("Zallevia")> _
    Public Property MultiLine() As Boolean
        Get
            Return RichTextBox.MultiLine
        End Get
        Set(ByVal Value As Boolean)
            RichTextBox.MultiLine = Value
            ' Only the first switch to multi-line forces vertical scrollbars. For example, if
            ' ScrollBars is set to None and MultiLine is then set to True for the first time, the
            ' result is Vertical, so set MultiLine before ScrollBars.
            If Value = True AndAlso m_bDefaultRichTextBoxScrollBar = False Then
                m_bDefaultRichTextBoxScrollBar = True
                RichTextBox.ScrollBars = RichTextBoxScrollBars.Vertical
            End If
        End Set
    End Property
    <Browsable(True)> _
                   <Category("Zallevia")> _
    Public Property ScrollBars() As RichTextBoxScrollBars
        Get
            Return RichTextBox.ScrollBars
        End Get
        Set(ByVal Value As RichTextBoxScrollBars)
            RichTextBox.ScrollBars = Value
        End Set
    End Property
    ''' <summary>
    ''' The LoadFile overloads replace the box's whole content, and the TextChanged that follows
    ''' updates the bound value.
    ''' </summary>
    Public Sub LoadFile(ByVal Path As String)
        RichTextBox.LoadFile(Path)
    End Sub
    Public Sub LoadFile(ByVal Data As System.IO.Stream, ByVal Type As RichTextBoxStreamType)
        RichTextBox.LoadFile(Data, Type)
    End Sub
    ''' <summary>
    ''' Data is a file path here, as the matching RichTextBox overload expects.
    ''' </summary>
    Public Sub LoadFile(ByVal Data As String, ByVal Type As RichTextBoxStreamType)
        RichTextBox.LoadFile(Data, Type)
    End Sub
    Public Sub SaveFile(ByVal Path As String)
        RichTextBox.SaveFile(Path)
    End Sub
    Public Sub SaveFile(ByVal Data As System.IO.Stream, ByVal Type As RichTextBoxStreamType)
        RichTextBox.SaveFile(Data, Type)
    End Sub
    Public Sub SaveFile(ByVal Data As String, ByVal Type As RichTextBoxStreamType)
        RichTextBox.SaveFile(Data, Type)
    End Sub
    Public Sub Redo()
        RichTextBox.Redo()
    End Sub
    ''' <summary>
    ''' Brackets are needed because Select is a Visual Basic keyword.
    ''' </summary>
    Public Sub [Select](ByVal Start As Integer, ByVal Length As Integer)
        RichTextBox.Select(Start, Length)
    End Sub
    Public Sub [Select]()
        RichTextBox.Select()
    End Sub
    Public Sub SelectAll()
        RichTextBox.SelectAll()
    End Sub
    ''' <summary>
    ''' These selection members are hidden from the property grid and shown as read-only there, but
    ''' code can still assign them through their setters.
    ''' </summary>
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectedRtf() As String
        Get
            Return RichTextBox.SelectedRtf

        End Get
        Set(ByVal Value As String)
            RichTextBox.SelectedRtf = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectedText() As String
        Get
            Return RichTextBox.SelectedText
        End Get
        Set(ByVal Value As String)
            RichTextBox.SelectedText = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionAlignment() As HorizontalAlignment
        Get
            Return RichTextBox.SelectionAlignment
        End Get
        Set(ByVal Value As HorizontalAlignment)
            RichTextBox.SelectionAlignment = Value
        End Set
    End Property

    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionBullet() As Boolean
        Get
            Return RichTextBox.SelectionBullet
        End Get
        Set(ByVal Value As Boolean)
            RichTextBox.SelectionBullet = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionCharOffset() As Integer
        Get
            Return RichTextBox.SelectionCharOffset
        End Get
        Set(ByVal Value As Integer)
            RichTextBox.SelectionCharOffset = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionColor() As Drawing.Color
        Get
            Return RichTextBox.SelectionColor
        End Get
        Set(ByVal Value As Drawing.Color)
            RichTextBox.SelectionColor = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionFont() As Font
        Get
            Return RichTextBox.SelectionFont
        End Get
        Set(ByVal Value As Font)
            RichTextBox.SelectionFont = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionHangingIndent() As Integer
        Get
            Return RichTextBox.SelectionHangingIndent
        End Get
        Set(ByVal Value As Integer)
            RichTextBox.SelectionHangingIndent = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionProtected() As Boolean
        Get
            Return RichTextBox.SelectionProtected
        End Get
        Set(ByVal Value As Boolean)
            RichTextBox.SelectionProtected = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionRightIndent() As Integer
        Get
            Return RichTextBox.SelectionRightIndent
        End Get
        Set(ByVal Value As Integer)
            RichTextBox.SelectionRightIndent = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionStart() As Integer
        Get
            Return RichTextBox.SelectionStart
        End Get
        Set(ByVal Value As Integer)
            RichTextBox.SelectionStart = Value
        End Set
    End Property

    <Browsable(False), [ReadOnly](True)> _
Public Property SelectionTabs() As Integer()
        Get
            Return RichTextBox.SelectionTabs
        End Get
        Set(ByVal Value As Integer())
            RichTextBox.SelectionTabs = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the selection holds text, objects or several characters, and has no setter.
    ''' </summary>
    <Browsable(False), [ReadOnly](True)> _
Public ReadOnly Property SelectionType() As RichTextBoxSelectionTypes
        Get
            Return RichTextBox.SelectionType
        End Get

    End Property
    Public Sub Undo()
        RichTextBox.Undo()
    End Sub

    <Browsable(True)> _
<Category("Zallevia")> _
 Public Property WordWrap() As Boolean
        Get
            Return RichTextBox.WordWrap
        End Get
        Set(ByVal Value As Boolean)
            RichTextBox.WordWrap = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept out of the property grid, so zoom can only be set from code.
    ''' </summary>
    <Browsable(False)> _
Public Property ZoomFactor() As Single
        Get
            Return RichTextBox.ZoomFactor
        End Get
        Set(ByVal Value As Single)
            RichTextBox.ZoomFactor = Value
        End Set
    End Property
    <Browsable(True)> _
                   <Category("Zallevia")> _
    Public Property AutoSize() As Boolean

        Get
            Return RichTextBox.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            RichTextBox.AutoSize = Value
        End Set
    End Property
    <Browsable(True)> _
           <Category("Zallevia")> _
    Public Property AutoWordSelection() As Boolean
        Get
            Return RichTextBox.AutoWordSelection
        End Get
        Set(ByVal Value As Boolean)
            RichTextBox.AutoWordSelection = Value
        End Set
    End Property
    <Browsable(True)> _
                   <Category("Zallevia")> _
    Public Property BorderStyle() As BorderStyle

        Get
            Return RichTextBox.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            RichTextBox.BorderStyle = Value
        End Set
    End Property
    ''' <summary>
    ''' Carries no Browsable or Category attribute, unlike its neighbours.
    ''' </summary>
    Public Property BulletIndent() As Integer
        Get
            Return RichTextBox.BulletIndent
        End Get
        Set(ByVal Value As Integer)
            RichTextBox.BulletIndent = Value
        End Set
    End Property
    ''' <summary>
    ''' The Can... properties only report the inner box's state and have no setter.
    ''' </summary>
    <Browsable(True)> _
                   <Category("Zallevia")> _
    Public ReadOnly Property CanRedo() As Boolean
        Get
            Return RichTextBox.CanRedo
        End Get


    End Property
    <Browsable(True)> _
           <Category("Zallevia")> _
    Public ReadOnly Property CanSelect() As Boolean
        Get
            Return RichTextBox.CanSelect
        End Get


    End Property
    <Browsable(True)> _
     <Category("Zallevia")> _
    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return RichTextBox.CanUndo
        End Get


    End Property
    ''' <summary>
    ''' Clearing raises TextChanged, so the bound value becomes either empty text or the RTF of an
    ''' empty document, depending on ValueSource.
    ''' </summary>
    Public Sub Clear()
        RichTextBox.Clear()
    End Sub
    Public Sub ClearUndo()
        RichTextBox.ClearUndo()
    End Sub
    Public Sub Cut()
        RichTextBox.Cut()
    End Sub
    <Browsable(True)> _
     <Category("Zallevia")> _
    Public Property DetectUrls() As Boolean
        Get
            Return RichTextBox.DetectUrls
        End Get
        Set(ByVal Value As Boolean)
            RichTextBox.DetectUrls = Value
        End Set
    End Property

    'Finds the first occurrence of the specified string in the text of the RichTextBox.
    Public Function Find(ByVal str As String) As Integer
        ' Each Find overload returns the start index of the match in the inner box, or -1 when
        ' there is none.
        Return RichTextBox.Find(str)
    End Function

    'Finds a string within the text of the RichTextBox with options in searching.
    Public Function Find(ByVal str As String, ByVal o As RichTextBoxFinds) As Integer
        Return RichTextBox.Find(str, o)
    End Function

    'Finds a string within a specified range within the text of the RichTextBox with options in searching.
    Public Function Find(ByVal str As String, ByVal start As Integer, ByVal [end] As Integer, ByVal o As RichTextBoxFinds) As Integer
        Return RichTextBox.Find(str, start, [end], o)
    End Function
    <Browsable(False), Category("Zallevia")> _
    Public Overrides Property Value() As Object
        Get
            ' Reads live from the inner box rather than from MyBase.Value, so it reflects edits
            ' not yet pushed.
            Dim strValue As String = Nothing
            Select Case ValueSource
                Case RichTextBoxValueSource.RichText
                    strValue = RichTextBox.Rtf
                Case RichTextBoxValueSource.Text

                    strValue = RichTextBox.Text
            End Select
            ' Example: with ValueSource Text, assigning "a\r\nb" leaves "a\nb" in the box; the
            ' flag is True, so the getter returns "a\r\nb" again.
            If Not strValue Is Nothing AndAlso m_bHasEnvironmentNewLine = True Then
                ' Hi-jack the new line chars, otherwise they'll get stripped, causing the new value check to fail (since existing had a \r\n)
                Return strValue.Replace(vbLf, Environment.NewLine)
            Else
                Return strValue
            End If
        End Get
        Set(ByVal Value As Object)
            Me.m_bNewTypedValue = False
            ' Nothing empties the box and stores String.Empty directly, and it leaves
            ' m_bHasEnvironmentNewLine as it was.
            If Value Is Nothing Then
                RichTextBox.Clear()
                MyBase.Value = String.Empty
                Exit Property
            End If
            ' Compares against the current getter result; an equal value returns early, raising no
            ' TextChanged and leaving the newline flag unchanged.
            If Value.Equals(Me.Value) Then Return
            Select Case ValueSource
                Case RichTextBoxValueSource.RichText
                    ' A string that is not valid RTF makes this assignment throw, so the base
                    ' value is not updated. On success, the base value gets the box's own
                    ' re-serialized RTF, not the input string.
                    RichTextBox.Rtf = Value.ToString
                    MyBase.Value = RichTextBox.Rtf
                Case RichTextBoxValueSource.Text
                    RichTextBox.Text = Value.ToString
                    MyBase.Value = RichTextBox.Text
            End Select
            ' Taken from the incoming string, not from the box, because the box no longer holds
            ' the \r\n pairs.
            m_bHasEnvironmentNewLine = (Value.ToString.IndexOf(Environment.NewLine) >= 0)
        End Set
    End Property
    ''' <summary>
    ''' InternalControl points the base class's layout at pnlMain. The separator and the image,
    ''' hyperlink and numbered-list buttons are hidden, and none of them has a handler in this
    ''' class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InternalControl = pnlMain

        FormatTextToolbar1.sep6.Visible = False
        FormatTextToolbar1.InsertImageButton.Visible = False
        FormatTextToolbar1.HyperlinkButton.Visible = False
        FormatTextToolbar1.NumberedListButton.Visible = False
    End Sub

#End Region

    ''' <summary>
    ''' Runs the full default construction first, so the inner controls exist before DataField is
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal DataField As String)
        Me.New()
        Me.DataField = DataField
    End Sub

#Region " TextBox Layout - the control handles the layout of the label "

    ''' <summary>
    ''' At design time the layout is applied once the handle exists; at run time the Layout event
    ''' does this work.
    ''' </summary>
    Private Sub BoundControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated
        If Me.DesignMode Then
            Bound_Layout(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The panel starts 3 pixels past the label's right edge. For example, a label with Left 0 and
    ''' Width 80 puts the panel at 83, and with the label hidden the panel sits at 0.
    ''' </summary>
    Private Sub InnerLabel_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles lblInner.Layout
        If Not pnlMain Is Nothing Then
            If ShowLabel Then
                pnlMain.Left = DirectCast(sender, Label).Left + DirectCast(sender, Label).Width + 3
            Else
                pnlMain.Left = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' The panel height is matched first, then LayoutLabelControls arranges the label, the panel
    ''' and lblNoAccess.
    ''' </summary>
    Private Sub Bound_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        InternalControl.Height = Me.Height
        LayoutLabelControls(0, Me, ShowLabel, Label, InternalControl, lblNoAccess)
    End Sub

#End Region
    ''' <summary>
    ''' Controls auto-sizing of the inner label, which the layout handlers read to place the panel.
    ''' </summary>
    <Browsable(True)> _
<Category("Zallevia")> _
 Public Property LabelAutoSize() As Boolean
        Get
            Return lblInner.AutoSize
        End Get
        Set(ByVal Value As Boolean)
            lblInner.AutoSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Limits how much text the user can type or paste into the inner box.
    ''' </summary>
    <Browsable(True)> _
<Category("Zallevia")> _
 Public Property MaxLength() As Integer
        Get
            Return RichTextBox.MaxLength

        End Get
        Set(ByVal Value As Integer)
            RichTextBox.MaxLength = Value
        End Set
    End Property

    <Browsable(False)> _
Public Property SelectionIndent() As Integer
        Get
            Return RichTextBox.SelectionIndent
        End Get
        Set(ByVal Value As Integer)
            RichTextBox.SelectionIndent = Value
        End Set
    End Property

    ''' <summary>
    ''' The base configuration runs first. ExtendedType is changed only when the template supplies
    ''' that property, whose string is converted by ConvertExtendedType.
    ''' </summary>
    Protected Overrides Sub DoFormComponentConfigRunMode(ByVal FormTemplateContext As ZalleviaFormTemplateContext)
        MyBase.DoFormComponentConfigRunMode(FormTemplateContext)
        With FormTemplateContext.Properties
            If .GetProperty("ExtendedType") IsNot Nothing Then
                Me.ExtendedType = ConvertExtendedType.StringToExtendedType(CStr(.GetProperty("ExtendedType")))
            End If
        End With
    End Sub


    ''' <summary>
    ''' Runs on every content change, including changes made from code, so the bound value always
    ''' tracks the box in the form ValueSource selects.
    ''' </summary>
    Private Sub BoundRichTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox.TextChanged
        m_bNewTypedValue = True
        Select Case ValueSource
            Case RichTextBoxValueSource.RichText
                MyBase.Value = RichTextBox.Rtf
            Case RichTextBoxValueSource.Text
                MyBase.Value = RichTextBox.Text
        End Select
    End Sub

    ''' <summary>
    ''' Handles the Leave event of the whole control, so it fires when focus leaves the control as a
    ''' whole, not when it moves between the box and the toolbar.
    ''' </summary>
    Private Sub BoundRichTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        DoPostal_Leave()
    End Sub

    ''' <summary>
    ''' Alignment applies to every paragraph the selection touches.
    ''' </summary>
    Private Sub FormatTextToolbar1_AlignCenterClicked() Handles FormatTextToolbar1.AlignCenterClicked
        RichTextBox.SelectionAlignment = HorizontalAlignment.Center
    End Sub

    Private Sub FormatTextToolbar1_AlignLeftClicked() Handles FormatTextToolbar1.AlignLeftClicked
        RichTextBox.SelectionAlignment = HorizontalAlignment.Left
    End Sub

    Private Sub FormatTextToolbar1_AlignRightClicked() Handles FormatTextToolbar1.AlignRightClicked
        RichTextBox.SelectionAlignment = HorizontalAlignment.Right
    End Sub

    Private Sub FormatTextToolbar1_BoldClicked() Handles FormatTextToolbar1.BoldClicked
        ' The style is toggled bit by bit, so other styles are kept. For example, Bold with Italic
        ' loses only Bold and becomes Italic, and Italic alone gains Bold.
        Dim newFont As Font
        ' A selection of mixed fonts (no SelectionFont) first takes the box's font.
        If RichTextBox.SelectionFont Is Nothing Then RichTextBox.SelectionFont = RichTextBox.Font
        If RichTextBox.SelectionFont.Bold Then
            newFont = New Font(RichTextBox.SelectionFont, RichTextBox.SelectionFont.Style And Not FontStyle.Bold)
        Else
            newFont = New Font(RichTextBox.SelectionFont, RichTextBox.SelectionFont.Style Or FontStyle.Bold)
        End If
        RichTextBox.SelectionFont = newFont
    End Sub

    ''' <summary>
    ''' Toggles bullets for the paragraphs in the selection, based on the value the box reports for
    ''' the selection.
    ''' </summary>
    Private Sub FormatTextToolbar1_BulletListClicked() Handles FormatTextToolbar1.BulletListClicked
        RichTextBox.SelectionBullet = Not RichTextBox.SelectionBullet
    End Sub

    Private Sub FormatTextToolbar1_CopyClicked() Handles FormatTextToolbar1.CopyClicked
        RichTextBox.Copy()
    End Sub

    Private Sub FormatTextToolbar1_CutClicked() Handles FormatTextToolbar1.CutClicked
        RichTextBox.Cut()
    End Sub

    Private Sub FormatTextToolbar1_FindClicked() Handles FormatTextToolbar1.FindClicked
        ' A Static local keeps the last search text between clicks, so the prompt opens with the
        ' previous term.
        Static strSearchText As String = ""
        Dim msg As String
        Dim index As Integer
        'set text for search
        msg = "Find Text"
        If lblInner.Text.Length > 0 Then
            msg = msg & " in " & lblInner.Text
        End If
        ' InputBox returns an empty string on Cancel, so the check below also skips the search.
        strSearchText = InputBox(msg, "Zallevia Find", strSearchText)
        If Not strSearchText Is Nothing AndAlso strSearchText.Trim.Length > 0 Then
            ' The search runs from the end of the current selection (so a repeated Find moves on to
            ' the next match) to the end of the text, with no wrap to the beginning.
            index = RichTextBox.Find(strSearchText, RichTextBox.SelectionStart + RichTextBox.SelectionLength, RichTextBoxFinds.None)
            ' Find returns -1 when nothing matches from the start point to the end of the text.
            If index < 0 Then
                MsgBox("No text was found matching '" & strSearchText & "'.", MsgBoxStyle.Information, "Zallevia Find")
            Else
                'select and focus on the text found
                RichTextBox.Select(index, strSearchText.Length)
                RichTextBox.Focus()
            End If
        End If
    End Sub

    Private Sub FormatTextToolbar1_FontClicked() Handles FormatTextToolbar1.FontClicked
        With FontDialog1
            ' SelectionFont can be Nothing for a selection of mixed fonts, and the dialog then
            ' opens on its own default font.
            .Font = RichTextBox.SelectionFont
            If .ShowDialog() = DialogResult.OK Then
                RichTextBox.SelectionFont = .Font
            End If
        End With
    End Sub

    Private Sub FormatTextToolbar1_IndentClicked() Handles FormatTextToolbar1.IndentClicked
        ' Each click moves the selection's left indent 10 pixels in; OutdentClicked moves it back
        ' by the same step.
        RichTextBox.SelectionIndent += 10
    End Sub

    ''' <summary>
    ''' Works like the bold toggle, but flips only the Italic bit.
    ''' </summary>
    Private Sub FormatTextToolbar1_ItalicClicked() Handles FormatTextToolbar1.ItalicClicked
        Dim newFont As Font
        ' A selection of mixed fonts (no SelectionFont) first takes the box's font.
        If RichTextBox.SelectionFont Is Nothing Then RichTextBox.SelectionFont = RichTextBox.Font
        If RichTextBox.SelectionFont.Italic Then
            newFont = New Font(RichTextBox.SelectionFont, RichTextBox.SelectionFont.Style And Not FontStyle.Italic)
        Else

            newFont = New Font(RichTextBox.SelectionFont, RichTextBox.SelectionFont.Style Or FontStyle.Italic)
        End If
        RichTextBox.SelectionFont = newFont
    End Sub

    Private Sub FormatTextToolbar1_OpenClicked() Handles FormatTextToolbar1.OpenClicked
        With OpenFileDialog1
            .DefaultExt = "RTF"
            If .ShowDialog() = DialogResult.OK Then
                ' Read as RTF (whatever the extension) and replaces all content. A file that is
                ' not RTF raises an exception. DefaultExt only completes names typed without an
                ' extension.
                RichTextBox.LoadFile(.FileName, RichTextBoxStreamType.RichText)
            End If
        End With
    End Sub

    Private Sub FormatTextToolbar1_OutdentClicked() Handles FormatTextToolbar1.OutdentClicked
        ' No lower bound is applied here. For example, an indent of 0 gives -10 after one click,
        ' and that value is passed to the box as it is.
        RichTextBox.SelectionIndent -= 10
    End Sub

    ''' <summary>
    ''' Pasting raises TextChanged, so pasted content reaches the bound value straight away.
    ''' </summary>
    Private Sub FormatTextToolbar1_PasteClicked() Handles FormatTextToolbar1.PasteClicked
        RichTextBox.Paste()
    End Sub

    Private Sub FormatTextToolbar1_RedoClicked() Handles FormatTextToolbar1.RedoClicked
        RichTextBox.Redo()
    End Sub

    Private Sub FormatTextToolbar1_SaveClicked() Handles FormatTextToolbar1.SaveClicked
        ' Saves the whole document as RTF, whatever ValueSource is set to.
        With Me.SaveFileDialog1
            .DefaultExt = "RTF"
            If .ShowDialog() = DialogResult.OK Then
                RichTextBox.SaveFile(.FileName, RichTextBoxStreamType.RichText)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Works like the bold toggle, but flips only the Underline bit.
    ''' </summary>
    Private Sub FormatTextToolbar1_UnderlineClicked() Handles FormatTextToolbar1.UnderlineClicked
        Dim newFont As Font
        ' A selection of mixed fonts (no SelectionFont) first takes the box's font.
        If RichTextBox.SelectionFont Is Nothing Then RichTextBox.SelectionFont = RichTextBox.Font
        If RichTextBox.SelectionFont.Underline Then
            newFont = New Font(RichTextBox.SelectionFont, RichTextBox.SelectionFont.Style And Not FontStyle.Underline)
        Else

            newFont = New Font(RichTextBox.SelectionFont, RichTextBox.SelectionFont.Style Or FontStyle.Underline)
        End If


        RichTextBox.SelectionFont = newFont
    End Sub

    ''' <summary>
    ''' Undo changes the text, and the resulting TextChanged brings the bound value back in line
    ''' with the box.
    ''' </summary>
    Private Sub FormatTextToolbar1_UndoClicked() Handles FormatTextToolbar1.UndoClicked
        RichTextBox.Undo()
    End Sub


End Class
