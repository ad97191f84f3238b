Partial Class frmMultipleSelectList
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cmbListType As System.Windows.Forms.ComboBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblService As System.Windows.Forms.Label
    Friend WithEvents cmbEntity As System.Windows.Forms.ComboBox
    Friend WithEvents ugLists As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents udLists As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim UltraGridBand2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Select")
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("ListID")
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Description")
        Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Type")
        Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Service")
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RecordCount")
        Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Select")
        Dim UltraDataColumn2 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("ListID")
        Dim UltraDataColumn3 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name")
        Dim UltraDataColumn4 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Description")
        Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Type")
        Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Service")
        Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RecordCount")
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMultipleSelectList))
        Me.lblID = New System.Windows.Forms.Label
        Me.txtID = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblType = New System.Windows.Forms.Label
        Me.cmbListType = New System.Windows.Forms.ComboBox
        Me.lblService = New System.Windows.Forms.Label
        Me.cmbEntity = New System.Windows.Forms.ComboBox
        Me.cmdFind = New System.Windows.Forms.Button
        Me.ugLists = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.udLists = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.ugLists, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udLists, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblID
        '
        Me.lblID.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.lblID.Location = New System.Drawing.Point(-2, 8)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(64, 16)
        Me.lblID.TabIndex = 0
        Me.lblID.Text = "ID"
        Me.lblID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(64, 6)
        Me.txtID.Name = "txtID"
        Me.txtID.TabIndex = 0
        Me.txtID.Text = ""
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.lblName.Location = New System.Drawing.Point(-2, 36)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(64, 14)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "Name"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(64, 32)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(200, 20)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = ""
        '
        'lblType
        '
        Me.lblType.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.lblType.Location = New System.Drawing.Point(-2, 61)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(64, 16)
        Me.lblType.TabIndex = 4
        Me.lblType.Text = "Type"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbListType
        '
        Me.cmbListType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbListType.Location = New System.Drawing.Point(64, 58)
        Me.cmbListType.Name = "cmbListType"
        Me.cmbListType.Size = New System.Drawing.Size(200, 21)
        Me.cmbListType.TabIndex = 2
        '
        'lblService
        '
        Me.lblService.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.lblService.Location = New System.Drawing.Point(-2, 88)
        Me.lblService.Name = "lblService"
        Me.lblService.Size = New System.Drawing.Size(64, 16)
        Me.lblService.TabIndex = 6
        Me.lblService.Text = "Service"
        Me.lblService.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbEntity
        '
        Me.cmbEntity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEntity.Location = New System.Drawing.Point(64, 85)
        Me.cmbEntity.Name = "cmbEntity"
        Me.cmbEntity.Size = New System.Drawing.Size(200, 21)
        Me.cmbEntity.TabIndex = 3
        '
        'cmdFind
        '
        Me.cmdFind.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cmdFind.Location = New System.Drawing.Point(272, 85)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(56, 21)
        Me.cmdFind.TabIndex = 4
        Me.cmdFind.Text = "&Find"
        '
        'ugLists
        '
        Me.ugLists.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ugLists.Cursor = System.Windows.Forms.Cursors.Default
        Me.ugLists.DataMember = "Band 0"
        Me.ugLists.DataSource = Me.udLists
        UltraGridColumn1.Width = 54
        UltraGridColumn2.Header.Caption = "List ID"
        UltraGridColumn2.Width = 61
        UltraGridColumn3.Width = 131
        UltraGridColumn4.Width = 94
        UltraGridColumn5.Header.Caption = "List Type"
        UltraGridColumn5.Width = 87
        UltraGridColumn6.Width = 92
        UltraGridColumn7.Header.Caption = "Record Count"
        UltraGridColumn7.Width = 78
        UltraGridBand2.Columns.Add(UltraGridColumn1)
        UltraGridBand2.Columns.Add(UltraGridColumn2)
        UltraGridBand2.Columns.Add(UltraGridColumn3)
        UltraGridBand2.Columns.Add(UltraGridColumn4)
        UltraGridBand2.Columns.Add(UltraGridColumn5)
        UltraGridBand2.Columns.Add(UltraGridColumn6)
        UltraGridBand2.Columns.Add(UltraGridColumn7)
        Me.ugLists.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
        Me.ugLists.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugLists.Location = New System.Drawing.Point(2, 112)
        Me.ugLists.Name = "ugLists"
        Me.ugLists.Size = New System.Drawing.Size(620, 190)
        Me.ugLists.TabIndex = 5
        '
        'udLists
        '
        UltraDataColumn1.DataType = GetType(Boolean)
        UltraDataColumn2.DataType = GetType(Long)
        Me.udLists.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn2, UltraDataColumn3, UltraDataColumn4, UltraDataColumn5, UltraDataColumn6, UltraDataColumn7})
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(544, 8)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(544, 36)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "&Cancel"
        '
        'frmMultipleSelectList
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(624, 305)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.ugLists)
        Me.Controls.Add(Me.cmdFind)
        Me.Controls.Add(Me.cmbEntity)
        Me.Controls.Add(Me.lblService)
        Me.Controls.Add(Me.cmbListType)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblID)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmMultipleSelectList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Zallevia List Selection"
        CType(Me.ugLists, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udLists, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
