Partial Class NoteView
    Inherits ZalleviaControlBase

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
    Friend WithEvents imgToolbarIcons As System.Windows.Forms.ImageList
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents btnMain As System.Windows.Forms.ToolBarButton
    Friend WithEvents ctxMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReply As System.Windows.Forms.MenuItem
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents tvNotes As System.Windows.Forms.TreeView
    Friend WithEvents rtNote As System.Windows.Forms.RichTextBox
    Friend WithEvents spltNote As System.Windows.Forms.Splitter
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NoteView))
        Me.imgToolbarIcons = New System.Windows.Forms.ImageList(components)
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.spltNote = New System.Windows.Forms.Splitter
        Me.tvNotes = New System.Windows.Forms.TreeView
        Me.rtNote = New System.Windows.Forms.RichTextBox
        Me.tbToolbar = New System.Windows.Forms.ToolBar
        Me.btnMain = New System.Windows.Forms.ToolBarButton
        Me.ctxMenu = New System.Windows.Forms.ContextMenu
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuOpen = New System.Windows.Forms.MenuItem
        Me.mnuReply = New System.Windows.Forms.MenuItem
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgToolbarIcons
        '
        Me.imgToolbarIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgToolbarIcons.ImageStream = CType(resources.GetObject("imgToolbarIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgToolbarIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.spltNote)
        Me.pnlMain.Controls.Add(Me.tvNotes)
        Me.pnlMain.Controls.Add(Me.rtNote)
        Me.pnlMain.Location = New System.Drawing.Point(0, 32)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(488, 256)
        Me.pnlMain.TabIndex = 2
        '
        'spltNote
        '
        Me.spltNote.Location = New System.Drawing.Point(200, 0)
        Me.spltNote.Name = "spltNote"
        Me.spltNote.Size = New System.Drawing.Size(8, 256)
        Me.spltNote.TabIndex = 3
        Me.spltNote.TabStop = False
        '
        'tvNotes
        '
        Me.tvNotes.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvNotes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvNotes.ImageList = Me.imgToolbarIcons
        Me.tvNotes.Indent = 15
        Me.tvNotes.Location = New System.Drawing.Point(0, 0)
        Me.tvNotes.Name = "tvNotes"
        Me.tvNotes.Size = New System.Drawing.Size(200, 256)
        Me.tvNotes.TabIndex = 2
        '
        'rtNote
        '
        Me.rtNote.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtNote.ForeColor = System.Drawing.Color.DodgerBlue
        Me.rtNote.Location = New System.Drawing.Point(0, 0)
        Me.rtNote.Name = "rtNote"
        Me.rtNote.Size = New System.Drawing.Size(488, 256)
        Me.rtNote.TabIndex = 1
        Me.rtNote.Text = ""
        '
        'tbToolbar
        '
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnMain, Me.btnRefresh})
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.imgToolbarIcons
        Me.tbToolbar.Location = New System.Drawing.Point(0, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(488, 28)
        Me.tbToolbar.TabIndex = 3
        '
        'btnMain
        '
        Me.btnMain.DropDownMenu = Me.ctxMenu
        Me.btnMain.ImageIndex = 0
        Me.btnMain.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        '
        'ctxMenu
        '
        Me.ctxMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNew, Me.mnuOpen, Me.mnuReply})
        '
        'mnuNew
        '
        Me.mnuNew.Index = 0
        Me.mnuNew.Text = "New"
        '
        'mnuOpen
        '
        Me.mnuOpen.Index = 1
        Me.mnuOpen.Text = "Open"
        '
        'mnuReply
        '
        Me.mnuReply.Index = 2
        Me.mnuReply.Text = "Reply"
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageIndex = 1
        '
        'NoteView
        '
        Me.Controls.Add(Me.tbToolbar)
        Me.Controls.Add(Me.pnlMain)
        Me.Name = "NoteView"
        Me.Size = New System.Drawing.Size(488, 288)
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
