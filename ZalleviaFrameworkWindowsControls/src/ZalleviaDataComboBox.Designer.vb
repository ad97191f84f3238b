Imports System.ComponentModel
Imports System.ComponentModel.Design

Partial Class ZalleviaDataComboBox
    Inherits ZalleviaDataFieldControlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ucCombo As Infragistics.Win.UltraWinGrid.UltraCombo

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ucCombo = New Infragistics.Win.UltraWinGrid.UltraCombo
        CType(Me.ucCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ucCombo
        '
        Me.ucCombo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.ucCombo.DisplayMember = ""
        Me.ucCombo.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        Me.ucCombo.Location = New System.Drawing.Point(104, 0)
        Me.ucCombo.Name = "ucCombo"
        Me.ucCombo.Size = New System.Drawing.Size(248, 22)
        Me.ucCombo.TabIndex = 2
        Me.ucCombo.ValueMember = ""
        '
        'ZalleviaDataComboBox
        '
        Me.Controls.Add(Me.ucCombo)
        Me.Name = "ZalleviaDataComboBox"
        Me.Controls.SetChildIndex(Me.ucCombo, 0)
        CType(Me.ucCombo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
