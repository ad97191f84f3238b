Partial Class ZalleviaDataFieldControlBase

	'UserControl overrides dispose to clean up the component list.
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

	Friend WithEvents lblNoAccess As System.Windows.Forms.Label
	Friend WithEvents lblInner As System.Windows.Forms.Label

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.lblInner = New System.Windows.Forms.Label
		Me.lblNoAccess = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'lblInner
		'
		Me.lblInner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.lblInner.AutoEllipsis = True
		Me.lblInner.BackColor = System.Drawing.Color.Transparent
		Me.lblInner.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.lblInner.Location = New System.Drawing.Point(0, 2)
		Me.lblInner.Name = "lblInner"
		Me.lblInner.Size = New System.Drawing.Size(100, 19)
		Me.lblInner.TabIndex = 0
		Me.lblInner.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblNoAccess
		'
		Me.lblNoAccess.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblNoAccess.ForeColor = System.Drawing.Color.Maroon
		Me.lblNoAccess.Location = New System.Drawing.Point(0, 0)
		Me.lblNoAccess.Name = "lblNoAccess"
		Me.lblNoAccess.Size = New System.Drawing.Size(100, 23)
		Me.lblNoAccess.TabIndex = 1
		Me.lblNoAccess.Text = "No Access"
		Me.lblNoAccess.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lblNoAccess.Visible = False
		'
		'ZalleviaDataFieldControlBase
		'
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.lblInner)
		Me.Controls.Add(Me.lblNoAccess)
		Me.Name = "ZalleviaDataFieldControlBase"
		Me.Size = New System.Drawing.Size(352, 21)
		Me.ResumeLayout(False)

	End Sub

End Class
