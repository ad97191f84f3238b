<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormatTextToolbar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormatTextToolbar))
        Me.btnOpen = New System.Windows.Forms.ToolStripButton
        Me.btnSave = New System.Windows.Forms.ToolStripButton
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnCut = New System.Windows.Forms.ToolStripButton
        Me.btnCopy = New System.Windows.Forms.ToolStripButton
        Me.btnPaste = New System.Windows.Forms.ToolStripButton
        Me.sep3 = New System.Windows.Forms.ToolStripSeparator
        Me.btnUndo = New System.Windows.Forms.ToolStripButton
        Me.btnRedo = New System.Windows.Forms.ToolStripButton
        Me.sep4 = New System.Windows.Forms.ToolStripSeparator
        Me.btnFont = New System.Windows.Forms.ToolStripButton
        Me.btnBold = New System.Windows.Forms.ToolStripButton
        Me.btnItalic = New System.Windows.Forms.ToolStripButton
        Me.btnUnderline = New System.Windows.Forms.ToolStripButton
        Me.sep5 = New System.Windows.Forms.ToolStripSeparator
        Me.btnHyperlink = New System.Windows.Forms.ToolStripButton
        Me.btnInsertImage = New System.Windows.Forms.ToolStripButton
        Me.sep6 = New System.Windows.Forms.ToolStripSeparator
        Me.btnAlignLeft = New System.Windows.Forms.ToolStripButton
        Me.btnAlignCenter = New System.Windows.Forms.ToolStripButton
        Me.btnAlignRight = New System.Windows.Forms.ToolStripButton
        Me.sep7 = New System.Windows.Forms.ToolStripSeparator
        Me.btnIndent = New System.Windows.Forms.ToolStripButton
        Me.btnOutdent = New System.Windows.Forms.ToolStripButton
        Me.sep8 = New System.Windows.Forms.ToolStripSeparator
        Me.btnNumeredList = New System.Windows.Forms.ToolStripButton
        Me.btnBulletList = New System.Windows.Forms.ToolStripButton
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnFind = New System.Windows.Forms.ToolStripButton
        Me.sep2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOpen
        '
        Me.btnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpen.Image = CType(resources.GetObject("btnOpen.Image"), System.Drawing.Image)
        Me.btnOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Text = "ToolStripButton1"
        Me.btnOpen.ToolTipText = "Open"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Text = "ToolStripButton2"
        Me.btnSave.ToolTipText = "Save"
        '
        'sep1
        '
        Me.sep1.Name = "sep1"
        '
        'btnCut
        '
        Me.btnCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCut.Image = CType(resources.GetObject("btnCut.Image"), System.Drawing.Image)
        Me.btnCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCut.Name = "btnCut"
        Me.btnCut.Text = "Cut"
        '
        'btnCopy
        '
        Me.btnCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCopy.Image = CType(resources.GetObject("btnCopy.Image"), System.Drawing.Image)
        Me.btnCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Text = "Copy"
        '
        'btnPaste
        '
        Me.btnPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPaste.Image = CType(resources.GetObject("btnPaste.Image"), System.Drawing.Image)
        Me.btnPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Text = "Paste"
        '
        'sep3
        '
        Me.sep3.Name = "sep3"
        '
        'btnUndo
        '
        Me.btnUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUndo.Image = CType(resources.GetObject("btnUndo.Image"), System.Drawing.Image)
        Me.btnUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Text = "ToolStripButton3"
        Me.btnUndo.ToolTipText = "Undo"
        '
        'btnRedo
        '
        Me.btnRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRedo.Image = CType(resources.GetObject("btnRedo.Image"), System.Drawing.Image)
        Me.btnRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRedo.Name = "btnRedo"
        Me.btnRedo.Text = "ToolStripButton4"
        Me.btnRedo.ToolTipText = "Redo"
        '
        'sep4
        '
        Me.sep4.Name = "sep4"
        '
        'btnFont
        '
        Me.btnFont.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFont.Image = CType(resources.GetObject("btnFont.Image"), System.Drawing.Image)
        Me.btnFont.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFont.Name = "btnFont"
        Me.btnFont.ToolTipText = "Font"
        '
        'btnBold
        '
        Me.btnBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBold.Image = CType(resources.GetObject("btnBold.Image"), System.Drawing.Image)
        Me.btnBold.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBold.Name = "btnBold"
        Me.btnBold.ToolTipText = "Bold"
        '
        'btnItalic
        '
        Me.btnItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnItalic.Image = CType(resources.GetObject("btnItalic.Image"), System.Drawing.Image)
        Me.btnItalic.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnItalic.Name = "btnItalic"
        Me.btnItalic.ToolTipText = "Italic"
        '
        'btnUnderline
        '
        Me.btnUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUnderline.Image = CType(resources.GetObject("btnUnderline.Image"), System.Drawing.Image)
        Me.btnUnderline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUnderline.Name = "btnUnderline"
        Me.btnUnderline.ToolTipText = "Underline"
        '
        'sep5
        '
        Me.sep5.Name = "sep5"
        '
        'btnHyperlink
        '
        Me.btnHyperlink.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHyperlink.Image = CType(resources.GetObject("btnHyperlink.Image"), System.Drawing.Image)
        Me.btnHyperlink.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHyperlink.Name = "btnHyperlink"
        Me.btnHyperlink.ToolTipText = "Insert Hyperlink"
        '
        'btnInsertImage
        '
        Me.btnInsertImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInsertImage.Image = CType(resources.GetObject("btnInsertImage.Image"), System.Drawing.Image)
        Me.btnInsertImage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInsertImage.Name = "btnInsertImage"
        Me.btnInsertImage.Text = "ToolStripButton1"
        Me.btnInsertImage.ToolTipText = "Insert Image"
        '
        'sep6
        '
        Me.sep6.Name = "sep6"
        '
        'btnAlignLeft
        '
        Me.btnAlignLeft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAlignLeft.Image = CType(resources.GetObject("btnAlignLeft.Image"), System.Drawing.Image)
        Me.btnAlignLeft.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAlignLeft.Name = "btnAlignLeft"
        Me.btnAlignLeft.Text = "ToolStripButton1"
        Me.btnAlignLeft.ToolTipText = "Align Left"
        '
        'btnAlignCenter
        '
        Me.btnAlignCenter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAlignCenter.Image = CType(resources.GetObject("btnAlignCenter.Image"), System.Drawing.Image)
        Me.btnAlignCenter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAlignCenter.Name = "btnAlignCenter"
        Me.btnAlignCenter.Text = "ToolStripButton2"
        Me.btnAlignCenter.ToolTipText = "Align Center"
        '
        'btnAlignRight
        '
        Me.btnAlignRight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAlignRight.Image = CType(resources.GetObject("btnAlignRight.Image"), System.Drawing.Image)
        Me.btnAlignRight.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAlignRight.Name = "btnAlignRight"
        Me.btnAlignRight.Text = "ToolStripButton3"
        Me.btnAlignRight.ToolTipText = "Align Right"
        '
        'sep7
        '
        Me.sep7.Name = "sep7"
        '
        'btnIndent
        '
        Me.btnIndent.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnIndent.Image = CType(resources.GetObject("btnIndent.Image"), System.Drawing.Image)
        Me.btnIndent.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnIndent.Name = "btnIndent"
        Me.btnIndent.Text = "ToolStripButton4"
        Me.btnIndent.ToolTipText = "Indent"
        '
        'btnOutdent
        '
        Me.btnOutdent.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOutdent.Image = CType(resources.GetObject("btnOutdent.Image"), System.Drawing.Image)
        Me.btnOutdent.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOutdent.Name = "btnOutdent"
        Me.btnOutdent.Text = "ToolStripButton1"
        Me.btnOutdent.ToolTipText = "Outdent"
        '
        'sep8
        '
        Me.sep8.Name = "sep8"
        '
        'btnNumeredList
        '
        Me.btnNumeredList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNumeredList.Image = CType(resources.GetObject("btnNumeredList.Image"), System.Drawing.Image)
        Me.btnNumeredList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNumeredList.Name = "btnNumeredList"
        Me.btnNumeredList.Text = "ToolStripButton1"
        Me.btnNumeredList.ToolTipText = "Numbered List"
        '
        'btnBulletList
        '
        Me.btnBulletList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBulletList.Image = CType(resources.GetObject("btnBulletList.Image"), System.Drawing.Image)
        Me.btnBulletList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBulletList.Name = "btnBulletList"
        Me.btnBulletList.Text = "ToolStripButton1"
        Me.btnBulletList.ToolTipText = "Bullet List"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnOpen, Me.btnSave, Me.sep1, Me.btnFind, Me.sep2, Me.btnCut, Me.btnCopy, Me.btnPaste, Me.sep3, Me.btnUndo, Me.btnRedo, Me.sep4, Me.btnFont, Me.btnBold, Me.btnItalic, Me.btnUnderline, Me.sep5, Me.btnHyperlink, Me.btnInsertImage, Me.sep6, Me.btnAlignLeft, Me.btnAlignCenter, Me.btnAlignRight, Me.sep7, Me.btnIndent, Me.btnOutdent, Me.sep8, Me.btnNumeredList, Me.btnBulletList})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(556, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnFind
        '
        Me.btnFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFind.Image = CType(resources.GetObject("btnFind.Image"), System.Drawing.Image)
        Me.btnFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Text = "Find"
        '
        'sep2
        '
        Me.sep2.Name = "sep2"
        '
        'FormatTextToolbar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolStrip1)
        Me.MaximumSize = New System.Drawing.Size(9999, 25)
        Me.MinimumSize = New System.Drawing.Size(0, 25)
        Me.Name = "FormatTextToolbar"
        Me.Size = New System.Drawing.Size(556, 25)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnFont As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBold As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnItalic As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUnderline As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnHyperlink As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnInsertImage As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAlignLeft As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAlignCenter As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAlignRight As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnIndent As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnOutdent As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnNumeredList As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBulletList As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep2 As System.Windows.Forms.ToolStripSeparator

End Class
