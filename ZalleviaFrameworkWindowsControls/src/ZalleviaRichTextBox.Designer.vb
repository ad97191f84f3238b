Partial Class ZalleviaRichTextBox
    Inherits Global.Zallevia.Framework.WindowsControls.ZalleviaDataFieldControlBase

    'Component overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents RichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents FormatTextToolbar1 As Zallevia.Framework.WindowsControls.FormatTextToolbar
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.FormatTextToolbar1 = New Zallevia.Framework.WindowsControls.FormatTextToolbar
        Me.RichTextBox = New System.Windows.Forms.RichTextBox
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlMain.Controls.Add(Me.FormatTextToolbar1)
        Me.pnlMain.Controls.Add(Me.RichTextBox)
        Me.pnlMain.Location = New System.Drawing.Point(106, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(533, 219)
        Me.pnlMain.TabIndex = 3
        '
        'FormatTextToolbar1
        '
        Me.FormatTextToolbar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.FormatTextToolbar1.Location = New System.Drawing.Point(0, 0)
        Me.FormatTextToolbar1.MaximumSize = New System.Drawing.Size(9999, 25)
        Me.FormatTextToolbar1.MinimumSize = New System.Drawing.Size(0, 25)
        Me.FormatTextToolbar1.Name = "FormatTextToolbar1"
        Me.FormatTextToolbar1.Size = New System.Drawing.Size(533, 25)
        Me.FormatTextToolbar1.TabIndex = 4
        '
        'RichTextBox
        '
        Me.RichTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.RichTextBox.Location = New System.Drawing.Point(0, 25)
        Me.RichTextBox.Name = "RichTextBox"
        Me.RichTextBox.Size = New System.Drawing.Size(533, 194)
        Me.RichTextBox.TabIndex = 3
        Me.RichTextBox.Text = ""
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = ""
        '
        'ZalleviaRichTextBox
        '
        Me.Controls.Add(Me.pnlMain)
        Me.LabelSize = New System.Drawing.Size(100, 463)
        Me.Name = "ZalleviaRichTextBox"
        Me.Size = New System.Drawing.Size(639, 219)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Controls.SetChildIndex(Me.pnlMain, 0)
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
