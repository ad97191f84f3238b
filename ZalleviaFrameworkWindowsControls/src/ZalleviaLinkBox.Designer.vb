Partial Class ZalleviaLinkBox
    Inherits ZalleviaDataFieldControlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtLink As System.Windows.Forms.TextBox
    Friend WithEvents ctxMenuLink As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItemNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSpacer As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemPrint As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemViewHistory As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSpacer2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemClearLink As System.Windows.Forms.MenuItem
    Friend WithEvents lblLink As System.Windows.Forms.Label
    Friend WithEvents cmdFind As ZalleviaActiveButton
    Friend WithEvents cmdClear As ZalleviaActiveButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZalleviaLinkBox))
        Dim appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.ctxMenuLink = New System.Windows.Forms.ContextMenu
        Me.MenuItemNew = New System.Windows.Forms.MenuItem
        Me.MenuItemSpacer = New System.Windows.Forms.MenuItem
        Me.MenuItemOpen = New System.Windows.Forms.MenuItem
        Me.MenuItemPrint = New System.Windows.Forms.MenuItem
        Me.MenuItemViewHistory = New System.Windows.Forms.MenuItem
        Me.MenuItemSpacer2 = New System.Windows.Forms.MenuItem
        Me.MenuItemClearLink = New System.Windows.Forms.MenuItem
        Me.txtLink = New System.Windows.Forms.TextBox
        Me.lblLink = New System.Windows.Forms.Label
        Me.cmdFind = New ZalleviaActiveButton
        Me.cmdClear = New ZalleviaActiveButton
        Me.SuspendLayout()
        '
        'ctxMenuLink
        '
        Me.ctxMenuLink.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemNew, Me.MenuItemSpacer, Me.MenuItemOpen, Me.MenuItemPrint, Me.MenuItemViewHistory, Me.MenuItemSpacer2, Me.MenuItemClearLink})
        '
        'MenuItemNew
        '
        Me.MenuItemNew.Index = 0
        Me.MenuItemNew.Text = ""
        '
        'MenuItemSpacer
        '
        Me.MenuItemSpacer.Index = 1
        Me.MenuItemSpacer.Text = "-"
        '
        'MenuItemOpen
        '
        Me.MenuItemOpen.Index = 2
        Me.MenuItemOpen.Text = ""
        '
        'MenuItemPrint
        '
        Me.MenuItemPrint.Index = 3
        Me.MenuItemPrint.Text = ""
        '
        'MenuItemViewHistory
        '
        Me.MenuItemViewHistory.Index = 4
        Me.MenuItemViewHistory.Text = ""
        '
        'MenuItemSpacer2
        '
        Me.MenuItemSpacer2.Index = 5
        Me.MenuItemSpacer2.Text = "-"
        '
        'MenuItemClearLink
        '
        Me.MenuItemClearLink.Index = 6
        Me.MenuItemClearLink.Text = "&Clear Link"
        '
        'txtLink
        '
        Me.txtLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.txtLink.Location = New System.Drawing.Point(102, 0)
        Me.txtLink.Name = "txtLink"
        Me.txtLink.Size = New System.Drawing.Size(198, 20)
        Me.txtLink.TabIndex = 1
        '
        'lblLink
        '
        Me.lblLink.AutoEllipsis = True
        Me.lblLink.Location = New System.Drawing.Point(0, 0)
        Me.lblLink.Name = "lblLink"
        Me.lblLink.Size = New System.Drawing.Size(100, 21)
        Me.lblLink.TabIndex = 0
        Me.lblLink.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdFind
        '
        appearance5.BorderColor = System.Drawing.SystemColors.ControlDark
        appearance5.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        Me.cmdFind.Appearance = appearance5
        Me.cmdFind.ButtonStyle = CType(9, Infragistics.Win.UIElementButtonStyle)
        Me.cmdFind.Location = New System.Drawing.Point(300, 0)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.ShowOutline = False
        Me.cmdFind.Size = New System.Drawing.Size(20, 20)
        Me.cmdFind.TabIndex = 2
        Me.cmdFind.TabStop = False
        Me.cmdFind.ToolTipText = "Find..."
        '
        'cmdClear
        '
        appearance6.BorderColor = System.Drawing.SystemColors.ControlDark
        appearance6.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        Me.cmdClear.Appearance = appearance6
        Me.cmdClear.ButtonStyle = CType(9, Infragistics.Win.UIElementButtonStyle)
        Me.cmdClear.Location = New System.Drawing.Point(319, 0)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.ShowOutline = False
        Me.cmdClear.Size = New System.Drawing.Size(20, 20)
        Me.cmdClear.TabIndex = 3
        Me.cmdClear.TabStop = False
        Me.cmdClear.ToolTipText = "Clear"
        '
        'ZalleviaLinkBox
        '
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdFind)
        Me.Controls.Add(Me.lblLink)
        Me.Controls.Add(Me.txtLink)
        Me.Name = "ZalleviaLinkBox"
        Me.Controls.SetChildIndex(Me.txtLink, 0)
        Me.Controls.SetChildIndex(Me.lblLink, 0)
        Me.Controls.SetChildIndex(Me.cmdFind, 0)
        Me.Controls.SetChildIndex(Me.cmdClear, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
