Partial Public Class ZalleviaTextBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZalleviaTextBox))
        Dim appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.txtInner = New System.Windows.Forms.TextBox
        Me.imgListExt = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdExt = New Zallevia.Framework.WindowsControls.ZalleviaActiveButton
        Me.imgEmail = New System.Windows.Forms.PictureBox
        Me.imgWebURL = New System.Windows.Forms.PictureBox
        CType(Me.imgEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWebURL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtInner
        '
        Me.txtInner.Location = New System.Drawing.Point(136, 0)
        Me.txtInner.Name = "txtInner"
        Me.txtInner.Size = New System.Drawing.Size(144, 20)
        Me.txtInner.TabIndex = 0
        '
        'imgListExt
        '
        Me.imgListExt.ImageStream = CType(resources.GetObject("imgListExt.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgListExt.TransparentColor = System.Drawing.Color.Transparent
        Me.imgListExt.Images.SetKeyName(0, "FileFolder")
        Me.imgListExt.Images.SetKeyName(1, "File")
        Me.imgListExt.Images.SetKeyName(2, "Calendar")
        Me.imgListExt.Images.SetKeyName(3, "RepositoryObject")
        '
        'cmdExt
        '
        appearance1.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.cmdExt.Appearance = appearance1
        Me.cmdExt.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2003Button
        Me.cmdExt.Location = New System.Drawing.Point(286, 0)
        Me.cmdExt.Name = "cmdExt"
        Me.cmdExt.ShowOutline = False
        Me.cmdExt.Size = New System.Drawing.Size(20, 22)
        Me.cmdExt.TabIndex = 1
        Me.cmdExt.ToolTipText = ""
        Me.cmdExt.Visible = False
        '
        'imgEmail
        '
        Me.imgEmail.Image = CType(resources.GetObject("imgEmail.Image"), System.Drawing.Image)
        Me.imgEmail.Location = New System.Drawing.Point(342, 5)
        Me.imgEmail.Name = "imgEmail"
        Me.imgEmail.Size = New System.Drawing.Size(15, 13)
        Me.imgEmail.TabIndex = 3
        Me.imgEmail.TabStop = False
        Me.imgEmail.Visible = False
        '
        'imgWebURL
        '
        Me.imgWebURL.Image = CType(resources.GetObject("imgWebURL.Image"), System.Drawing.Image)
        Me.imgWebURL.Location = New System.Drawing.Point(363, 5)
        Me.imgWebURL.Name = "imgWebURL"
        Me.imgWebURL.Size = New System.Drawing.Size(15, 13)
        Me.imgWebURL.TabIndex = 4
        Me.imgWebURL.TabStop = False
        Me.imgWebURL.Visible = False
        '
        'ZalleviaTextBox
        '
        Me.Controls.Add(Me.imgWebURL)
        Me.Controls.Add(Me.imgEmail)
        Me.Controls.Add(Me.cmdExt)
        Me.Controls.Add(Me.txtInner)
        Me.Name = "ZalleviaTextBox"
        Me.Size = New System.Drawing.Size(548, 21)
        Me.Controls.SetChildIndex(Me.txtInner, 0)
        Me.Controls.SetChildIndex(Me.cmdExt, 0)
        Me.Controls.SetChildIndex(Me.imgEmail, 0)
        Me.Controls.SetChildIndex(Me.imgWebURL, 0)
        CType(Me.imgEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWebURL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdExt As Zallevia.Framework.WindowsControls.ZalleviaActiveButton
    Friend WithEvents imgEmail As System.Windows.Forms.PictureBox
    Friend WithEvents imgWebURL As System.Windows.Forms.PictureBox
    Friend WithEvents imgListExt As System.Windows.Forms.ImageList
    Friend WithEvents txtInner As System.Windows.Forms.TextBox

End Class
