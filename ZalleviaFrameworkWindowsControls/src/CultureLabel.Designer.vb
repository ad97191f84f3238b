<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CultureLabel
    Inherits WindowsControls.FormComponent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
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
        Me.MainLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'MainLabel
        '
        Me.MainLabel.AutoEllipsis = True
        Me.MainLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLabel.Location = New System.Drawing.Point(0, 0)
        Me.MainLabel.Name = "MainLabel"
        Me.MainLabel.Size = New System.Drawing.Size(72, 18)
        Me.MainLabel.TabIndex = 0
        Me.MainLabel.Text = "Text"
        Me.MainLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CultureLabel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainLabel)
        Me.Name = "CultureLabel"
        Me.Size = New System.Drawing.Size(72, 18)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainLabel As System.Windows.Forms.Label

End Class
