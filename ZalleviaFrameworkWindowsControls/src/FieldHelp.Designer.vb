<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldHelp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldHelp))
        Appearance3 = New Infragistics.Win.Appearance
        Me.picBackground = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.picForeground = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.lnkFullHelp = New System.Windows.Forms.LinkLabel
        Me.cmdClose = New Infragistics.Win.Misc.UltraButton
        Me.lblTitle = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.txtDisplay = New System.Windows.Forms.RichTextBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBackground
        '
        Me.picBackground.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.BorderColor = System.Drawing.SystemColors.ControlLightLight
        Appearance2.BorderColor3DBase = System.Drawing.SystemColors.ControlLightLight
        Me.picBackground.Appearance = Appearance2
        Me.picBackground.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.picBackground.BorderShadowColor = System.Drawing.Color.Empty
        Me.picBackground.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.picBackground.Location = New System.Drawing.Point(2, 2)
        Me.picBackground.Name = "picBackground"
        Me.picBackground.Size = New System.Drawing.Size(276, 103)
        Me.picBackground.TabIndex = 6
        '
        'picForeground
        '
        Me.picForeground.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picForeground.BackColor = System.Drawing.Color.White
        Me.picForeground.BorderShadowColor = System.Drawing.Color.Empty
        Me.picForeground.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.picForeground.Location = New System.Drawing.Point(0, 0)
        Me.picForeground.Name = "picForeground"
        Me.picForeground.Size = New System.Drawing.Size(275, 102)
        Me.picForeground.TabIndex = 10
        '
        'lnkFullHelp
        '
        Me.lnkFullHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkFullHelp.AutoSize = True
        Me.lnkFullHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkFullHelp.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkFullHelp.LinkColor = System.Drawing.Color.Blue
        Me.lnkFullHelp.Location = New System.Drawing.Point(5, 84)
        Me.lnkFullHelp.Name = "lnkFullHelp"
        Me.lnkFullHelp.Size = New System.Drawing.Size(73, 13)
        Me.lnkFullHelp.TabIndex = 17
        Me.lnkFullHelp.TabStop = True
        Me.lnkFullHelp.Text = "Open Help File"
        Me.lnkFullHelp.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.Image = resources.GetObject("Appearance2.Image")
        Me.cmdClose.Appearance = Appearance1
        Me.cmdClose.ButtonStyle = CType(6, Infragistics.Win.UIElementButtonStyle)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Appearance3.AlphaLevel = CType(149, Short)
        Me.cmdClose.HotTrackAppearance = Appearance3
        Me.cmdClose.HotTracking = True
        Me.cmdClose.Location = New System.Drawing.Point(253, 1)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.ShowFocusRect = False
        Me.cmdClose.ShowOutline = False
        Me.cmdClose.Size = New System.Drawing.Size(20, 20)
        Me.cmdClose.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(20, 4)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(232, 14)
        Me.lblTitle.TabIndex = 22
        Me.lblTitle.Text = "Title Bar"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(2, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 21
        Me.PictureBox1.TabStop = False
        '
        'txtDisplay
        '
        Me.txtDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDisplay.BackColor = System.Drawing.Color.White
        Me.txtDisplay.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDisplay.Location = New System.Drawing.Point(5, 23)
        Me.txtDisplay.Name = "txtDisplay"
        Me.txtDisplay.ReadOnly = True
        Me.txtDisplay.RichTextShortcutsEnabled = False
        Me.txtDisplay.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtDisplay.ShortcutsEnabled = False
        Me.txtDisplay.Size = New System.Drawing.Size(265, 59)
        Me.txtDisplay.TabIndex = 23
        '
        'FieldHelp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(278, 105)
        Me.Controls.Add(Me.txtDisplay)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lnkFullHelp)
        Me.Controls.Add(Me.picForeground)
        Me.Controls.Add(Me.picBackground)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "FieldHelp"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Zallevia Field Context Help"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picBackground As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents picForeground As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents lnkFullHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdClose As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtDisplay As System.Windows.Forms.RichTextBox
End Class
