Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class EmailControl
    Inherits FormComponent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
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
        Me.EmailFieldList = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'EmailFieldList
        '
        Me.EmailFieldList.Dock = System.Windows.Forms.DockStyle.Left
        Me.EmailFieldList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EmailFieldList.FormattingEnabled = True
        Me.EmailFieldList.Location = New System.Drawing.Point(0, 0)
        Me.EmailFieldList.Name = "EmailFieldList"
        Me.EmailFieldList.Size = New System.Drawing.Size(109, 21)
        Me.EmailFieldList.TabIndex = 1
        '
        'EmailControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.EmailFieldList)
        Me.MaximumSize = New System.Drawing.Size(0, 21)
        Me.MinimumSize = New System.Drawing.Size(0, 21)
        Me.Name = "EmailControl"
        Me.Size = New System.Drawing.Size(0, 21)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents EmailFieldList As System.Windows.Forms.ComboBox

End Class
