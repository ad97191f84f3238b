Partial Class frmNotes
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ntView As Zallevia.Framework.WindowsControls.NoteView
    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents pnlClose As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNotes))
        Me.ntView = New Zallevia.Framework.WindowsControls.NoteView
        Me.btnClose = New System.Windows.Forms.Button
        Me.pnlClose = New System.Windows.Forms.Panel
        Me.pnlClose.SuspendLayout()
        Me.SuspendLayout()
        '
        'ntView
        '
        Me.ntView.DataControl = Nothing
        Me.ntView.DisableGeDataTransfer = False
        Me.ntView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ntView.EntityID = CType(0, Long)
        Me.ntView.EntityName = Nothing
        Me.ntView.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ntView.Location = New System.Drawing.Point(0, 0)
        Me.ntView.Name = "ntView"
        Me.ntView.NoteID = CType(0, Long)
        Me.ntView.RecordID = CType(0, Long)
        Me.ntView.Size = New System.Drawing.Size(568, 309)
        Me.ntView.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnClose.Location = New System.Drawing.Point(496, 8)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(64, 25)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "&Close"
        '
        'pnlClose
        '
        Me.pnlClose.Controls.Add(Me.btnClose)
        Me.pnlClose.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlClose.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.pnlClose.Location = New System.Drawing.Point(0, 269)
        Me.pnlClose.Name = "pnlClose"
        Me.pnlClose.Size = New System.Drawing.Size(568, 40)
        Me.pnlClose.TabIndex = 2
        '
        'frmNotes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(568, 309)
        Me.Controls.Add(Me.pnlClose)
        Me.Controls.Add(Me.ntView)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmNotes"
        Me.Text = "Zallevia Notes Viewer"
        Me.pnlClose.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
