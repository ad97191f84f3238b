Partial Class ZalleviaCodeEditor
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

    Friend WithEvents codMain As ZalleviaUnboundCodeEditor
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim Document1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document
        Me.codMain = New Zallevia.Framework.WindowsControls.ZalleviaUnboundCodeEditor
        Me.SuspendLayout()
        '
        'codMain
        '
        Me.codMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.codMain.Application = Nothing
        Document1.LineModificationMarkingEnabled = True
        Document1.Outlining.Mode = ActiproSoftware.SyntaxEditor.OutliningMode.Automatic
        Me.codMain.Document = Document1
        Me.codMain.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.codMain.Language = ZalleviaScriptLanguage.VBDotNET
        Me.codMain.LineNumberMarginVisible = True
        Me.codMain.Location = New System.Drawing.Point(96, 0)
        Me.codMain.Name = "codMain"
        Me.codMain.ScriptTypeID = 0
        Me.codMain.Size = New System.Drawing.Size(320, 184)
        Me.codMain.TabIndex = 2
        Me.codMain.VerticalScrollBarHintEnabled = True
        '
        'ZalleviaCodeEditor
        '
        Me.Controls.Add(Me.codMain)
        Me.LabelFont = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelRequiredFont = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSize = New System.Drawing.Size(100, 508)
        Me.Name = "ZalleviaCodeEditor"
        Me.Size = New System.Drawing.Size(416, 184)
        Me.Controls.SetChildIndex(Me.codMain, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
