Partial Class CodeScriptComponent
    Inherits WindowsControls.FormComponent

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents ScriptButtons As ScriptButtons
    Friend WithEvents txtScript As WindowsControls.ZalleviaCodeEditor
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ScriptButtons = New Zallevia.Framework.WindowsControls.ScriptButtons
        Me.txtScript = New Zallevia.Framework.WindowsControls.ZalleviaCodeEditor
        Me.SuspendLayout()
        '
        'ScriptButtons
        '
        Me.ScriptButtons.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScriptButtons.Location = New System.Drawing.Point(0, 0)
        Me.ScriptButtons.Name = "ScriptButtons"
        Me.ScriptButtons.ScriptType = Nothing
        Me.ScriptButtons.ScriptTypeID = -1
        Me.ScriptButtons.Size = New System.Drawing.Size(285, 24)
        Me.ScriptButtons.TabIndex = 0
        '
        'txtScript
        '
        Me.txtScript.Application = Nothing
        Me.txtScript.BackColor = System.Drawing.SystemColors.Control
        Me.txtScript.DataControl = Nothing
        Me.txtScript.DataField = Nothing
        Me.txtScript.DisableGeDataTransfer = False
        Me.txtScript.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtScript.LabelFont = New System.Drawing.Font("Tahoma", 8.0!)
        Me.txtScript.LabelRequiredFont = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtScript.LabelSize = New System.Drawing.Size(100, 179)
        Me.txtScript.LabelTextAlign = System.Drawing.ContentAlignment.TopRight
        Me.txtScript.Location = New System.Drawing.Point(0, 24)
        Me.txtScript.Margin = New System.Windows.Forms.Padding(2)
        Me.txtScript.Name = "txtScript"
        Me.txtScript.ShowLabel = False
        Me.txtScript.Size = New System.Drawing.Size(285, 182)
        Me.txtScript.TabIndex = 1
        Me.txtScript.Value = ""
        '
        'CodeScriptComponent
        '
        Me.Controls.Add(Me.txtScript)
        Me.Controls.Add(Me.ScriptButtons)
        Me.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CodeScriptComponent"
        Me.Size = New System.Drawing.Size(285, 206)
        Me.ResumeLayout(False)

    End Sub

End Class
