<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InformationForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents grdInformation As C1.Win.C1FlexGrid.C1FlexGrid

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(InformationForm))
        Me.grdInformation = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnCopy = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.pnlSampleCode = New System.Windows.Forms.Panel
        Me.cmbLanguage = New System.Windows.Forms.ComboBox
        Me.txtSampleCode = New Zallevia.Framework.WindowsControls.ZalleviaUnboundCodeEditor
        CType(Me.grdInformation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSampleCode.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdInformation
        '
        Me.grdInformation.AllowEditing = False
        Me.grdInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdInformation.ColumnInfo = "0,0,0,0,0,85,Columns:"
        Me.grdInformation.ExtendLastCol = True
        Me.grdInformation.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.grdInformation.Location = New System.Drawing.Point(2, 2)
        Me.grdInformation.Name = "grdInformation"
        Me.grdInformation.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.grdInformation.Size = New System.Drawing.Size(479, 221)
        Me.grdInformation.Styles = New C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Tahoma, 8pt;}" & vbTab & _
            "Alternate{BackColor:Info;}" & vbTab & _
            "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" & vbTab & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & _
            "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & _
            "Frozen{BackColor:Beige;}" & vbTab & _
            "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & _
            "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & _
            "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab)
        Me.grdInformation.TabIndex = 0
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCopy.Location = New System.Drawing.Point(326, 224)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(75, 24)
        Me.btnCopy.TabIndex = 1
        Me.btnCopy.Text = "&Copy"
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnExit.Location = New System.Drawing.Point(405, 225)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "Ca&ncel"
        '
        'pnlSampleCode
        '
        Me.pnlSampleCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlSampleCode.Controls.Add(Me.cmbLanguage)
        Me.pnlSampleCode.Controls.Add(Me.txtSampleCode)
        Me.pnlSampleCode.Location = New System.Drawing.Point(3, 3)
        Me.pnlSampleCode.Name = "pnlSampleCode"
        Me.pnlSampleCode.Size = New System.Drawing.Size(477, 219)
        Me.pnlSampleCode.TabIndex = 3
        '
        'cmbLanguage
        '
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.Location = New System.Drawing.Point(2, 2)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(189, 21)
        Me.cmbLanguage.TabIndex = 5
        '
        'txtSampleCode
        '
        Me.txtSampleCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtSampleCode.Application = Nothing
        Me.txtSampleCode.Language = Zallevia.Framework.WindowsControls.ZalleviaScriptLanguage.VBDotNET
        Me.txtSampleCode.LineNumberMarginVisible = True
        Me.txtSampleCode.Location = New System.Drawing.Point(3, 26)
        Me.txtSampleCode.Name = "txtSampleCode"
        Me.txtSampleCode.ScriptTypeID = 0
        Me.txtSampleCode.Size = New System.Drawing.Size(473, 191)
        Me.txtSampleCode.SplitType = ActiproSoftware.SyntaxEditor.SyntaxEditorSplitType.None
        Me.txtSampleCode.TabIndex = 4
        Me.txtSampleCode.VerticalScrollBarHintEnabled = True
        '
        'InformationForm
        '
        Me.AcceptButton = Me.btnCopy
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(482, 250)
        Me.Controls.Add(Me.pnlSampleCode)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnCopy)
        Me.Controls.Add(Me.grdInformation)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "InformationForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.grdInformation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSampleCode.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents pnlSampleCode As System.Windows.Forms.Panel
    Friend WithEvents txtSampleCode As ZalleviaUnboundCodeEditor
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
End Class
