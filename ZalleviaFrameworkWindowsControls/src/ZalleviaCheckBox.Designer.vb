Partial Class ZalleviaCheckBox
    Inherits ZalleviaDataFieldControlBase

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

    Friend WithEvents chkInternal As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.chkInternal = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'chkInternal
        '
        Me.chkInternal.AutoEllipsis = True
        Me.chkInternal.BackColor = System.Drawing.Color.Transparent
        Me.chkInternal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkInternal.Location = New System.Drawing.Point(0, 0)
        Me.chkInternal.Name = "chkInternal"
        Me.chkInternal.Size = New System.Drawing.Size(104, 16)
        Me.chkInternal.TabIndex = 2
        Me.chkInternal.UseVisualStyleBackColor = False
        '
        'ZalleviaCheckBox
        '
        Me.Controls.Add(Me.chkInternal)
        Me.LabelTextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Name = "ZalleviaCheckBox"
        Me.Size = New System.Drawing.Size(104, 16)
        Me.Controls.SetChildIndex(Me.chkInternal, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
