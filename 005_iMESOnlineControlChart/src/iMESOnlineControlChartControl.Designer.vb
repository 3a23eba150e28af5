Option Strict Off
Option Explicit On
Partial Public Class iMESOnlineControlChartControl
	Inherits System.Windows.Forms.UserControl
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextBox2 As System.Windows.Forms.RichTextBox
    Friend WithEvents RichTextBox3 As System.Windows.Forms.RichTextBox
    Friend WithEvents iugQCItem As obraNix.obraNixControl
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ChartR As caltaTia.caltaTiaControl
	Friend WithEvents ChartT As caltaTia.caltaTiaControl
	Friend WithEvents ChartX As caltaTia.caltaTiaControl
	Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
	Friend WithEvents iMESOnlineControlChart_Fill_Panel As System.Windows.Forms.Panel
	Private WithEvents _iMESOnlineControlChart_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Private WithEvents _iMESOnlineControlChart_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Private WithEvents _iMESOnlineControlChart_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Private WithEvents _iMESOnlineControlChart_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
	Private WithEvents _iMESOnlineControlChartUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Private WithEvents _iMESOnlineControlChartUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Private WithEvents _iMESOnlineControlChartUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Private WithEvents _iMESOnlineControlChartUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Private WithEvents _iMESOnlineControlChartAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
	Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
	Friend WithEvents WindowDockingArea3 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents WindowDockingArea5 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents CtxtMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSaveGraph As System.Windows.Forms.MenuItem


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("85caf9de-89ac-43c7-a7e3-0f9985487b91"))
        Dim DockAreaPane2 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("e623c354-821d-4033-96df-a2be6176b12d"))
        Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("897e5ef7-7a09-480c-992a-12b49f46069a"), New System.Guid("85caf9de-89ac-43c7-a7e3-0f9985487b91"), -1, New System.Guid("e623c354-821d-4033-96df-a2be6176b12d"), 0)
        Dim DockAreaPane3 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedTop, New System.Guid("4d15635b-adcd-4426-9ddf-9b474d419288"))
        Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("ada6a26d-8e36-4bb9-bb37-a3f67d53b419"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("4d15635b-adcd-4426-9ddf-9b474d419288"), -1)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox()
        Me.RichTextBox3 = New System.Windows.Forms.RichTextBox()
        Me.iugQCItem = New obraNix.obraNixControl()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ChartR = New caltaTia.caltaTiaControl()
        Me.ChartT = New caltaTia.caltaTiaControl()
        Me.ChartX = New caltaTia.caltaTiaControl()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.iMESOnlineControlChart_Fill_Panel = New System.Windows.Forms.Panel()
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._iMESOnlineControlChartUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._iMESOnlineControlChartUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._iMESOnlineControlChartAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.WindowDockingArea3 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea5 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.CtxtMenu = New System.Windows.Forms.ContextMenu()
        Me.mnuSaveGraph = New System.Windows.Forms.MenuItem()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.iMESOnlineControlChart_Fill_Panel.SuspendLayout()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DockableWindow2.SuspendLayout()
        Me.WindowDockingArea5.SuspendLayout()
        Me.WindowDockingArea1.SuspendLayout()
        Me.DockableWindow1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RichTextBox1)
        Me.GroupBox2.Controls.Add(Me.RichTextBox2)
        Me.GroupBox2.Controls.Add(Me.RichTextBox3)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 18)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(156, 406)
        Me.GroupBox2.TabIndex = 126
        Me.GroupBox2.TabStop = False
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.BackColor = System.Drawing.Color.White
        Me.RichTextBox1.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(156, 120)
        Me.RichTextBox1.TabIndex = 123
        Me.RichTextBox1.Text = ""
        '
        'RichTextBox2
        '
        Me.RichTextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox2.BackColor = System.Drawing.Color.White
        Me.RichTextBox2.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox2.Location = New System.Drawing.Point(0, 120)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.Size = New System.Drawing.Size(156, 136)
        Me.RichTextBox2.TabIndex = 124
        Me.RichTextBox2.Text = ""
        '
        'RichTextBox3
        '
        Me.RichTextBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox3.BackColor = System.Drawing.Color.White
        Me.RichTextBox3.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox3.Location = New System.Drawing.Point(0, 256)
        Me.RichTextBox3.Name = "RichTextBox3"
        Me.RichTextBox3.Size = New System.Drawing.Size(156, 152)
        Me.RichTextBox3.TabIndex = 125
        Me.RichTextBox3.Text = ""
        '
        'iugQCItem
        '
        Me.iugQCItem.EnterDirection = obraNix.obraNixControl.EnterDirectionEnum.iRigth
        Me.iugQCItem.GroupBoxPromptText = "Drag a column header here to group by that column."
        Me.iugQCItem.GroupBoxTextForeColor = System.Drawing.Color.Red
        Me.iugQCItem.Identity = "IMes"
        Me.iugQCItem.LayOutFilePath = ""
        Me.iugQCItem.Location = New System.Drawing.Point(0, 18)
        Me.iugQCItem.Name = "iugQCItem"
        Me.iugQCItem.PrintFitWidthToPages = 0
        Me.iugQCItem.PrintLandscape = True
        Me.iugQCItem.PrintPageFooter = ""
        Me.iugQCItem.PrintPageFooterHAlign = Infragistics.Win.HAlign.Default
        Me.iugQCItem.PrintPageFooterHeight = 20
        Me.iugQCItem.PrintPageHeader = ""
        Me.iugQCItem.PrintPageHeaderHAlign = Infragistics.Win.HAlign.Default
        Me.iugQCItem.PrintPageHeaderHeight = 20
        Me.iugQCItem.PrintZoom = 1.0R
        Me.iugQCItem.Size = New System.Drawing.Size(223, 102)
        Me.iugQCItem.TabIndex = 120
        Me.iugQCItem.UserNo = "IMes"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.ChartR)
        Me.GroupBox1.Controls.Add(Me.ChartT)
        Me.GroupBox1.Controls.Add(Me.ChartX)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(223, 298)
        Me.GroupBox1.TabIndex = 100
        Me.GroupBox1.TabStop = False
        '
        'ChartR
        '
        Me.ChartR.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChartR.AutoScroll = True
        Me.ChartR.BackColor = System.Drawing.Color.White
        Me.ChartR.ChartBackColor = CType(16777215, Long)
        Me.ChartR.ChartHeight = 0
        Me.ChartR.ChartWidth = 0
        Me.ChartR.ClickedChartIdx = 0
        Me.ChartR.LimitLabelWidth = 100
        Me.ChartR.Location = New System.Drawing.Point(8, 112)
        Me.ChartR.Name = "ChartR"
        Me.ChartR.NumberOfIntervalsInXAxis = 10
        Me.ChartR.NumberOfIntervalsInYAxis = 2
        Me.ChartR.RightSpace = 0
        Me.ChartR.SelectionMode = caltaTia.caltaTiaControl.SelectedModeOptionType.[Single]
        Me.ChartR.ShowMenu = False
        Me.ChartR.Size = New System.Drawing.Size(206, 66)
        Me.ChartR.TabIndex = 118
        Me.ChartR.Title = "0"
        Me.ChartR.Visible = False
        Me.ChartR.XAxisDisplayRange = Nothing
        Me.ChartR.XAxisMarkType = caltaTia.caltaTiaControl.XAxisMarkTypeDataType.String
        Me.ChartR.XAxisTitle = Nothing
        Me.ChartR.XAxisValueSetting = False
        Me.ChartR.XLabelHeight = 5
        Me.ChartR.XVerticleLabelHeight = 0
        Me.ChartR.YAxisDisplayRange = Nothing
        Me.ChartR.YAxisTitle = Nothing
        Me.ChartR.YAxisValueSetting = False
        Me.ChartR.YLabelWidth = 50
        '
        'ChartT
        '
        Me.ChartT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChartT.AutoScroll = True
        Me.ChartT.BackColor = System.Drawing.Color.White
        Me.ChartT.ChartBackColor = CType(16777215, Long)
        Me.ChartT.ChartHeight = 0
        Me.ChartT.ChartWidth = 0
        Me.ChartT.ClickedChartIdx = 0
        Me.ChartT.LimitLabelWidth = 100
        Me.ChartT.Location = New System.Drawing.Point(8, 186)
        Me.ChartT.Name = "ChartT"
        Me.ChartT.NumberOfIntervalsInXAxis = 10
        Me.ChartT.NumberOfIntervalsInYAxis = 2
        Me.ChartT.RightSpace = 0
        Me.ChartT.SelectionMode = caltaTia.caltaTiaControl.SelectedModeOptionType.[Single]
        Me.ChartT.ShowMenu = False
        Me.ChartT.Size = New System.Drawing.Size(206, 104)
        Me.ChartT.TabIndex = 119
        Me.ChartT.Title = "0"
        Me.ChartT.Visible = False
        Me.ChartT.XAxisDisplayRange = Nothing
        Me.ChartT.XAxisMarkType = caltaTia.caltaTiaControl.XAxisMarkTypeDataType.String
        Me.ChartT.XAxisTitle = Nothing
        Me.ChartT.XAxisValueSetting = False
        Me.ChartT.XLabelHeight = 5
        Me.ChartT.XVerticleLabelHeight = 0
        Me.ChartT.YAxisDisplayRange = Nothing
        Me.ChartT.YAxisTitle = Nothing
        Me.ChartT.YAxisValueSetting = False
        Me.ChartT.YLabelWidth = 50
        '
        'ChartX
        '
        Me.ChartX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChartX.AutoScroll = True
        Me.ChartX.BackColor = System.Drawing.Color.White
        Me.ChartX.ChartBackColor = CType(16777215, Long)
        Me.ChartX.ChartHeight = 0
        Me.ChartX.ChartWidth = 0
        Me.ChartX.ClickedChartIdx = 0
        Me.ChartX.LimitLabelWidth = 100
        Me.ChartX.Location = New System.Drawing.Point(8, 10)
        Me.ChartX.Name = "ChartX"
        Me.ChartX.NumberOfIntervalsInXAxis = 10
        Me.ChartX.NumberOfIntervalsInYAxis = 2
        Me.ChartX.RightSpace = 0
        Me.ChartX.SelectionMode = caltaTia.caltaTiaControl.SelectedModeOptionType.[Single]
        Me.ChartX.ShowMenu = False
        Me.ChartX.Size = New System.Drawing.Size(206, 94)
        Me.ChartX.TabIndex = 117
        Me.ChartX.Title = "0"
        Me.ChartX.Visible = False
        Me.ChartX.XAxisDisplayRange = Nothing
        Me.ChartX.XAxisMarkType = caltaTia.caltaTiaControl.XAxisMarkTypeDataType.String
        Me.ChartX.XAxisTitle = Nothing
        Me.ChartX.XAxisValueSetting = False
        Me.ChartX.XLabelHeight = 5
        Me.ChartX.XVerticleLabelHeight = 0
        Me.ChartX.YAxisDisplayRange = Nothing
        Me.ChartX.YAxisTitle = Nothing
        Me.ChartX.YAxisValueSetting = False
        Me.ChartX.YLabelWidth = 50
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        '
        'iMESOnlineControlChart_Fill_Panel
        '
        Me.iMESOnlineControlChart_Fill_Panel.Controls.Add(Me.GroupBox1)
        Me.iMESOnlineControlChart_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.iMESOnlineControlChart_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.iMESOnlineControlChart_Fill_Panel.Location = New System.Drawing.Point(0, 125)
        Me.iMESOnlineControlChart_Fill_Panel.Name = "iMESOnlineControlChart_Fill_Panel"
        Me.iMESOnlineControlChart_Fill_Panel.Size = New System.Drawing.Size(223, 299)
        Me.iMESOnlineControlChart_Fill_Panel.TabIndex = 0
        '
        '_iMESOnlineControlChart_Toolbars_Dock_Area_Left
        '
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.Name = "_iMESOnlineControlChart_Toolbars_Dock_Area_Left"
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 424)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_iMESOnlineControlChart_Toolbars_Dock_Area_Right
        '
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(384, 0)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.Name = "_iMESOnlineControlChart_Toolbars_Dock_Area_Right"
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 424)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_iMESOnlineControlChart_Toolbars_Dock_Area_Top
        '
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.Name = "_iMESOnlineControlChart_Toolbars_Dock_Area_Top"
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(384, 0)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_iMESOnlineControlChart_Toolbars_Dock_Area_Bottom
        '
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 424)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.Name = "_iMESOnlineControlChart_Toolbars_Dock_Area_Bottom"
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(384, 0)
        Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraDockManager1
        '
        DockAreaPane1.DockedBefore = New System.Guid("e623c354-821d-4033-96df-a2be6176b12d")
        DockAreaPane1.FloatingLocation = New System.Drawing.Point(224, 221)
        DockAreaPane1.Size = New System.Drawing.Size(153, 349)
        DockAreaPane2.DockedBefore = New System.Guid("4d15635b-adcd-4426-9ddf-9b474d419288")
        DockAreaPane2.FloatingLocation = New System.Drawing.Point(224, 221)
        DockableControlPane1.Control = Me.GroupBox2
        DockableControlPane1.FlyoutSize = New System.Drawing.Size(142, -1)
        DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(248, 8, 120, 296)
        DockableControlPane1.Size = New System.Drawing.Size(100, 100)
        DockableControlPane1.Text = "Memo"
        DockAreaPane2.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1})
        DockAreaPane2.Size = New System.Drawing.Size(156, 424)
        DockableControlPane2.Control = Me.iugQCItem
        DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(104, 32, 144, 32)
        DockableControlPane2.Size = New System.Drawing.Size(100, 100)
        DockAreaPane3.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane2})
        DockAreaPane3.Size = New System.Drawing.Size(223, 120)
        Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1, DockAreaPane2, DockAreaPane3})
        Me.UltraDockManager1.HostControl = Me
        Me.UltraDockManager1.ShowCloseButton = False
        Me.UltraDockManager1.ShowDisabledButtons = False
        Me.UltraDockManager1.SupportThemes = False
        '
        '_iMESOnlineControlChartUnpinnedTabAreaLeft
        '
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft.Name = "_iMESOnlineControlChartUnpinnedTabAreaLeft"
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 424)
        Me._iMESOnlineControlChartUnpinnedTabAreaLeft.TabIndex = 5
        '
        '_iMESOnlineControlChartUnpinnedTabAreaRight
        '
        Me._iMESOnlineControlChartUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._iMESOnlineControlChartUnpinnedTabAreaRight.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me._iMESOnlineControlChartUnpinnedTabAreaRight.Location = New System.Drawing.Point(384, 0)
        Me._iMESOnlineControlChartUnpinnedTabAreaRight.Name = "_iMESOnlineControlChartUnpinnedTabAreaRight"
        Me._iMESOnlineControlChartUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._iMESOnlineControlChartUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 424)
        Me._iMESOnlineControlChartUnpinnedTabAreaRight.TabIndex = 6
        '
        '_iMESOnlineControlChartUnpinnedTabAreaTop
        '
        Me._iMESOnlineControlChartUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._iMESOnlineControlChartUnpinnedTabAreaTop.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me._iMESOnlineControlChartUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._iMESOnlineControlChartUnpinnedTabAreaTop.Name = "_iMESOnlineControlChartUnpinnedTabAreaTop"
        Me._iMESOnlineControlChartUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._iMESOnlineControlChartUnpinnedTabAreaTop.Size = New System.Drawing.Size(384, 0)
        Me._iMESOnlineControlChartUnpinnedTabAreaTop.TabIndex = 7
        '
        '_iMESOnlineControlChartUnpinnedTabAreaBottom
        '
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 424)
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom.Name = "_iMESOnlineControlChartUnpinnedTabAreaBottom"
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom.Size = New System.Drawing.Size(384, 0)
        Me._iMESOnlineControlChartUnpinnedTabAreaBottom.TabIndex = 8
        '
        '_iMESOnlineControlChartAutoHideControl
        '
        Me._iMESOnlineControlChartAutoHideControl.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me._iMESOnlineControlChartAutoHideControl.Location = New System.Drawing.Point(304, 0)
        Me._iMESOnlineControlChartAutoHideControl.Name = "_iMESOnlineControlChartAutoHideControl"
        Me._iMESOnlineControlChartAutoHideControl.Owner = Me.UltraDockManager1
        Me._iMESOnlineControlChartAutoHideControl.Size = New System.Drawing.Size(147, 456)
        Me._iMESOnlineControlChartAutoHideControl.TabIndex = 9
        '
        'DockableWindow2
        '
        Me.DockableWindow2.Controls.Add(Me.GroupBox2)
        Me.DockableWindow2.Location = New System.Drawing.Point(5, 0)
        Me.DockableWindow2.Name = "DockableWindow2"
        Me.DockableWindow2.Owner = Me.UltraDockManager1
        Me.DockableWindow2.Size = New System.Drawing.Size(156, 424)
        Me.DockableWindow2.TabIndex = 0
        '
        'WindowDockingArea3
        '
        Me.WindowDockingArea3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WindowDockingArea3.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.WindowDockingArea3.Location = New System.Drawing.Point(4, 4)
        Me.WindowDockingArea3.Name = "WindowDockingArea3"
        Me.WindowDockingArea3.Owner = Me.UltraDockManager1
        Me.WindowDockingArea3.Size = New System.Drawing.Size(153, 349)
        Me.WindowDockingArea3.TabIndex = 0
        '
        'WindowDockingArea5
        '
        Me.WindowDockingArea5.Controls.Add(Me.DockableWindow2)
        Me.WindowDockingArea5.Dock = System.Windows.Forms.DockStyle.Right
        Me.WindowDockingArea5.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.WindowDockingArea5.Location = New System.Drawing.Point(223, 0)
        Me.WindowDockingArea5.Name = "WindowDockingArea5"
        Me.WindowDockingArea5.Owner = Me.UltraDockManager1
        Me.WindowDockingArea5.Size = New System.Drawing.Size(161, 424)
        Me.WindowDockingArea5.TabIndex = 21
        '
        'WindowDockingArea1
        '
        Me.WindowDockingArea1.Controls.Add(Me.DockableWindow1)
        Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Top
        Me.WindowDockingArea1.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.WindowDockingArea1.Location = New System.Drawing.Point(0, 0)
        Me.WindowDockingArea1.Name = "WindowDockingArea1"
        Me.WindowDockingArea1.Owner = Me.UltraDockManager1
        Me.WindowDockingArea1.Size = New System.Drawing.Size(223, 125)
        Me.WindowDockingArea1.TabIndex = 26
        '
        'DockableWindow1
        '
        Me.DockableWindow1.Controls.Add(Me.iugQCItem)
        Me.DockableWindow1.Location = New System.Drawing.Point(0, 0)
        Me.DockableWindow1.Name = "DockableWindow1"
        Me.DockableWindow1.Owner = Me.UltraDockManager1
        Me.DockableWindow1.Size = New System.Drawing.Size(223, 120)
        Me.DockableWindow1.TabIndex = 0
        '
        'CtxtMenu
        '
        Me.CtxtMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaveGraph})
        '
        'mnuSaveGraph
        '
        Me.mnuSaveGraph.Index = 0
        Me.mnuSaveGraph.Text = "存圖"
        '
        'iMESOnlineControlChartControl
        '
        Me.ContextMenu = Me.CtxtMenu
        Me.Controls.Add(Me._iMESOnlineControlChartAutoHideControl)
        Me.Controls.Add(Me.iMESOnlineControlChart_Fill_Panel)
        Me.Controls.Add(Me.WindowDockingArea1)
        Me.Controls.Add(Me.WindowDockingArea5)
        Me.Controls.Add(Me._iMESOnlineControlChartUnpinnedTabAreaTop)
        Me.Controls.Add(Me._iMESOnlineControlChartUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._iMESOnlineControlChartUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._iMESOnlineControlChartUnpinnedTabAreaRight)
        Me.Controls.Add(Me._iMESOnlineControlChart_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._iMESOnlineControlChart_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._iMESOnlineControlChart_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._iMESOnlineControlChart_Toolbars_Dock_Area_Bottom)
        Me.Name = "iMESOnlineControlChart"
        Me.Size = New System.Drawing.Size(384, 424)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.iMESOnlineControlChart_Fill_Panel.ResumeLayout(False)
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DockableWindow2.ResumeLayout(False)
        Me.WindowDockingArea5.ResumeLayout(False)
        Me.WindowDockingArea1.ResumeLayout(False)
        Me.DockableWindow1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


End Class
