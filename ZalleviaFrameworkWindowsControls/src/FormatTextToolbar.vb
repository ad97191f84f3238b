' Builds a reusable rich-text formatting toolbar that turns each button click into its own
' parameterless event for a host to handle. Every Click handler only re-raises the matching event,
' so the toolbar holds no editing logic and does nothing while no host subscribes. Read-only
' properties hand out the button objects themselves so a host can enable, check, hide or restyle
' them. The Separators property builds a list of the separators on first read and hands back that
' same cached list afterwards.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Design
Imports System.Windows.Forms.Design


''' <summary>
''' The designer looks for an embedded image resource with this exact name in the assembly that
''' holds FormatTextToolbar, so renaming the bitmap file or the root namespace breaks the match.
''' ToolboxItem(True) lists the control in the designer toolbox.
''' </summary>
<ToolboxBitmap(GetType(FormatTextToolbar), "Zallevia.Framework.WindowsControls.FormatTextToolbar.bmp")> _
<ToolboxItem(True)> _
Public Class FormatTextToolbar

    ''' <summary>
    ''' None of these events carries a sender or arguments, so a handler cannot tell which toolbar
    ''' instance raised it. A host with several toolbars needs a separate handler for each instance.
    ''' </summary>
    Public Event OpenClicked()
    Public Event SaveClicked()
    Public Event CutClicked()
    Public Event CopyClicked()
    Public Event PasteClicked()
    Public Event UndoClicked()
    Public Event RedoClicked()
    Public Event FontClicked()
    Public Event BoldClicked()
    Public Event ItalicClicked()
    Public Event UnderlineClicked()
    Public Event HyperlinkClicked()
    Public Event InsertImageClicked()
    Public Event AlignLeftClicked()
    Public Event AlignCenterClicked()
    Public Event AlignRightClicked()
    Public Event IndentClicked()
    Public Event OutdentClicked()
    Public Event NumberedListClicked()
    Public Event BulletListClicked()
    Public Event FindClicked()

    ''' <summary>
    ''' Each property returns the live ToolStripButton reference, not a copy. Setting Enabled,
    ''' Checked or Image through it changes the visible toolbar at once.
    ''' </summary>
    Public ReadOnly Property OpenButton() As ToolStripButton
        Get
            Return btnOpen
        End Get
    End Property
    Public ReadOnly Property SaveButton() As ToolStripButton
        Get
            Return btnSave
        End Get
    End Property

    Public ReadOnly Property CutButton() As ToolStripButton
        Get
            Return btnCut
        End Get
    End Property
    Public ReadOnly Property CopyButton() As ToolStripButton
        Get
            Return btnCopy
        End Get
    End Property
    Public ReadOnly Property FindButton() As ToolStripButton
        Get
            Return btnFind
        End Get
    End Property
    Public ReadOnly Property UndoButton() As ToolStripButton
        Get
            Return btnUndo
        End Get
    End Property

    Public ReadOnly Property RedoButton() As ToolStripButton
        Get
            Return btnRedo
        End Get
    End Property
    Public ReadOnly Property FontButton() As ToolStripButton
        Get
            Return btnFont
        End Get
    End Property

    Public ReadOnly Property BoldButton() As ToolStripButton
        Get
            Return btnBold
        End Get
    End Property
    Public ReadOnly Property ItalicButton() As ToolStripButton
        Get
            Return btnItalic
        End Get
    End Property
    Public ReadOnly Property UnderlineButton() As ToolStripButton
        Get
            Return btnUnderline
        End Get
    End Property
    Public ReadOnly Property InsertImageButton() As ToolStripButton
        Get
            Return btnInsertImage
        End Get
    End Property
    Public ReadOnly Property HyperlinkButton() As ToolStripButton
        Get
            Return btnHyperlink
        End Get
    End Property
    Public ReadOnly Property AlignLeftButton() As ToolStripButton
        Get
            Return btnAlignLeft
        End Get
    End Property

    Public ReadOnly Property AlignCenterButton() As ToolStripButton
        Get
            Return btnAlignCenter
        End Get
    End Property

    Public ReadOnly Property AlignRightButton() As ToolStripButton
        Get
            Return btnAlignRight
        End Get
    End Property
    Public ReadOnly Property IndentButton() As ToolStripButton
        Get
            Return btnIndent
        End Get
    End Property
    Public ReadOnly Property OutdentButton() As ToolStripButton
        Get
            Return btnOutdent
        End Get
    End Property
    ''' <summary>
    ''' The property name and the backing field name differ, and the field is spelled
    ''' btnNumeredList. Any search or rename has to use that spelling.
    ''' </summary>
    Public ReadOnly Property NumberedListButton() As ToolStripButton
        Get
            Return btnNumeredList
        End Get
    End Property
    Public ReadOnly Property BulletListButton() As ToolStripButton
        Get
            Return btnBulletList
        End Get
    End Property
    ''' <summary>
    ''' Backing cache for Separators. It stays Nothing until the property is first read.
    ''' </summary>
    Dim m_oSeparators As List(Of ToolStripSeparator)
    Public ReadOnly Property Separators() As List(Of ToolStripSeparator)
        Get
            ' The list is filled only on the first read. Every later read skips this block and
            ' returns the same object.
            If m_oSeparators Is Nothing Then
                m_oSeparators = New List(Of ToolStripSeparator)
                ' The Add order fixes each separator's index, so Separators(0) is sep1 and
                ' Separators(7) is sep8. A separator added to the toolbar is reachable here only
                ' if it also gets an Add call.
                m_oSeparators.Add(sep1)
                m_oSeparators.Add(sep2)
                m_oSeparators.Add(sep3)
                m_oSeparators.Add(sep4)
                m_oSeparators.Add(sep5)
                m_oSeparators.Add(sep6)
                m_oSeparators.Add(sep7)
                m_oSeparators.Add(sep8)

            End If
            ' Callers receive the shared cached List. Removing an entry from it takes it out of
            ' this list for every later caller but leaves the separator on the toolbar.
            Return m_oSeparators
        End Get
    End Property
    ''' <summary>
    ''' Each handler is wired through a Handles clause and only forwards the click as an event. With
    ''' no subscribers, RaiseEvent does nothing and the click has no effect.
    ''' </summary>
    Private Sub btnAlignCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlignCenter.Click
        RaiseEvent AlignCenterClicked()
    End Sub

    Private Sub btnAlignLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlignLeft.Click
        RaiseEvent AlignLeftClicked()
    End Sub

    Private Sub btnAlignRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlignRight.Click
        RaiseEvent AlignRightClicked()
    End Sub

    Private Sub btnBold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBold.Click
        RaiseEvent BoldClicked()
    End Sub

    Private Sub btnBulletList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBulletList.Click
        RaiseEvent BulletListClicked()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        RaiseEvent CopyClicked()
    End Sub

    Private Sub btnCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCut.Click
        RaiseEvent CutClicked()
    End Sub

    Private Sub btnFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFont.Click
        RaiseEvent FontClicked()
    End Sub

    Private Sub btnHyperlink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHyperlink.Click
        RaiseEvent HyperlinkClicked()
    End Sub

    Private Sub btnIndent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIndent.Click
        RaiseEvent IndentClicked()
    End Sub

    Private Sub btnInsertImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsertImage.Click
        RaiseEvent InsertImageClicked()
    End Sub

    Private Sub btnItalic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnItalic.Click
        RaiseEvent ItalicClicked()
    End Sub

    ''' <summary>
    ''' Wired to the btnNumeredList field and raises NumberedListClicked. The spelling difference
    ''' matters only for names; the behaviour matches the other handlers.
    ''' </summary>
    Private Sub btnNumeredList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNumeredList.Click
        RaiseEvent NumberedListClicked()
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        RaiseEvent OpenClicked()
    End Sub

    Private Sub btnOutdent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutdent.Click
        RaiseEvent OutdentClicked()
    End Sub

    ''' <summary>
    ''' btnPaste has no property exposing it here. Hosts can react to it only through PasteClicked
    ''' and cannot toggle the button through this class.
    ''' </summary>
    Private Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        RaiseEvent PasteClicked()
    End Sub

    Private Sub btnRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRedo.Click
        RaiseEvent RedoClicked()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        RaiseEvent SaveClicked()
    End Sub

    Private Sub btnUnderline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnderline.Click
        RaiseEvent UnderlineClicked()
    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        RaiseEvent UndoClicked()
    End Sub

    ''' <summary>
    ''' Same forwarding pattern as the other handlers. A new button reaches hosts only when it gets
    ''' its own event, a Handles handler like this one, and a property if hosts need to change it.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        RaiseEvent FindClicked()
    End Sub
End Class
