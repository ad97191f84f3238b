Partial Class ZalleviaControlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents imgControl As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZalleviaControlBase))
        Me.imgControl = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'imgControl
        '
        Me.imgControl.ImageStream = CType(resources.GetObject("imgControl.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgControl.TransparentColor = System.Drawing.Color.Transparent
        Me.imgControl.Images.SetKeyName(0, "")
        Me.imgControl.Images.SetKeyName(1, "")
        Me.imgControl.Images.SetKeyName(2, "")
        Me.imgControl.Images.SetKeyName(3, "")
        Me.imgControl.Images.SetKeyName(4, "")
        Me.imgControl.Images.SetKeyName(5, "")
        '
        'ZalleviaControlBase
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ZalleviaControlBase"
        Me.ResumeLayout(False)

    End Sub

End Class
