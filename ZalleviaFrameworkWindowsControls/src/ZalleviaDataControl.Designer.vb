Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class ZalleviaDataControl
    Inherits System.Windows.Forms.UserControl


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        components = New System.ComponentModel.Container
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Data Form")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE")
        Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AND_CLOSE")
        Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AND_NEW")
        Dim ButtonTool125 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DELETE_RECORD")
        Dim ButtonTool2_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PRINT")
        Dim ButtonTool126 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FIND")
        Dim ButtonTool127 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CLOSE")
        Dim ButtonTool128 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RECORD_HISTORY")
        Dim ButtonTool129 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SHOW_CHANGES_SINCE_LAST_SAVE")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("REVERT_TO_SAVED")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SHOW_DEPENDENCIES")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NEW_FROM_TEMPLATE")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AS_TEMPLATE")
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AS_PENDING")
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CLONE")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ADD_TO_LIST")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NOTES")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HELP")
        Dim ButtonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SHOW_ALERTS")
        Dim ButtonTool2_3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE")
        Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool28_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AND_CLOSE")
        Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool29_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PRINT")
        Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool126_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FIND")
        Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool125_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AND_NEW")
        Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool6_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NEW_FROM_TEMPLATE")
        Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool7_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AS_TEMPLATE")
        Dim Appearance33 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool8_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CLONE")
        Dim Appearance34 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool129_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RECORD_HISTORY")
        Dim Appearance35 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool4_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SHOW_DEPENDENCIES")
        Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool129_3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SHOW_CHANGES_SINCE_LAST_SAVE")
        Dim Appearance36 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool3_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("REVERT_TO_SAVED")
        Dim Appearance37 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool128_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DELETE_RECORD")
        Dim Appearance38 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool9_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ADD_TO_LIST")
        Dim Appearance39 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool10_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NOTES")
        Dim Appearance40 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool11_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HELP")
        Dim Appearance41 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool127_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CLOSE")
        Dim Appearance42 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool7_3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SAVE_AS_PENDING")
        Dim Appearance43 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool32_2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SHOW_ALERTS")
        Dim Appearance44 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ButtonTool2_4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ButtonTool1")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZalleviaDataControl))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ttNotes = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbarMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.ZalleviaDataControl_Fill_Panel = New System.Windows.Forms.Panel
        Me.ZalleviaDataControl_Fill_Panel_Fill_Panel = New System.Windows.Forms.Panel
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.grpLine = New System.Windows.Forms.GroupBox
        CType(Me.tbarMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ZalleviaDataControl_Fill_Panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cmdOK.Location = New System.Drawing.Point(448, 1)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(69, 23)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.cmdCancel.Location = New System.Drawing.Point(519, 1)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(69, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.Visible = False
        '
        'tbarMain
        '
        Me.tbarMain.DesignerFlags = 1
        Me.tbarMain.DockWithinContainer = Me.ZalleviaDataControl_Fill_Panel
        Me.tbarMain.ImageListSmall = Me.imgList
        Me.tbarMain.LockToolbars = True
        Me.tbarMain.ShowMenuShadows = Infragistics.Win.DefaultableBoolean.[False]
        Me.tbarMain.ShowShortcutsInToolTips = True
        Me.tbarMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.Text = "Data Form"
        ButtonTool2_2.InstanceProps.IsFirstInGroup = True
        ButtonTool129.InstanceProps.IsFirstInGroup = True
        ButtonTool4.InstanceProps.IsFirstInGroup = True
        ButtonTool5.InstanceProps.IsFirstInGroup = True
        ButtonTool9.InstanceProps.IsFirstInGroup = True
        ButtonTool11.InstanceProps.IsFirstInGroup = True
        UltraToolbar1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool2, ButtonTool28, ButtonTool29, ButtonTool125, ButtonTool2_2, ButtonTool126, ButtonTool127, ButtonTool128, ButtonTool129, ButtonTool3, ButtonTool4, ButtonTool5, ButtonTool6, ButtonTool7, ButtonTool8, ButtonTool9, ButtonTool10, ButtonTool11, ButtonTool32})
        Me.tbarMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Me.tbarMain.ToolbarSettings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        Me.tbarMain.ToolbarSettings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        Me.tbarMain.ToolbarSettings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        Me.tbarMain.ToolbarSettings.AllowDockTop = Infragistics.Win.DefaultableBoolean.[True]
        Me.tbarMain.ToolbarSettings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        Me.tbarMain.ToolbarSettings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        Me.tbarMain.ToolbarSettings.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.None
        ButtonTool2_3.SharedProps.AllowMultipleInstances = False
        Appearance27.Image = 0
        ButtonTool2_3.SharedProps.AppearancesSmall.Appearance = Appearance27
        ButtonTool2_3.SharedProps.Caption = "Sa&ve"
        ButtonTool2_3.SharedProps.CustomizerCaption = "Save"
        ButtonTool2_3.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        ButtonTool28_2.SharedProps.AllowMultipleInstances = False
        Appearance28.Image = 13
        ButtonTool28_2.SharedProps.AppearancesSmall.Appearance = Appearance28
        ButtonTool28_2.SharedProps.Caption = "&Save and Close"
        ButtonTool28_2.SharedProps.CustomizerCaption = "Save and Close"
        ButtonTool28_2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS
        ButtonTool29_2.SharedProps.AllowMultipleInstances = False
        Appearance29.Image = 1
        ButtonTool29_2.SharedProps.AppearancesSmall.Appearance = Appearance29
        ButtonTool29_2.SharedProps.Caption = "&Print"
        ButtonTool29_2.SharedProps.CustomizerCaption = "Print"
        ButtonTool29_2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        ButtonTool126_2.SharedProps.AllowMultipleInstances = False
        Appearance30.Image = 2
        ButtonTool126_2.SharedProps.AppearancesSmall.Appearance = Appearance30
        ButtonTool126_2.SharedProps.Caption = "&Find"
        ButtonTool126_2.SharedProps.CustomizerCaption = "Find"
        ButtonTool126_2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        ButtonTool125_2.SharedProps.AllowMultipleInstances = False
        Appearance31.Image = 14
        ButtonTool125_2.SharedProps.AppearancesSmall.Appearance = Appearance31
        ButtonTool125_2.SharedProps.Caption = "Save and &New"
        ButtonTool125_2.SharedProps.CustomizerCaption = "Save and &New"
        ButtonTool125_2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        ButtonTool6_2.SharedProps.AllowMultipleInstances = False
        Appearance32.Image = 17
        ButtonTool6_2.SharedProps.AppearancesSmall.Appearance = Appearance32
        ButtonTool6_2.SharedProps.Caption = "New From Template"
        ButtonTool6_2.SharedProps.CustomizerCaption = "New From Template"
        ButtonTool6_2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftN
        ButtonTool7_2.SharedProps.AllowMultipleInstances = False
        Appearance33.Image = 16
        ButtonTool7_2.SharedProps.AppearancesSmall.Appearance = Appearance33
        ButtonTool7_2.SharedProps.Caption = "Save As Template"
        ButtonTool7_2.SharedProps.CustomizerCaption = "Save As Template"
        ButtonTool8_2.SharedProps.AllowMultipleInstances = False
        Appearance34.Image = 11
        ButtonTool8_2.SharedProps.AppearancesSmall.Appearance = Appearance34
        ButtonTool8_2.SharedProps.Caption = "&Clone"
        ButtonTool8_2.SharedProps.CustomizerCaption = "Clone"
        ButtonTool129_2.SharedProps.AllowMultipleInstances = False
        Appearance35.Image = 7
        ButtonTool129_2.SharedProps.AppearancesSmall.Appearance = Appearance35
        ButtonTool129_2.SharedProps.Caption = "&Record History"
        ButtonTool129_2.SharedProps.CustomizerCaption = "Record History"
        ButtonTool129_2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        ButtonTool4_2.SharedProps.AllowMultipleInstances = False
        Appearance26.Image = 12
        ButtonTool4_2.SharedProps.AppearancesSmall.Appearance = Appearance26
        ButtonTool4_2.SharedProps.Caption = "Show Dependencies"
        ButtonTool4_2.SharedProps.CustomizerCaption = "Show Dependencies"
        ButtonTool129_3.SharedProps.AllowMultipleInstances = False
        Appearance36.Image = 8
        ButtonTool129_3.SharedProps.AppearancesSmall.Appearance = Appearance36
        ButtonTool129_3.SharedProps.Caption = "Show Changes Since Last Save"
        ButtonTool129_3.SharedProps.CustomizerCaption = "Show Changes Since Last Save"
        ButtonTool129_3.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        ButtonTool3_2.SharedProps.AllowMultipleInstances = False
        Appearance37.Image = 9
        ButtonTool3_2.SharedProps.AppearancesSmall.Appearance = Appearance37
        ButtonTool3_2.SharedProps.Caption = "Revert To Saved"
        ButtonTool3_2.SharedProps.CustomizerCaption = "Revert To Saved"
        ButtonTool128_2.SharedProps.AllowMultipleInstances = False
        Appearance38.Image = 4
        ButtonTool128_2.SharedProps.AppearancesSmall.Appearance = Appearance38
        ButtonTool128_2.SharedProps.Caption = "Delete Record"
        ButtonTool128_2.SharedProps.CustomizerCaption = "Delete Record"
        ButtonTool9_2.SharedProps.AllowMultipleInstances = False
        Appearance39.Image = 15
        ButtonTool9_2.SharedProps.AppearancesSmall.Appearance = Appearance39
        ButtonTool9_2.SharedProps.Caption = "Add To List"
        ButtonTool9_2.SharedProps.CustomizerCaption = "Add To List"
        ButtonTool10_2.SharedProps.AllowMultipleInstances = False
        Appearance40.Image = 6
        ButtonTool10_2.SharedProps.AppearancesSmall.Appearance = Appearance40
        ButtonTool10_2.SharedProps.Caption = "Notes"
        ButtonTool10_2.SharedProps.CustomizerCaption = "Notes"
        ButtonTool11_2.SharedProps.AllowMultipleInstances = False
        Appearance41.Image = 5
        ButtonTool11_2.SharedProps.AppearancesSmall.Appearance = Appearance41
        ButtonTool11_2.SharedProps.Caption = "&Help"
        ButtonTool11_2.SharedProps.CustomizerCaption = "Help"
        ButtonTool11_2.SharedProps.Shortcut = System.Windows.Forms.Shortcut.F1
        ButtonTool127_2.SharedProps.AllowMultipleInstances = False
        Appearance42.Image = 10
        ButtonTool127_2.SharedProps.AppearancesSmall.Appearance = Appearance42
        ButtonTool127_2.SharedProps.Caption = "&Close"
        ButtonTool127_2.SharedProps.CustomizerCaption = "Close"
        Appearance43.Image = 18
        ButtonTool7_3.SharedProps.AppearancesSmall.Appearance = Appearance43
        ButtonTool7_3.SharedProps.Caption = "Save As Pending"
        ButtonTool32_2.SharedProps.AllowMultipleInstances = False
        Appearance44.Image = 19
        ButtonTool32_2.SharedProps.AppearancesSmall.Appearance = Appearance44
        ButtonTool32_2.SharedProps.Caption = "Show Alerts"
        ButtonTool32_2.SharedProps.CustomizerCaption = "Show Alerts"
        Me.tbarMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool2_3, ButtonTool28_2, ButtonTool29_2, ButtonTool126_2, ButtonTool125_2, ButtonTool6_2, ButtonTool7_2, ButtonTool8_2, ButtonTool129_2, ButtonTool4_2, ButtonTool129_3, ButtonTool3_2, ButtonTool128_2, ButtonTool9_2, ButtonTool10_2, ButtonTool11_2, ButtonTool127_2, ButtonTool7_3, ButtonTool32_2, ButtonTool2_4})
        '
        'ZalleviaDataControl_Fill_Panel
        '
        Me.ZalleviaDataControl_Fill_Panel.Controls.Add(Me.cmdCancel)
        Me.ZalleviaDataControl_Fill_Panel.Controls.Add(Me.cmdOK)
        Me.ZalleviaDataControl_Fill_Panel.Controls.Add(Me.ZalleviaDataControl_Fill_Panel_Fill_Panel)
        Me.ZalleviaDataControl_Fill_Panel.Controls.Add(Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left)
        Me.ZalleviaDataControl_Fill_Panel.Controls.Add(Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right)
        Me.ZalleviaDataControl_Fill_Panel.Controls.Add(Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top)
        Me.ZalleviaDataControl_Fill_Panel.Controls.Add(Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom)
        Me.ZalleviaDataControl_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ZalleviaDataControl_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ZalleviaDataControl_Fill_Panel.Location = New System.Drawing.Point(0, 0)
        Me.ZalleviaDataControl_Fill_Panel.Name = "ZalleviaDataControl_Fill_Panel"
        Me.ZalleviaDataControl_Fill_Panel.Size = New System.Drawing.Size(592, 26)
        Me.ZalleviaDataControl_Fill_Panel.TabIndex = 0
        '
        'ZalleviaDataControl_Fill_Panel_Fill_Panel
        '
        Me.ZalleviaDataControl_Fill_Panel_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ZalleviaDataControl_Fill_Panel_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ZalleviaDataControl_Fill_Panel_Fill_Panel.Location = New System.Drawing.Point(0, 52)
        Me.ZalleviaDataControl_Fill_Panel_Fill_Panel.Name = "ZalleviaDataControl_Fill_Panel_Fill_Panel"
        Me.ZalleviaDataControl_Fill_Panel_Fill_Panel.Size = New System.Drawing.Size(592, 0)
        Me.ZalleviaDataControl_Fill_Panel_Fill_Panel.TabIndex = 0
        '
        '_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left
        '
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 52)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.Name = "_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left"
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 0)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Left.ToolbarsManager = Me.tbarMain
        '
        '_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right
        '
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(592, 52)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.Name = "_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right"
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 0)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Right.ToolbarsManager = Me.tbarMain
        '
        '_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top
        '
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.Name = "_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top"
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(592, 52)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Top.ToolbarsManager = Me.tbarMain
        '
        '_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom
        '
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 26)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.Name = "_ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom"
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(592, 0)
        Me._ZalleviaDataControl_Fill_Panel_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.tbarMain
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgList.Images.SetKeyName(0, "")
        Me.imgList.Images.SetKeyName(1, "")
        Me.imgList.Images.SetKeyName(2, "")
        Me.imgList.Images.SetKeyName(3, "")
        Me.imgList.Images.SetKeyName(4, "")
        Me.imgList.Images.SetKeyName(5, "")
        Me.imgList.Images.SetKeyName(6, "")
        Me.imgList.Images.SetKeyName(7, "")
        Me.imgList.Images.SetKeyName(8, "")
        Me.imgList.Images.SetKeyName(9, "")
        Me.imgList.Images.SetKeyName(10, "")
        Me.imgList.Images.SetKeyName(11, "")
        Me.imgList.Images.SetKeyName(12, "")
        Me.imgList.Images.SetKeyName(13, "")
        Me.imgList.Images.SetKeyName(14, "")
        Me.imgList.Images.SetKeyName(15, "")
        Me.imgList.Images.SetKeyName(16, "")
        Me.imgList.Images.SetKeyName(17, "")
        Me.imgList.Images.SetKeyName(18, "History.gif")
        Me.imgList.Images.SetKeyName(19, "Symbol-Error.gif")
        Me.imgList.Images.SetKeyName(20, "Symbol Error.gif")
        '
        '_ZalleviaDataControl_Toolbars_Dock_Area_Left
        '
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.None
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Left.Name = "_ZalleviaDataControl_Toolbars_Dock_Area_Left"
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 0)
        '
        '_ZalleviaDataControl_Toolbars_Dock_Area_Right
        '
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.None
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(0, 0)
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Right.Name = "_ZalleviaDataControl_Toolbars_Dock_Area_Right"
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 0)
        '
        '_ZalleviaDataControl_Toolbars_Dock_Area_Top
        '
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.None
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Top.Name = "_ZalleviaDataControl_Toolbars_Dock_Area_Top"
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(0, 0)
        '
        '_ZalleviaDataControl_Toolbars_Dock_Area_Bottom
        '
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.None
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 0)
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Bottom.Name = "_ZalleviaDataControl_Toolbars_Dock_Area_Bottom"
        Me._ZalleviaDataControl_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(0, 0)
        '
        'grpLine
        '
        Me.grpLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLine.Location = New System.Drawing.Point(-5, 23)
        Me.grpLine.Name = "grpLine"
        Me.grpLine.Size = New System.Drawing.Size(600, 3)
        Me.grpLine.TabIndex = 3
        Me.grpLine.TabStop = False
        '
        'ZalleviaDataControl
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.grpLine)
        Me.Controls.Add(Me.ZalleviaDataControl_Fill_Panel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Name = "ZalleviaDataControl"
        Me.Size = New System.Drawing.Size(592, 26)
        CType(Me.tbarMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ZalleviaDataControl_Fill_Panel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
