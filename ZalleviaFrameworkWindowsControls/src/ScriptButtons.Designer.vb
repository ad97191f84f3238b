Partial Class ScriptButtons
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents tbMain As System.Windows.Forms.ToolBar

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tbObjects As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbReferences As System.Windows.Forms.ToolBarButton
    Friend WithEvents Images As System.Windows.Forms.ImageList
    Friend WithEvents examples As System.Windows.Forms.ToolBarButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScriptButtons))
        Me.tbMain = New System.Windows.Forms.ToolBar
        Me.tbObjects = New System.Windows.Forms.ToolBarButton
        Me.tbReferences = New System.Windows.Forms.ToolBarButton
        Me.examples = New System.Windows.Forms.ToolBarButton
        Me.Images = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'tbMain
        '
        Me.tbMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbObjects, Me.tbReferences, Me.examples})
        Me.tbMain.Divider = False
        Me.tbMain.DropDownArrows = True
        Me.tbMain.ImageList = Me.Images
        Me.tbMain.Location = New System.Drawing.Point(0, 0)
        Me.tbMain.Name = "tbMain"
        Me.tbMain.ShowToolTips = True
        Me.tbMain.Size = New System.Drawing.Size(150, 26)
        Me.tbMain.TabIndex = 0
        '
        'tbObjects
        '
        Me.tbObjects.ImageIndex = 0
        Me.tbObjects.Name = "tbObjects"
        Me.tbObjects.Tag = "objects"
        Me.tbObjects.ToolTipText = "View all Available Objects that are intrinsic to this Script Type"
        '
        'tbReferences
        '
        Me.tbReferences.ImageIndex = 1
        Me.tbReferences.Name = "tbReferences"
        Me.tbReferences.Tag = "references"
        Me.tbReferences.ToolTipText = "View All References available for this Script Type"
        '
        'examples
        '
        Me.examples.ImageIndex = 2
        Me.examples.Name = "examples"
        Me.examples.Tag = "examples"
        Me.examples.ToolTipText = "View example code for this Script Type"
        '
        'Images
        '
        Me.Images.ImageStream = CType(resources.GetObject("Images.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Images.Images.SetKeyName(0, "")
        Me.Images.Images.SetKeyName(1, "")
        Me.Images.Images.SetKeyName(2, "")
        '
        'ScriptButtons
        '
        Me.Controls.Add(Me.tbMain)
        Me.Name = "ScriptButtons"
        Me.Size = New System.Drawing.Size(150, 32)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
