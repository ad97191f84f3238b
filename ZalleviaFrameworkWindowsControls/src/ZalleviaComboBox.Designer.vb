Partial Class ZalleviaComboBox

#Region " Component Designer generated code "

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
    Friend WithEvents cmbBox As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmbBox = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'cmbBox
        '
        Me.cmbBox.Location = New System.Drawing.Point(104, 0)
        Me.cmbBox.Name = "cmbBox"
        Me.cmbBox.Size = New System.Drawing.Size(248, 21)
        Me.cmbBox.TabIndex = 2
        '
        'ZalleviaComboBox
        '
        Me.Controls.Add(Me.cmbBox)
        Me.Name = "ZalleviaComboBox"
        Me.Controls.SetChildIndex(Me.cmbBox, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
