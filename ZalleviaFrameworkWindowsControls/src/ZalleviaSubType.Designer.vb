Partial Class ZalleviaSubType
    Inherits ZalleviaControlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents sbar As System.Windows.Forms.StatusBar
    Friend WithEvents sbarPanelCount As System.Windows.Forms.StatusBarPanel
    Friend WithEvents flexSubType As C1.Win.C1FlexGrid.C1FlexGrid

    Friend WithEvents imageList As System.Windows.Forms.ImageList
    Friend WithEvents cMnuSubType As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClone As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveToTop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveUp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveDown As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveBottom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSortSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSortAsc As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSortDesc As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZalleviaSubType))
        Me.imageList = New System.Windows.Forms.ImageList(Me.components)
        Me.sbar = New System.Windows.Forms.StatusBar
        Me.sbarPanelCount = New System.Windows.Forms.StatusBarPanel
        Me.flexSubType = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cMnuSubType = New System.Windows.Forms.ContextMenu
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuOpenSep = New System.Windows.Forms.MenuItem
        Me.mnuOpen = New System.Windows.Forms.MenuItem
        Me.mnuClone = New System.Windows.Forms.MenuItem
        Me.mnuDeleteSep = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.mnuDeleteAll = New System.Windows.Forms.MenuItem
        Me.mnuMoveSep = New System.Windows.Forms.MenuItem
        Me.mnuMoveToTop = New System.Windows.Forms.MenuItem
        Me.mnuMoveUp = New System.Windows.Forms.MenuItem
        Me.mnuMoveDown = New System.Windows.Forms.MenuItem
        Me.mnuMoveBottom = New System.Windows.Forms.MenuItem
        Me.mnuSortSep = New System.Windows.Forms.MenuItem
        Me.mnuSortAsc = New System.Windows.Forms.MenuItem
        Me.mnuSortDesc = New System.Windows.Forms.MenuItem
        Me.tbar = New System.Windows.Forms.ToolStrip
        Me.tbarButtonNew = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonOpen = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonInPlaceEdit = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonDelete = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.tbarButtonFind = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.tbarButtonSortAsc = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonSortDesc = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonSep3 = New System.Windows.Forms.ToolStripSeparator
        Me.tbarButtonTop = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonUp = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonDown = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonBottom = New System.Windows.Forms.ToolStripButton
        Me.tbarButtonSep4 = New System.Windows.Forms.ToolStripSeparator
        Me.tbarButtonHelp = New System.Windows.Forms.ToolStripButton
        Me.tbarCustomCommandSep = New System.Windows.Forms.ToolStripSeparator
        CType(Me.sbarPanelCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.flexSubType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'imageList
        '
        Me.imageList.ImageStream = CType(resources.GetObject("imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList.TransparentColor = System.Drawing.Color.Transparent
        Me.imageList.Images.SetKeyName(0, "")
        Me.imageList.Images.SetKeyName(1, "")
        Me.imageList.Images.SetKeyName(2, "")
        Me.imageList.Images.SetKeyName(3, "")
        Me.imageList.Images.SetKeyName(4, "")
        Me.imageList.Images.SetKeyName(5, "")
        Me.imageList.Images.SetKeyName(6, "")
        Me.imageList.Images.SetKeyName(7, "")
        Me.imageList.Images.SetKeyName(8, "")
        Me.imageList.Images.SetKeyName(9, "")
        Me.imageList.Images.SetKeyName(10, "")
        Me.imageList.Images.SetKeyName(11, "")
        '
        'sbar
        '
        Me.sbar.Location = New System.Drawing.Point(0, 213)
        Me.sbar.Name = "sbar"
        Me.sbar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbarPanelCount})
        Me.sbar.ShowPanels = True
        Me.sbar.Size = New System.Drawing.Size(444, 22)
        Me.sbar.SizingGrip = False
        Me.sbar.TabIndex = 1
        Me.sbar.Text = "StatusBar1"
        '
        'sbarPanelCount
        '
        Me.sbarPanelCount.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbarPanelCount.Name = "sbarPanelCount"
        Me.sbarPanelCount.Text = "Count"
        Me.sbarPanelCount.Width = 528
        '
        'flexSubType
        '
        Me.flexSubType.AllowEditing = False
        Me.flexSubType.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flexSubType.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromCursor
        Me.flexSubType.ColumnInfo = "1,1,0,0,0,85,Columns:"
        Me.flexSubType.ContextMenu = Me.cMnuSubType
        Me.flexSubType.ExtendLastCol = True
        Me.flexSubType.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.flexSubType.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.flexSubType.Location = New System.Drawing.Point(0, 25)
        Me.flexSubType.Name = "flexSubType"
        Me.flexSubType.Rows.Count = 1
        Me.flexSubType.Rows.DefaultSize = 17
        Me.flexSubType.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.flexSubType.Size = New System.Drawing.Size(444, 188)
        Me.flexSubType.StyleInfo = resources.GetString("flexSubType.StyleInfo")
        Me.flexSubType.TabIndex = 0
        '
        'cMnuSubType
        '
        Me.cMnuSubType.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNew, Me.mnuOpenSep, Me.mnuOpen, Me.mnuClone, Me.mnuDeleteSep, Me.mnuDelete, Me.mnuDeleteAll, Me.mnuMoveSep, Me.mnuMoveToTop, Me.mnuMoveUp, Me.mnuMoveDown, Me.mnuMoveBottom, Me.mnuSortSep, Me.mnuSortAsc, Me.mnuSortDesc})
        '
        'mnuNew
        '
        Me.mnuNew.Index = 0
        Me.mnuNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuNew.Text = "&New"
        '
        'mnuOpenSep
        '
        Me.mnuOpenSep.Index = 1
        Me.mnuOpenSep.Text = "-"
        '
        'mnuOpen
        '
        Me.mnuOpen.Index = 2
        Me.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpen.Text = "&Open"
        '
        'mnuClone
        '
        Me.mnuClone.Index = 3
        Me.mnuClone.Text = "&Clone"
        '
        'mnuDeleteSep
        '
        Me.mnuDeleteSep.Index = 4
        Me.mnuDeleteSep.Text = "-"
        '
        'mnuDelete
        '
        Me.mnuDelete.Index = 5
        Me.mnuDelete.Text = "&Delete"
        '
        'mnuDeleteAll
        '
        Me.mnuDeleteAll.Index = 6
        Me.mnuDeleteAll.Text = "Delete &All"
        '
        'mnuMoveSep
        '
        Me.mnuMoveSep.Index = 7
        Me.mnuMoveSep.Text = "-"
        '
        'mnuMoveToTop
        '
        Me.mnuMoveToTop.Index = 8
        Me.mnuMoveToTop.Text = "Move to &Top"
        '
        'mnuMoveUp
        '
        Me.mnuMoveUp.Index = 9
        Me.mnuMoveUp.Text = "Move &Up"
        '
        'mnuMoveDown
        '
        Me.mnuMoveDown.Index = 10
        Me.mnuMoveDown.Text = "Move Do&wn"
        '
        'mnuMoveBottom
        '
        Me.mnuMoveBottom.Index = 11
        Me.mnuMoveBottom.Text = "Move &Bottom"
        '
        'mnuSortSep
        '
        Me.mnuSortSep.Index = 12
        Me.mnuSortSep.Text = "-"
        Me.mnuSortSep.Visible = False
        '
        'mnuSortAsc
        '
        Me.mnuSortAsc.Index = 13
        Me.mnuSortAsc.Text = "Sort &Ascending"
        Me.mnuSortAsc.Visible = False
        '
        'mnuSortDesc
        '
        Me.mnuSortDesc.Index = 14
        Me.mnuSortDesc.Text = "Sort De&scending"
        Me.mnuSortDesc.Visible = False
        '
        'tbar
        '
        Me.tbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbarButtonNew, Me.tbarButtonOpen, Me.tbarButtonInPlaceEdit, Me.tbarButtonDelete, Me.tbarButtonSep1, Me.tbarButtonFind, Me.tbarButtonSep2, Me.tbarButtonSortAsc, Me.tbarButtonSortDesc, Me.tbarButtonSep3, Me.tbarButtonTop, Me.tbarButtonUp, Me.tbarButtonDown, Me.tbarButtonBottom, Me.tbarButtonSep4, Me.tbarButtonHelp, Me.tbarCustomCommandSep})
        Me.tbar.Location = New System.Drawing.Point(0, 0)
        Me.tbar.Name = "tbar"
        Me.tbar.Size = New System.Drawing.Size(444, 25)
        Me.tbar.TabIndex = 2
        '
        'tbarButtonNew
        '
        Me.tbarButtonNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonNew.Image = CType(resources.GetObject("tbarButtonNew.Image"), System.Drawing.Image)
        Me.tbarButtonNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonNew.Name = "tbarButtonNew"
        Me.tbarButtonNew.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonNew.Text = "New"
        '
        'tbarButtonOpen
        '
        Me.tbarButtonOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonOpen.Image = CType(resources.GetObject("tbarButtonOpen.Image"), System.Drawing.Image)
        Me.tbarButtonOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonOpen.Name = "tbarButtonOpen"
        Me.tbarButtonOpen.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonOpen.Text = "Open"
        '
        'tbarButtonInPlaceEdit
        '
        Me.tbarButtonInPlaceEdit.CheckOnClick = True
        Me.tbarButtonInPlaceEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonInPlaceEdit.Image = CType(resources.GetObject("tbarButtonInPlaceEdit.Image"), System.Drawing.Image)
        Me.tbarButtonInPlaceEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonInPlaceEdit.Name = "tbarButtonInPlaceEdit"
        Me.tbarButtonInPlaceEdit.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonInPlaceEdit.Text = "Edit In Place"
        '
        'tbarButtonDelete
        '
        Me.tbarButtonDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonDelete.Image = CType(resources.GetObject("tbarButtonDelete.Image"), System.Drawing.Image)
        Me.tbarButtonDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonDelete.Name = "tbarButtonDelete"
        Me.tbarButtonDelete.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonDelete.Text = "Delete"
        '
        'tbarButtonSep1
        '
        Me.tbarButtonSep1.Name = "tbarButtonSep1"
        Me.tbarButtonSep1.Size = New System.Drawing.Size(6, 25)
        '
        'tbarButtonFind
        '
        Me.tbarButtonFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonFind.Image = CType(resources.GetObject("tbarButtonFind.Image"), System.Drawing.Image)
        Me.tbarButtonFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonFind.Name = "tbarButtonFind"
        Me.tbarButtonFind.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonFind.Text = "Find"
        '
        'tbarButtonSep2
        '
        Me.tbarButtonSep2.Name = "tbarButtonSep2"
        Me.tbarButtonSep2.Size = New System.Drawing.Size(6, 25)
        Me.tbarButtonSep2.Visible = False
        '
        'tbarButtonSortAsc
        '
        Me.tbarButtonSortAsc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonSortAsc.Image = CType(resources.GetObject("tbarButtonSortAsc.Image"), System.Drawing.Image)
        Me.tbarButtonSortAsc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonSortAsc.Name = "tbarButtonSortAsc"
        Me.tbarButtonSortAsc.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonSortAsc.Text = "Sort Ascending"
        Me.tbarButtonSortAsc.Visible = False
        '
        'tbarButtonSortDesc
        '
        Me.tbarButtonSortDesc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonSortDesc.Image = CType(resources.GetObject("tbarButtonSortDesc.Image"), System.Drawing.Image)
        Me.tbarButtonSortDesc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonSortDesc.Name = "tbarButtonSortDesc"
        Me.tbarButtonSortDesc.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonSortDesc.Text = "Sort Descending"
        Me.tbarButtonSortDesc.Visible = False
        '
        'tbarButtonSep3
        '
        Me.tbarButtonSep3.Name = "tbarButtonSep3"
        Me.tbarButtonSep3.Size = New System.Drawing.Size(6, 25)
        '
        'tbarButtonTop
        '
        Me.tbarButtonTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonTop.Image = CType(resources.GetObject("tbarButtonTop.Image"), System.Drawing.Image)
        Me.tbarButtonTop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonTop.Name = "tbarButtonTop"
        Me.tbarButtonTop.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonTop.Text = "Move Top"
        '
        'tbarButtonUp
        '
        Me.tbarButtonUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonUp.Image = CType(resources.GetObject("tbarButtonUp.Image"), System.Drawing.Image)
        Me.tbarButtonUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonUp.Name = "tbarButtonUp"
        Me.tbarButtonUp.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonUp.Text = "Move Up"
        '
        'tbarButtonDown
        '
        Me.tbarButtonDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonDown.Image = CType(resources.GetObject("tbarButtonDown.Image"), System.Drawing.Image)
        Me.tbarButtonDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonDown.Name = "tbarButtonDown"
        Me.tbarButtonDown.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonDown.Text = "Move Down"
        '
        'tbarButtonBottom
        '
        Me.tbarButtonBottom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonBottom.Image = CType(resources.GetObject("tbarButtonBottom.Image"), System.Drawing.Image)
        Me.tbarButtonBottom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonBottom.Name = "tbarButtonBottom"
        Me.tbarButtonBottom.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonBottom.Text = "Move Bottom"
        '
        'tbarButtonSep4
        '
        Me.tbarButtonSep4.Name = "tbarButtonSep4"
        Me.tbarButtonSep4.Size = New System.Drawing.Size(6, 25)
        '
        'tbarButtonHelp
        '
        Me.tbarButtonHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbarButtonHelp.Image = CType(resources.GetObject("tbarButtonHelp.Image"), System.Drawing.Image)
        Me.tbarButtonHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbarButtonHelp.Name = "tbarButtonHelp"
        Me.tbarButtonHelp.Size = New System.Drawing.Size(23, 22)
        Me.tbarButtonHelp.Text = "Help"
        '
        'tbarCustomCommandSep
        '
        Me.tbarCustomCommandSep.Name = "tbarCustomCommandSep"
        Me.tbarCustomCommandSep.Size = New System.Drawing.Size(6, 25)
        '
        'ZalleviaSubType
        '
        Me.Controls.Add(Me.tbar)
        Me.Controls.Add(Me.flexSubType)
        Me.Controls.Add(Me.sbar)
        Me.Name = "ZalleviaSubType"
        Me.Size = New System.Drawing.Size(444, 235)
        CType(Me.sbarPanelCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.flexSubType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbar.ResumeLayout(False)
        Me.tbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbar As System.Windows.Forms.ToolStrip
    Friend WithEvents tbarButtonNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonInPlaceEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbarButtonFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbarButtonTop As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonDown As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonBottom As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonSortAsc As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonSortDesc As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarButtonSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbarButtonSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbarButtonHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbarCustomCommandSep As System.Windows.Forms.ToolStripSeparator


End Class
