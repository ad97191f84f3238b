<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GroupBox
    Inherits FormComponent

    'UserControl overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainGroupBox = New System.Windows.Forms.GroupBox
        Me.SuspendLayout()
        '
        'MainGroupBox
        '
        Me.MainGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.MainGroupBox.Name = "MainGroupBox"
        Me.MainGroupBox.Size = New System.Drawing.Size(150, 150)
        Me.MainGroupBox.TabIndex = 0
        Me.MainGroupBox.TabStop = False
        Me.MainGroupBox.Text = "<Insert Text>"
        '
        'GroupBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainGroupBox)
        Me.Name = "GroupBox"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainGroupBox As System.Windows.Forms.GroupBox

End Class
