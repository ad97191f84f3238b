Partial Class ZalleviaAttachmentsControl
    Inherits ZalleviaControlBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuRenameCategory As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRenameAttachment As System.Windows.Forms.MenuItem
    Friend WithEvents tvwCategory As System.Windows.Forms.TreeView
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents tbarAttachment As System.Windows.Forms.ToolBar
    Friend WithEvents lstMain As System.Windows.Forms.ListView
    Friend WithEvents cMnuTree As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuNewCat As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenCat As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteCat As System.Windows.Forms.MenuItem
    Friend WithEvents imgTree As System.Windows.Forms.ImageList
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFileSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDateUpdated As System.Windows.Forms.ColumnHeader
    Friend WithEvents colWhoUpdated As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDateCreated As System.Windows.Forms.ColumnHeader
    Friend WithEvents colWhoCreated As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLocalFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents cMnuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuNewAttachment As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenAttachment As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveAttachment As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUpdateAttachment As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAttachmentSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteAttachment As System.Windows.Forms.MenuItem
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pbarStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents mnuCatSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCatSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddAttachmentFromCategory As System.Windows.Forms.MenuItem
    Friend WithEvents imgToolbar As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZalleviaAttachmentsControl))
        Me.tvwCategory = New System.Windows.Forms.TreeView
        Me.cMnuTree = New System.Windows.Forms.ContextMenu
        Me.mnuNewCat = New System.Windows.Forms.MenuItem
        Me.mnuOpenCat = New System.Windows.Forms.MenuItem
        Me.mnuCatSep1 = New System.Windows.Forms.MenuItem
        Me.mnuDeleteCat = New System.Windows.Forms.MenuItem
        Me.mnuRenameCategory = New System.Windows.Forms.MenuItem
        Me.mnuCatSep2 = New System.Windows.Forms.MenuItem
        Me.mnuAddAttachmentFromCategory = New System.Windows.Forms.MenuItem
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.tbarAttachment = New System.Windows.Forms.ToolBar
        Me.lstMain = New System.Windows.Forms.ListView
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.colDateUpdated = New System.Windows.Forms.ColumnHeader
        Me.colWhoUpdated = New System.Windows.Forms.ColumnHeader
        Me.colDateCreated = New System.Windows.Forms.ColumnHeader
        Me.colWhoCreated = New System.Windows.Forms.ColumnHeader
        Me.colFileSize = New System.Windows.Forms.ColumnHeader
        Me.colLocalFile = New System.Windows.Forms.ColumnHeader
        Me.cMnuList = New System.Windows.Forms.ContextMenu
        Me.mnuNewAttachment = New System.Windows.Forms.MenuItem
        Me.mnuOpenAttachment = New System.Windows.Forms.MenuItem
        Me.mnuSaveAttachment = New System.Windows.Forms.MenuItem
        Me.mnuUpdateAttachment = New System.Windows.Forms.MenuItem
        Me.mnuAttachmentSep1 = New System.Windows.Forms.MenuItem
        Me.mnuDeleteAttachment = New System.Windows.Forms.MenuItem
        Me.mnuRenameAttachment = New System.Windows.Forms.MenuItem
        Me.imgTree = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.lblStatus = New System.Windows.Forms.Label
        Me.pbarStatus = New System.Windows.Forms.ProgressBar
        Me.imgToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvwCategory
        '
        Me.tvwCategory.ContextMenu = Me.cMnuTree
        Me.tvwCategory.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvwCategory.LabelEdit = True
        Me.tvwCategory.Location = New System.Drawing.Point(0, 0)
        Me.tvwCategory.Name = "tvwCategory"
        Me.tvwCategory.Size = New System.Drawing.Size(166, 364)
        Me.tvwCategory.TabIndex = 0
        '
        'cMnuTree
        '
        Me.cMnuTree.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNewCat, Me.mnuOpenCat, Me.mnuCatSep1, Me.mnuDeleteCat, Me.mnuRenameCategory, Me.mnuCatSep2, Me.mnuAddAttachmentFromCategory})
        '
        'mnuNewCat
        '
        Me.mnuNewCat.Index = 0
        Me.mnuNewCat.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuNewCat.Text = "&New Category"
        '
        'mnuOpenCat
        '
        Me.mnuOpenCat.Index = 1
        Me.mnuOpenCat.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpenCat.Text = "&Open Category"
        '
        'mnuCatSep1
        '
        Me.mnuCatSep1.Index = 2
        Me.mnuCatSep1.Text = "-"
        '
        'mnuDeleteCat
        '
        Me.mnuDeleteCat.Index = 3
        Me.mnuDeleteCat.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuDeleteCat.Text = "&Delete Category"
        '
        'mnuRenameCategory
        '
        Me.mnuRenameCategory.Index = 4
        Me.mnuRenameCategory.Text = "Rena&me Category"
        '
        'mnuCatSep2
        '
        Me.mnuCatSep2.Index = 5
        Me.mnuCatSep2.Text = "-"
        '
        'mnuAddAttachmentFromCategory
        '
        Me.mnuAddAttachmentFromCategory.Index = 6
        Me.mnuAddAttachmentFromCategory.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuAddAttachmentFromCategory.Text = "&Add Attachment"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(166, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 364)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'tbarAttachment
        '
        Me.tbarAttachment.ButtonSize = New System.Drawing.Size(16, 16)
        Me.tbarAttachment.DropDownArrows = True
        Me.tbarAttachment.Location = New System.Drawing.Point(169, 0)
        Me.tbarAttachment.Name = "tbarAttachment"
        Me.tbarAttachment.ShowToolTips = True
        Me.tbarAttachment.Size = New System.Drawing.Size(510, 22)
        Me.tbarAttachment.TabIndex = 2
        '
        'lstMain
        '
        Me.lstMain.AllowDrop = True
        Me.lstMain.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colDateUpdated, Me.colWhoUpdated, Me.colDateCreated, Me.colWhoCreated, Me.colFileSize, Me.colLocalFile})
        Me.lstMain.ContextMenu = Me.cMnuList
        Me.lstMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstMain.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstMain.LabelEdit = True
        Me.lstMain.Location = New System.Drawing.Point(169, 22)
        Me.lstMain.Name = "lstMain"
        Me.lstMain.Size = New System.Drawing.Size(510, 342)
        Me.lstMain.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstMain.TabIndex = 3
        Me.lstMain.UseCompatibleStateImageBehavior = False
        Me.lstMain.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Name"
        Me.colName.Width = 200
        '
        'colDateUpdated
        '
        Me.colDateUpdated.Text = "Last Updated"
        Me.colDateUpdated.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colDateUpdated.Width = 130
        '
        'colWhoUpdated
        '
        Me.colWhoUpdated.Text = "Updated By"
        Me.colWhoUpdated.Width = 100
        '
        'colDateCreated
        '
        Me.colDateCreated.Text = "Created"
        Me.colDateCreated.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colDateCreated.Width = 130
        '
        'colWhoCreated
        '
        Me.colWhoCreated.Text = "Created By"
        Me.colWhoCreated.Width = 100
        '
        'colFileSize
        '
        Me.colFileSize.Text = "File Size"
        Me.colFileSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colFileSize.Width = 80
        '
        'colLocalFile
        '
        Me.colLocalFile.Text = "Local Filename"
        Me.colLocalFile.Width = 400
        '
        'cMnuList
        '
        Me.cMnuList.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNewAttachment, Me.mnuOpenAttachment, Me.mnuSaveAttachment, Me.mnuUpdateAttachment, Me.mnuAttachmentSep1, Me.mnuDeleteAttachment, Me.mnuRenameAttachment})
        '
        'mnuNewAttachment
        '
        Me.mnuNewAttachment.Index = 0
        Me.mnuNewAttachment.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuNewAttachment.Text = "New Attachment"
        '
        'mnuOpenAttachment
        '
        Me.mnuOpenAttachment.DefaultItem = True
        Me.mnuOpenAttachment.Index = 1
        Me.mnuOpenAttachment.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpenAttachment.Text = "Open Attachment"
        '
        'mnuSaveAttachment
        '
        Me.mnuSaveAttachment.Index = 2
        Me.mnuSaveAttachment.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuSaveAttachment.Text = "Save Attachment"
        '
        'mnuUpdateAttachment
        '
        Me.mnuUpdateAttachment.Index = 3
        Me.mnuUpdateAttachment.Shortcut = System.Windows.Forms.Shortcut.CtrlU
        Me.mnuUpdateAttachment.Text = "Update Attachment"
        '
        'mnuAttachmentSep1
        '
        Me.mnuAttachmentSep1.Index = 4
        Me.mnuAttachmentSep1.Text = "-"
        '
        'mnuDeleteAttachment
        '
        Me.mnuDeleteAttachment.Index = 5
        Me.mnuDeleteAttachment.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuDeleteAttachment.Text = "Delete Attachment"
        '
        'mnuRenameAttachment
        '
        Me.mnuRenameAttachment.Index = 6
        Me.mnuRenameAttachment.Text = "Rename Attachment"
        '
        'imgTree
        '
        Me.imgTree.ImageStream = CType(resources.GetObject("imgTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTree.TransparentColor = System.Drawing.Color.Transparent
        Me.imgTree.Images.SetKeyName(0, "")
        Me.imgTree.Images.SetKeyName(1, "")
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.lblStatus)
        Me.pnlStatus.Controls.Add(Me.pbarStatus)
        Me.pnlStatus.Location = New System.Drawing.Point(170, 24)
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(508, 22)
        Me.pnlStatus.TabIndex = 6
        Me.pnlStatus.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.Location = New System.Drawing.Point(4, 3)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(307, 18)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Text = "Adding Attachments"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pbarStatus
        '
        Me.pbarStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbarStatus.Location = New System.Drawing.Point(312, 0)
        Me.pbarStatus.Name = "pbarStatus"
        Me.pbarStatus.Size = New System.Drawing.Size(195, 21)
        Me.pbarStatus.TabIndex = 6
        '
        'imgToolbar
        '
        Me.imgToolbar.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgToolbar.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgToolbar.TransparentColor = System.Drawing.Color.Transparent
        '
        'ZalleviaAttachmentsControl
        '
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.lstMain)
        Me.Controls.Add(Me.tbarAttachment)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.tvwCategory)
        Me.Name = "ZalleviaAttachmentsControl"
        Me.Size = New System.Drawing.Size(679, 364)
        Me.pnlStatus.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
