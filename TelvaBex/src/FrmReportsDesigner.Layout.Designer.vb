Partial Class FrmReportsDesigner
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StandardReportDesigner1 = New DevExpress.XtraReports.UserDesigner.Native.StandardReportDesigner()
        Me.ReportDesigner1 = New DevExpress.XtraReports.UserDesigner.XRDesignMdiController()
        Me.XrDesignBarManager1 = New DevExpress.XtraReports.UserDesigner.XRDesignBarManager(Me.components)
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.DesignBar1 = New DevExpress.XtraReports.UserDesigner.DesignBar()
        Me.msiFile = New DevExpress.XtraBars.BarSubItem()
        Me.CommandBarItem11 = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.CommandBarItem4 = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiEdit = New DevExpress.XtraBars.BarSubItem()
        Me.bbiUndo = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiRedo = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiCut = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiCopy = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiPaste = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.CommandBarItem5 = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.CommandBarItem6 = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiTabButtons = New DevExpress.XtraBars.BarSubItem()
        Me.BarReportTabButtonsListItem1 = New DevExpress.XtraReports.UserDesigner.BarReportTabButtonsListItem()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.XrBarToolbarsListItem1 = New DevExpress.XtraReports.UserDesigner.XRBarToolbarsListItem()
        Me.BarSubItem2 = New DevExpress.XtraBars.BarSubItem()
        Me.BarDockPanelsListItem1 = New DevExpress.XtraReports.UserDesigner.BarDockPanelsListItem()
        Me.msiFormat = New DevExpress.XtraBars.BarSubItem()
        Me.bbiForeColor = New DevExpress.XtraReports.UserDesigner.CommandColorBarItem()
        Me.bbiBackColor = New DevExpress.XtraReports.UserDesigner.CommandColorBarItem()
        Me.msiFont = New DevExpress.XtraBars.BarSubItem()
        Me.bbiFontBold = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiFontItalic = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiFontUnderline = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiJustify = New DevExpress.XtraBars.BarSubItem()
        Me.bbiJustifyLeft = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiJustifyCenter = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiJustifyRight = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiJustifyJustify = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiAlign = New DevExpress.XtraBars.BarSubItem()
        Me.bbiAlignLeft = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiAlignVerticalCenters = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiAlignRight = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiAlignTop = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiAlignHorizontalCenters = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiAlignBottom = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiAlignToGrid = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiSameSize = New DevExpress.XtraBars.BarSubItem()
        Me.bbiSizeToControlWidth = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiSizeToGrid = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiSizeToControlHeight = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiSizeToControl = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiHorizontalSpacing = New DevExpress.XtraBars.BarSubItem()
        Me.bbiHorizSpaceMakeEqual = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiHorizSpaceIncrease = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiHorizSpaceDecrease = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiHorizSpaceConcatenate = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiVerticalSpacing = New DevExpress.XtraBars.BarSubItem()
        Me.bbiVertSpaceMakeEqual = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiVertSpaceIncrease = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiVertSpaceDecrease = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiVertSpaceConcatenate = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bsiCenter = New DevExpress.XtraBars.BarSubItem()
        Me.bbiCenterHorizontally = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiCenterVertically = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiOrder = New DevExpress.XtraBars.BarSubItem()
        Me.bbiBringToFront = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiSendToBack = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiWindow = New DevExpress.XtraBars.BarSubItem()
        Me.msiWindowInterface = New DevExpress.XtraReports.UserDesigner.CommandBarCheckItem()
        Me.CommandBarItem8 = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.CommandBarItem9 = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.CommandBarItem10 = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.msiWindows = New DevExpress.XtraBars.BarMdiChildrenListItem()
        Me.DesignBar2 = New DevExpress.XtraReports.UserDesigner.DesignBar()
        Me.DesignBar3 = New DevExpress.XtraReports.UserDesigner.DesignBar()
        Me.beiFontName = New DevExpress.XtraBars.BarEditItem()
        Me.RecentlyUsedItemsComboBox1 = New DevExpress.XtraReports.UserDesigner.RecentlyUsedItemsComboBox()
        Me.beiFontSize = New DevExpress.XtraBars.BarEditItem()
        Me.DesignRepositoryItemComboBox1 = New DevExpress.XtraReports.UserDesigner.DesignRepositoryItemComboBox()
        Me.DesignBar4 = New DevExpress.XtraReports.UserDesigner.DesignBar()
        Me.DesignBar5 = New DevExpress.XtraReports.UserDesigner.DesignBar()
        Me.bsiHint = New DevExpress.XtraBars.BarStaticItem()
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.bbiZoomOut = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.bbiZoom = New DevExpress.XtraReports.UserDesigner.XRZoomBarEditItem()
        Me.DesignRepositoryItemComboBox2 = New DevExpress.XtraReports.UserDesigner.DesignRepositoryItemComboBox()
        Me.bbiZoomIn = New DevExpress.XtraReports.UserDesigner.CommandBarItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.XrDesignDockManager1 = New DevExpress.XtraReports.UserDesigner.XRDesignDockManager(Me.components)
        Me.panelContainer4 = New DevExpress.XtraBars.Docking.DockPanel()
        Me.GroupAndSortDockPanel1 = New DevExpress.XtraReports.UserDesigner.GroupAndSortDockPanel()
        Me.GroupAndSortDockPanel1_Container = New DevExpress.XtraReports.UserDesigner.DesignControlContainer()
        Me.ErrorListDockPanel1 = New DevExpress.XtraReports.UserDesigner.ErrorListDockPanel()
        Me.ErrorListDockPanel1_Container = New DevExpress.XtraReports.UserDesigner.DesignControlContainer()
        Me.panelContainer1 = New DevExpress.XtraBars.Docking.DockPanel()
        Me.panelContainer2 = New DevExpress.XtraBars.Docking.DockPanel()
        Me.ReportExplorerDockPanel1 = New DevExpress.XtraReports.UserDesigner.ReportExplorerDockPanel()
        Me.ReportExplorerDockPanel1_Container = New DevExpress.XtraReports.UserDesigner.DesignControlContainer()
        Me.FieldListDockPanel1 = New DevExpress.XtraReports.UserDesigner.FieldListDockPanel()
        Me.FieldListDockPanel1_Container = New DevExpress.XtraReports.UserDesigner.DesignControlContainer()
        Me.panelContainer3 = New DevExpress.XtraBars.Docking.DockPanel()
        Me.PropertyGridDockPanel1 = New DevExpress.XtraReports.UserDesigner.PropertyGridDockPanel()
        Me.PropertyGridDockPanel1_Container = New DevExpress.XtraReports.UserDesigner.DesignControlContainer()
        Me.ReportGalleryDockPanel1 = New DevExpress.XtraReports.UserDesigner.ReportGalleryDockPanel()
        Me.ReportGalleryDockPanel1_Container = New DevExpress.XtraReports.UserDesigner.DesignControlContainer()
        Me.BarSaveReport = New DevExpress.XtraBars.BarButtonItem()
        Me.BarDeleteReport = New DevExpress.XtraBars.BarButtonItem()
        Me.BaCopyReport = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.SavaAsXML = New DevExpress.XtraBars.BarButtonItem()
        Me.ImportFromXML = New DevExpress.XtraBars.BarButtonItem()
        Me.FieldGuideDockPanel = New DevExpress.XtraBars.Docking.DockPanel()
        Me.FieldGuideDockPanel_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.FieldGuide = New UcReportFieldGuide()
        Me.BarFieldGuide = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFieldGuideScreen = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.XrDesignBarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrDesignDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelContainer4.SuspendLayout()
        Me.GroupAndSortDockPanel1.SuspendLayout()
        Me.ErrorListDockPanel1.SuspendLayout()
        Me.panelContainer1.SuspendLayout()
        Me.panelContainer2.SuspendLayout()
        Me.ReportExplorerDockPanel1.SuspendLayout()
        Me.FieldListDockPanel1.SuspendLayout()
        Me.panelContainer3.SuspendLayout()
        Me.PropertyGridDockPanel1.SuspendLayout()
        Me.ReportGalleryDockPanel1.SuspendLayout()
        Me.FieldGuideDockPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'XrDesignBarManager1
        '
        Me.XrDesignBarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar2, Me.DesignBar1, Me.DesignBar2, Me.DesignBar3, Me.DesignBar4, Me.DesignBar5, Me.Bar1})
        Me.XrDesignBarManager1.DockControls.Add(Me.barDockControlTop)
        Me.XrDesignBarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.XrDesignBarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.XrDesignBarManager1.DockControls.Add(Me.barDockControlRight)
        Me.XrDesignBarManager1.Form = Me
        Me.XrDesignBarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.msiFile, Me.CommandBarItem11, Me.CommandBarItem4, Me.msiEdit, Me.bbiUndo, Me.bbiRedo, Me.bbiCut, Me.bbiCopy, Me.bbiPaste, Me.CommandBarItem5, Me.CommandBarItem6, Me.msiTabButtons, Me.BarReportTabButtonsListItem1, Me.BarSubItem1, Me.XrBarToolbarsListItem1, Me.BarSubItem2, Me.BarDockPanelsListItem1, Me.msiFormat, Me.bbiForeColor, Me.bbiBackColor, Me.msiFont, Me.bbiFontBold, Me.bbiFontItalic, Me.bbiFontUnderline, Me.msiJustify, Me.bbiJustifyLeft, Me.bbiJustifyCenter, Me.bbiJustifyRight, Me.bbiJustifyJustify, Me.msiAlign, Me.bbiAlignLeft, Me.bbiAlignVerticalCenters, Me.bbiAlignRight, Me.bbiAlignTop, Me.bbiAlignHorizontalCenters, Me.bbiAlignBottom, Me.bbiAlignToGrid, Me.msiSameSize, Me.bbiSizeToControlWidth, Me.bbiSizeToGrid, Me.bbiSizeToControlHeight, Me.bbiSizeToControl, Me.msiHorizontalSpacing, Me.bbiHorizSpaceMakeEqual, Me.bbiHorizSpaceIncrease, Me.bbiHorizSpaceDecrease, Me.bbiHorizSpaceConcatenate, Me.msiVerticalSpacing, Me.bbiVertSpaceMakeEqual, Me.bbiVertSpaceIncrease, Me.bbiVertSpaceDecrease, Me.bbiVertSpaceConcatenate, Me.bsiCenter, Me.bbiCenterHorizontally, Me.bbiCenterVertically, Me.msiOrder, Me.bbiBringToFront, Me.bbiSendToBack, Me.msiWindow, Me.msiWindowInterface, Me.CommandBarItem8, Me.CommandBarItem9, Me.CommandBarItem10, Me.msiWindows, Me.beiFontName, Me.beiFontSize, Me.bsiHint, Me.bbiZoomOut, Me.bbiZoom, Me.bbiZoomIn, Me.BarSaveReport, Me.BarDeleteReport, Me.BaCopyReport, Me.BarButtonItem2, Me.SavaAsXML, Me.ImportFromXML, Me.BarFieldGuide, Me.BarFieldGuideScreen})
        Me.XrDesignBarManager1.MainMenu = Me.Bar2
        Me.XrDesignBarManager1.MaxItemId = 78
        Me.XrDesignBarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RecentlyUsedItemsComboBox1, Me.DesignRepositoryItemComboBox1, Me.DesignRepositoryItemComboBox2})
        Me.XrDesignBarManager1.StatusBar = Me.DesignBar5
        '
        'Bar2
        '
        Me.Bar2.BarName = "Bar2"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 0
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.ItemLinks.Add(Me.msiFile)
        Me.Bar2.ItemLinks.Add(Me.msiEdit)
        Me.Bar2.ItemLinks.Add(Me.msiTabButtons)
        Me.Bar2.ItemLinks.Add(Me.msiFormat)
        Me.Bar2.ItemLinks.Add(Me.msiWindow)
        Me.Bar2.Text = "Bar2"
        '
        'DesignBar1
        '
        Me.DesignBar1.BarName = "DesignBar1"
        Me.DesignBar1.DockCol = 0
        Me.DesignBar1.DockRow = 1
        Me.DesignBar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.DesignBar1.ItemLinks.Add(Me.BarSaveReport)
        Me.DesignBar1.ItemLinks.Add(Me.SavaAsXML)
        Me.DesignBar1.ItemLinks.Add(Me.ImportFromXML)
        Me.DesignBar1.ItemLinks.Add(Me.BaCopyReport)
        Me.DesignBar1.ItemLinks.Add(Me.BarDeleteReport)
        Me.DesignBar1.ItemLinks.Add(Me.BarFieldGuide)
        Me.DesignBar1.ItemLinks.Add(Me.BarFieldGuideScreen)
        Me.DesignBar1.Text = "DesignBar1"
        '
        'DesignBar2
        '
        Me.DesignBar2.BarName = "DesignBar2"
        Me.DesignBar2.DockCol = 0
        Me.DesignBar2.DockRow = 2
        Me.DesignBar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.DesignBar2.ItemLinks.Add(Me.CommandBarItem11)
        Me.DesignBar2.ItemLinks.Add(Me.CommandBarItem4)
        Me.DesignBar2.ItemLinks.Add(Me.bbiCut)
        Me.DesignBar2.ItemLinks.Add(Me.bbiCopy)
        Me.DesignBar2.ItemLinks.Add(Me.bbiPaste)
        Me.DesignBar2.ItemLinks.Add(Me.bbiUndo)
        Me.DesignBar2.ItemLinks.Add(Me.bbiRedo)
        Me.DesignBar2.Text = "DesignBar2"
        '
        'DesignBar3
        '
        Me.DesignBar3.BarName = "DesignBar3"
        Me.DesignBar3.DockCol = 0
        Me.DesignBar3.DockRow = 3
        Me.DesignBar3.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.DesignBar3.ItemLinks.Add(Me.beiFontName)
        Me.DesignBar3.ItemLinks.Add(Me.beiFontSize)
        Me.DesignBar3.ItemLinks.Add(Me.bbiFontBold)
        Me.DesignBar3.ItemLinks.Add(Me.bbiFontItalic)
        Me.DesignBar3.ItemLinks.Add(Me.bbiFontUnderline)
        Me.DesignBar3.ItemLinks.Add(Me.bbiForeColor)
        Me.DesignBar3.ItemLinks.Add(Me.bbiBackColor)
        Me.DesignBar3.ItemLinks.Add(Me.bbiJustifyLeft)
        Me.DesignBar3.ItemLinks.Add(Me.bbiJustifyCenter)
        Me.DesignBar3.ItemLinks.Add(Me.bbiJustifyRight)
        Me.DesignBar3.ItemLinks.Add(Me.bbiJustifyJustify)
        Me.DesignBar3.Text = "DesignBar3"
        '
        'DesignBar4
        '
        Me.DesignBar4.BarName = "DesignBar4"
        Me.DesignBar4.DockCol = 0
        Me.DesignBar4.DockRow = 4
        Me.DesignBar4.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.DesignBar4.ItemLinks.Add(Me.bbiAlignToGrid)
        Me.DesignBar4.ItemLinks.Add(Me.bbiAlignLeft)
        Me.DesignBar4.ItemLinks.Add(Me.bbiAlignVerticalCenters)
        Me.DesignBar4.ItemLinks.Add(Me.bbiAlignRight)
        Me.DesignBar4.ItemLinks.Add(Me.bbiAlignTop)
        Me.DesignBar4.ItemLinks.Add(Me.bbiAlignHorizontalCenters)
        Me.DesignBar4.ItemLinks.Add(Me.bbiAlignBottom)
        Me.DesignBar4.ItemLinks.Add(Me.bbiSizeToControlWidth)
        Me.DesignBar4.ItemLinks.Add(Me.bbiSizeToGrid)
        Me.DesignBar4.ItemLinks.Add(Me.bbiSizeToControlHeight)
        Me.DesignBar4.ItemLinks.Add(Me.bbiSizeToControl)
        Me.DesignBar4.ItemLinks.Add(Me.bbiHorizSpaceMakeEqual)
        Me.DesignBar4.ItemLinks.Add(Me.bbiHorizSpaceIncrease)
        Me.DesignBar4.ItemLinks.Add(Me.bbiHorizSpaceDecrease)
        Me.DesignBar4.ItemLinks.Add(Me.bbiHorizSpaceConcatenate)
        Me.DesignBar4.ItemLinks.Add(Me.bbiVertSpaceMakeEqual)
        Me.DesignBar4.ItemLinks.Add(Me.bbiVertSpaceIncrease)
        Me.DesignBar4.ItemLinks.Add(Me.bbiVertSpaceDecrease)
        Me.DesignBar4.ItemLinks.Add(Me.bbiVertSpaceConcatenate)
        Me.DesignBar4.ItemLinks.Add(Me.bbiCenterHorizontally)
        Me.DesignBar4.ItemLinks.Add(Me.bbiCenterVertically)
        Me.DesignBar4.ItemLinks.Add(Me.bbiBringToFront)
        Me.DesignBar4.ItemLinks.Add(Me.bbiSendToBack)
        Me.DesignBar4.Text = "DesignBar4"
        '
        'DesignBar5
        '
        Me.DesignBar5.BarName = "DesignBar5"
        Me.DesignBar5.DockCol = 0
        Me.DesignBar5.DockRow = 5
        Me.DesignBar5.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.DesignBar5.ItemLinks.Add(Me.bsiHint)
        Me.DesignBar5.Text = "DesignBar5"
        '
        'Bar1
        '
        Me.Bar1.BarName = "Bar1"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 6
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.Bar1.ItemLinks.Add(Me.bbiZoomOut)
        Me.Bar1.ItemLinks.Add(Me.bbiZoom)
        Me.Bar1.ItemLinks.Add(Me.bbiZoomIn)
        Me.Bar1.Text = "Bar1"
        '
        'msiFile
        '
        Me.msiFile.ItemLinks.Add(Me.CommandBarItem11)
        Me.msiFile.ItemLinks.Add(Me.CommandBarItem4)
        Me.msiFile.Id = 0
        Me.msiFile.Name = "msiFile"
        '
        'CommandBarItem11
        '
        Me.CommandBarItem11.Id = 1
        Me.CommandBarItem11.Name = "CommandBarItem11"
        '
        'CommandBarItem4
        '
        Me.CommandBarItem4.Id = 2
        Me.CommandBarItem4.Name = "CommandBarItem4"
        '
        'msiEdit
        '
        Me.msiEdit.ItemLinks.Add(Me.bbiUndo)
        Me.msiEdit.ItemLinks.Add(Me.bbiRedo)
        Me.msiEdit.ItemLinks.Add(Me.bbiCut)
        Me.msiEdit.ItemLinks.Add(Me.bbiCopy)
        Me.msiEdit.ItemLinks.Add(Me.bbiPaste)
        Me.msiEdit.ItemLinks.Add(Me.CommandBarItem5)
        Me.msiEdit.ItemLinks.Add(Me.CommandBarItem6)
        Me.msiEdit.Id = 3
        Me.msiEdit.Name = "msiEdit"
        Me.msiEdit.Caption = "تحرير"
        '
        'bbiUndo
        '
        Me.bbiUndo.Id = 4
        Me.bbiUndo.Name = "bbiUndo"
        '
        'bbiRedo
        '
        Me.bbiRedo.Id = 5
        Me.bbiRedo.Name = "bbiRedo"
        '
        'bbiCut
        '
        Me.bbiCut.Id = 6
        Me.bbiCut.Name = "bbiCut"
        '
        'bbiCopy
        '
        Me.bbiCopy.Id = 7
        Me.bbiCopy.Name = "bbiCopy"
        '
        'bbiPaste
        '
        Me.bbiPaste.Id = 8
        Me.bbiPaste.Name = "bbiPaste"
        '
        'CommandBarItem5
        '
        Me.CommandBarItem5.Id = 9
        Me.CommandBarItem5.Name = "CommandBarItem5"
        '
        'CommandBarItem6
        '
        Me.CommandBarItem6.Id = 10
        Me.CommandBarItem6.Name = "CommandBarItem6"
        '
        'msiTabButtons
        '
        Me.msiTabButtons.ItemLinks.Add(Me.BarReportTabButtonsListItem1)
        Me.msiTabButtons.ItemLinks.Add(Me.BarSubItem1)
        Me.msiTabButtons.ItemLinks.Add(Me.BarSubItem2)
        Me.msiTabButtons.Id = 11
        Me.msiTabButtons.Name = "msiTabButtons"
        '
        'BarReportTabButtonsListItem1
        '
        Me.BarReportTabButtonsListItem1.Id = 12
        Me.BarReportTabButtonsListItem1.Name = "BarReportTabButtonsListItem1"
        '
        'BarSubItem1
        '
        Me.BarSubItem1.ItemLinks.Add(Me.XrBarToolbarsListItem1)
        Me.BarSubItem1.Id = 13
        Me.BarSubItem1.Name = "BarSubItem1"
        '
        'XrBarToolbarsListItem1
        '
        Me.XrBarToolbarsListItem1.Id = 14
        Me.XrBarToolbarsListItem1.Name = "XrBarToolbarsListItem1"
        '
        'BarSubItem2
        '
        Me.BarSubItem2.ItemLinks.Add(Me.BarDockPanelsListItem1)
        Me.BarSubItem2.Id = 15
        Me.BarSubItem2.Name = "BarSubItem2"
        '
        'BarDockPanelsListItem1
        '
        Me.BarDockPanelsListItem1.Id = 16
        Me.BarDockPanelsListItem1.Name = "BarDockPanelsListItem1"
        '
        'msiFormat
        '
        Me.msiFormat.ItemLinks.Add(Me.bbiForeColor)
        Me.msiFormat.ItemLinks.Add(Me.bbiBackColor)
        Me.msiFormat.ItemLinks.Add(Me.msiFont)
        Me.msiFormat.ItemLinks.Add(Me.msiJustify)
        Me.msiFormat.ItemLinks.Add(Me.msiAlign)
        Me.msiFormat.ItemLinks.Add(Me.msiSameSize)
        Me.msiFormat.ItemLinks.Add(Me.msiHorizontalSpacing)
        Me.msiFormat.ItemLinks.Add(Me.msiVerticalSpacing)
        Me.msiFormat.ItemLinks.Add(Me.bsiCenter)
        Me.msiFormat.ItemLinks.Add(Me.msiOrder)
        Me.msiFormat.Id = 17
        Me.msiFormat.Name = "msiFormat"
        '
        'bbiForeColor
        '
        Me.bbiForeColor.Id = 18
        Me.bbiForeColor.Name = "bbiForeColor"
        '
        'bbiBackColor
        '
        Me.bbiBackColor.Id = 19
        Me.bbiBackColor.Name = "bbiBackColor"
        '
        'msiFont
        '
        Me.msiFont.ItemLinks.Add(Me.bbiFontBold)
        Me.msiFont.ItemLinks.Add(Me.bbiFontItalic)
        Me.msiFont.ItemLinks.Add(Me.bbiFontUnderline)
        Me.msiFont.Id = 20
        Me.msiFont.Name = "msiFont"
        '
        'bbiFontBold
        '
        Me.bbiFontBold.Id = 21
        Me.bbiFontBold.Name = "bbiFontBold"
        '
        'bbiFontItalic
        '
        Me.bbiFontItalic.Id = 22
        Me.bbiFontItalic.Name = "bbiFontItalic"
        '
        'bbiFontUnderline
        '
        Me.bbiFontUnderline.Id = 23
        Me.bbiFontUnderline.Name = "bbiFontUnderline"
        '
        'msiJustify
        '
        Me.msiJustify.ItemLinks.Add(Me.bbiJustifyLeft)
        Me.msiJustify.ItemLinks.Add(Me.bbiJustifyCenter)
        Me.msiJustify.ItemLinks.Add(Me.bbiJustifyRight)
        Me.msiJustify.ItemLinks.Add(Me.bbiJustifyJustify)
        Me.msiJustify.Id = 24
        Me.msiJustify.Name = "msiJustify"
        '
        'bbiJustifyLeft
        '
        Me.bbiJustifyLeft.Id = 25
        Me.bbiJustifyLeft.Name = "bbiJustifyLeft"
        '
        'bbiJustifyCenter
        '
        Me.bbiJustifyCenter.Id = 26
        Me.bbiJustifyCenter.Name = "bbiJustifyCenter"
        '
        'bbiJustifyRight
        '
        Me.bbiJustifyRight.Id = 27
        Me.bbiJustifyRight.Name = "bbiJustifyRight"
        '
        'bbiJustifyJustify
        '
        Me.bbiJustifyJustify.Id = 28
        Me.bbiJustifyJustify.Name = "bbiJustifyJustify"
        '
        'msiAlign
        '
        Me.msiAlign.ItemLinks.Add(Me.bbiAlignLeft)
        Me.msiAlign.ItemLinks.Add(Me.bbiAlignVerticalCenters)
        Me.msiAlign.ItemLinks.Add(Me.bbiAlignRight)
        Me.msiAlign.ItemLinks.Add(Me.bbiAlignTop)
        Me.msiAlign.ItemLinks.Add(Me.bbiAlignHorizontalCenters)
        Me.msiAlign.ItemLinks.Add(Me.bbiAlignBottom)
        Me.msiAlign.ItemLinks.Add(Me.bbiAlignToGrid)
        Me.msiAlign.Id = 29
        Me.msiAlign.Name = "msiAlign"
        '
        'bbiAlignLeft
        '
        Me.bbiAlignLeft.Id = 30
        Me.bbiAlignLeft.Name = "bbiAlignLeft"
        '
        'bbiAlignVerticalCenters
        '
        Me.bbiAlignVerticalCenters.Id = 31
        Me.bbiAlignVerticalCenters.Name = "bbiAlignVerticalCenters"
        '
        'bbiAlignRight
        '
        Me.bbiAlignRight.Id = 32
        Me.bbiAlignRight.Name = "bbiAlignRight"
        '
        'bbiAlignTop
        '
        Me.bbiAlignTop.Id = 33
        Me.bbiAlignTop.Name = "bbiAlignTop"
        '
        'bbiAlignHorizontalCenters
        '
        Me.bbiAlignHorizontalCenters.Id = 34
        Me.bbiAlignHorizontalCenters.Name = "bbiAlignHorizontalCenters"
        '
        'bbiAlignBottom
        '
        Me.bbiAlignBottom.Id = 35
        Me.bbiAlignBottom.Name = "bbiAlignBottom"
        '
        'bbiAlignToGrid
        '
        Me.bbiAlignToGrid.Id = 36
        Me.bbiAlignToGrid.Name = "bbiAlignToGrid"
        '
        'msiSameSize
        '
        Me.msiSameSize.ItemLinks.Add(Me.bbiSizeToControlWidth)
        Me.msiSameSize.ItemLinks.Add(Me.bbiSizeToGrid)
        Me.msiSameSize.ItemLinks.Add(Me.bbiSizeToControlHeight)
        Me.msiSameSize.ItemLinks.Add(Me.bbiSizeToControl)
        Me.msiSameSize.Id = 37
        Me.msiSameSize.Name = "msiSameSize"
        '
        'bbiSizeToControlWidth
        '
        Me.bbiSizeToControlWidth.Id = 38
        Me.bbiSizeToControlWidth.Name = "bbiSizeToControlWidth"
        '
        'bbiSizeToGrid
        '
        Me.bbiSizeToGrid.Id = 39
        Me.bbiSizeToGrid.Name = "bbiSizeToGrid"
        '
        'bbiSizeToControlHeight
        '
        Me.bbiSizeToControlHeight.Id = 40
        Me.bbiSizeToControlHeight.Name = "bbiSizeToControlHeight"
        '
        'bbiSizeToControl
        '
        Me.bbiSizeToControl.Id = 41
        Me.bbiSizeToControl.Name = "bbiSizeToControl"
        '
        'msiHorizontalSpacing
        '
        Me.msiHorizontalSpacing.ItemLinks.Add(Me.bbiHorizSpaceMakeEqual)
        Me.msiHorizontalSpacing.ItemLinks.Add(Me.bbiHorizSpaceIncrease)
        Me.msiHorizontalSpacing.ItemLinks.Add(Me.bbiHorizSpaceDecrease)
        Me.msiHorizontalSpacing.ItemLinks.Add(Me.bbiHorizSpaceConcatenate)
        Me.msiHorizontalSpacing.Id = 42
        Me.msiHorizontalSpacing.Name = "msiHorizontalSpacing"
        '
        'bbiHorizSpaceMakeEqual
        '
        Me.bbiHorizSpaceMakeEqual.Id = 43
        Me.bbiHorizSpaceMakeEqual.Name = "bbiHorizSpaceMakeEqual"
        '
        'bbiHorizSpaceIncrease
        '
        Me.bbiHorizSpaceIncrease.Id = 44
        Me.bbiHorizSpaceIncrease.Name = "bbiHorizSpaceIncrease"
        '
        'bbiHorizSpaceDecrease
        '
        Me.bbiHorizSpaceDecrease.Id = 45
        Me.bbiHorizSpaceDecrease.Name = "bbiHorizSpaceDecrease"
        '
        'bbiHorizSpaceConcatenate
        '
        Me.bbiHorizSpaceConcatenate.Id = 46
        Me.bbiHorizSpaceConcatenate.Name = "bbiHorizSpaceConcatenate"
        '
        'msiVerticalSpacing
        '
        Me.msiVerticalSpacing.ItemLinks.Add(Me.bbiVertSpaceMakeEqual)
        Me.msiVerticalSpacing.ItemLinks.Add(Me.bbiVertSpaceIncrease)
        Me.msiVerticalSpacing.ItemLinks.Add(Me.bbiVertSpaceDecrease)
        Me.msiVerticalSpacing.ItemLinks.Add(Me.bbiVertSpaceConcatenate)
        Me.msiVerticalSpacing.Id = 47
        Me.msiVerticalSpacing.Name = "msiVerticalSpacing"
        '
        'bbiVertSpaceMakeEqual
        '
        Me.bbiVertSpaceMakeEqual.Id = 48
        Me.bbiVertSpaceMakeEqual.Name = "bbiVertSpaceMakeEqual"
        '
        'bbiVertSpaceIncrease
        '
        Me.bbiVertSpaceIncrease.Id = 49
        Me.bbiVertSpaceIncrease.Name = "bbiVertSpaceIncrease"
        '
        'bbiVertSpaceDecrease
        '
        Me.bbiVertSpaceDecrease.Id = 50
        Me.bbiVertSpaceDecrease.Name = "bbiVertSpaceDecrease"
        '
        'bbiVertSpaceConcatenate
        '
        Me.bbiVertSpaceConcatenate.Id = 51
        Me.bbiVertSpaceConcatenate.Name = "bbiVertSpaceConcatenate"
        '
        'bsiCenter
        '
        Me.bsiCenter.ItemLinks.Add(Me.bbiCenterHorizontally)
        Me.bsiCenter.ItemLinks.Add(Me.bbiCenterVertically)
        Me.bsiCenter.Id = 52
        Me.bsiCenter.Name = "bsiCenter"
        '
        'bbiCenterHorizontally
        '
        Me.bbiCenterHorizontally.Id = 53
        Me.bbiCenterHorizontally.Name = "bbiCenterHorizontally"
        '
        'bbiCenterVertically
        '
        Me.bbiCenterVertically.Id = 54
        Me.bbiCenterVertically.Name = "bbiCenterVertically"
        '
        'msiOrder
        '
        Me.msiOrder.ItemLinks.Add(Me.bbiBringToFront)
        Me.msiOrder.ItemLinks.Add(Me.bbiSendToBack)
        Me.msiOrder.Id = 55
        Me.msiOrder.Name = "msiOrder"
        '
        'bbiBringToFront
        '
        Me.bbiBringToFront.Id = 56
        Me.bbiBringToFront.Name = "bbiBringToFront"
        '
        'bbiSendToBack
        '
        Me.bbiSendToBack.Id = 57
        Me.bbiSendToBack.Name = "bbiSendToBack"
        '
        'msiWindow
        '
        Me.msiWindow.ItemLinks.Add(Me.msiWindowInterface)
        Me.msiWindow.ItemLinks.Add(Me.CommandBarItem8)
        Me.msiWindow.ItemLinks.Add(Me.CommandBarItem9)
        Me.msiWindow.ItemLinks.Add(Me.CommandBarItem10)
        Me.msiWindow.ItemLinks.Add(Me.msiWindows)
        Me.msiWindow.Id = 58
        Me.msiWindow.Name = "msiWindow"
        '
        'msiWindowInterface
        '
        Me.msiWindowInterface.Id = 59
        Me.msiWindowInterface.Name = "msiWindowInterface"
        '
        'CommandBarItem8
        '
        Me.CommandBarItem8.Id = 60
        Me.CommandBarItem8.Name = "CommandBarItem8"
        '
        'CommandBarItem9
        '
        Me.CommandBarItem9.Id = 61
        Me.CommandBarItem9.Name = "CommandBarItem9"
        '
        'CommandBarItem10
        '
        Me.CommandBarItem10.Id = 62
        Me.CommandBarItem10.Name = "CommandBarItem10"
        '
        'msiWindows
        '
        Me.msiWindows.Id = 63
        Me.msiWindows.Name = "msiWindows"
        '
        'beiFontName
        '
        Me.beiFontName.Edit = Me.RecentlyUsedItemsComboBox1
        Me.beiFontName.Id = 64
        Me.beiFontName.Name = "beiFontName"
        '
        'beiFontSize
        '
        Me.beiFontSize.Edit = Me.DesignRepositoryItemComboBox1
        Me.beiFontSize.Id = 65
        Me.beiFontSize.Name = "beiFontSize"
        '
        'bsiHint
        '
        Me.bsiHint.Id = 66
        Me.bsiHint.Name = "bsiHint"
        '
        'bbiZoomOut
        '
        Me.bbiZoomOut.Id = 67
        Me.bbiZoomOut.Name = "bbiZoomOut"
        '
        'bbiZoom
        '
        Me.bbiZoom.Edit = Me.DesignRepositoryItemComboBox2
        Me.bbiZoom.Id = 68
        Me.bbiZoom.Name = "bbiZoom"
        '
        'bbiZoomIn
        '
        Me.bbiZoomIn.Id = 69
        Me.bbiZoomIn.Name = "bbiZoomIn"
        '
        'BarSaveReport
        '
        Me.BarSaveReport.Id = 70
        Me.BarSaveReport.Name = "BarSaveReport"
        Me.BarSaveReport.Caption = "حفظ"
        '
        'BarDeleteReport
        '
        Me.BarDeleteReport.Id = 71
        Me.BarDeleteReport.Name = "BarDeleteReport"
        Me.BarDeleteReport.Caption = "حذف التصميم"
        '
        'BaCopyReport
        '
        Me.BaCopyReport.Id = 72
        Me.BaCopyReport.Name = "BaCopyReport"
        Me.BaCopyReport.Caption = "نسخ التصميم"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Id = 73
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'SavaAsXML
        '
        Me.SavaAsXML.Id = 74
        Me.SavaAsXML.Name = "SavaAsXML"
        Me.SavaAsXML.Caption = "حفظ تصميم التقرير"
        '
        'ImportFromXML
        '
        Me.ImportFromXML.Id = 75
        Me.ImportFromXML.Name = "ImportFromXML"
        Me.ImportFromXML.Caption = "تحميل تصميم تقرير"
        '
        'BarFieldGuide
        '
        Me.BarFieldGuide.Id = 76
        Me.BarFieldGuide.Name = "BarFieldGuide"
        Me.BarFieldGuide.Caption = "دليل حقول الطباعة"
        '
        'BarFieldGuideScreen
        '
        Me.BarFieldGuideScreen.Id = 77
        Me.BarFieldGuideScreen.Name = "BarFieldGuideScreen"
        Me.BarFieldGuideScreen.Caption = "دليل حقول الطباعة"
        '
        'RecentlyUsedItemsComboBox1
        '
        Me.RecentlyUsedItemsComboBox1.Name = "RecentlyUsedItemsComboBox1"
        '
        'DesignRepositoryItemComboBox1
        '
        Me.DesignRepositoryItemComboBox1.Name = "DesignRepositoryItemComboBox1"
        '
        'DesignRepositoryItemComboBox2
        '
        Me.DesignRepositoryItemComboBox2.Name = "DesignRepositoryItemComboBox2"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Manager = Me.XrDesignBarManager1
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Manager = Me.XrDesignBarManager1
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Manager = Me.XrDesignBarManager1
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Manager = Me.XrDesignBarManager1
        '
        'ReportDesigner1
        '
        Me.ReportDesigner1.Form = Me
        '
        'StandardReportDesigner1
        '
        Me.StandardReportDesigner1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StandardReportDesigner1.Name = "StandardReportDesigner1"
        '
        'XrDesignDockManager1
        '
        Me.XrDesignDockManager1.Form = Me
        Me.XrDesignDockManager1.RootPanels.AddRange(New DevExpress.XtraBars.Docking.DockPanel() {Me.panelContainer1, Me.panelContainer4, Me.FieldGuideDockPanel})
        '
        'panelContainer1
        '
        Me.panelContainer1.Controls.Add(Me.panelContainer2)
        Me.panelContainer1.Controls.Add(Me.panelContainer3)
        Me.panelContainer1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Right
        Me.panelContainer1.Name = "panelContainer1"
        '
        'panelContainer2
        '
        Me.panelContainer2.Controls.Add(Me.ReportExplorerDockPanel1)
        Me.panelContainer2.Controls.Add(Me.FieldListDockPanel1)
        Me.panelContainer2.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.panelContainer2.Name = "panelContainer2"
        Me.panelContainer2.Tabbed = True
        '
        'panelContainer3
        '
        Me.panelContainer3.Controls.Add(Me.PropertyGridDockPanel1)
        Me.panelContainer3.Controls.Add(Me.ReportGalleryDockPanel1)
        Me.panelContainer3.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.panelContainer3.Name = "panelContainer3"
        Me.panelContainer3.Tabbed = True
        '
        'panelContainer4
        '
        Me.panelContainer4.Controls.Add(Me.GroupAndSortDockPanel1)
        Me.panelContainer4.Controls.Add(Me.ErrorListDockPanel1)
        Me.panelContainer4.Dock = DevExpress.XtraBars.Docking.DockingStyle.Bottom
        Me.panelContainer4.Name = "panelContainer4"
        Me.panelContainer4.Tabbed = True
        '
        'ReportExplorerDockPanel1
        '
        Me.ReportExplorerDockPanel1.Controls.Add(Me.ReportExplorerDockPanel1_Container)
        Me.ReportExplorerDockPanel1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.ReportExplorerDockPanel1.Name = "ReportExplorerDockPanel1"
        '
        'ReportExplorerDockPanel1_Container
        '
        Me.ReportExplorerDockPanel1_Container.Name = "ReportExplorerDockPanel1_Container"
        '
        'FieldListDockPanel1
        '
        Me.FieldListDockPanel1.Controls.Add(Me.FieldListDockPanel1_Container)
        Me.FieldListDockPanel1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.FieldListDockPanel1.Name = "FieldListDockPanel1"
        '
        'FieldListDockPanel1_Container
        '
        Me.FieldListDockPanel1_Container.Name = "FieldListDockPanel1_Container"
        '
        'PropertyGridDockPanel1
        '
        Me.PropertyGridDockPanel1.Controls.Add(Me.PropertyGridDockPanel1_Container)
        Me.PropertyGridDockPanel1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.PropertyGridDockPanel1.Name = "PropertyGridDockPanel1"
        '
        'PropertyGridDockPanel1_Container
        '
        Me.PropertyGridDockPanel1_Container.Name = "PropertyGridDockPanel1_Container"
        '
        'ReportGalleryDockPanel1
        '
        Me.ReportGalleryDockPanel1.Controls.Add(Me.ReportGalleryDockPanel1_Container)
        Me.ReportGalleryDockPanel1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.ReportGalleryDockPanel1.Name = "ReportGalleryDockPanel1"
        '
        'ReportGalleryDockPanel1_Container
        '
        Me.ReportGalleryDockPanel1_Container.Name = "ReportGalleryDockPanel1_Container"
        '
        'GroupAndSortDockPanel1
        '
        Me.GroupAndSortDockPanel1.Controls.Add(Me.GroupAndSortDockPanel1_Container)
        Me.GroupAndSortDockPanel1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.GroupAndSortDockPanel1.Name = "GroupAndSortDockPanel1"
        '
        'GroupAndSortDockPanel1_Container
        '
        Me.GroupAndSortDockPanel1_Container.Name = "GroupAndSortDockPanel1_Container"
        '
        'ErrorListDockPanel1
        '
        Me.ErrorListDockPanel1.Controls.Add(Me.ErrorListDockPanel1_Container)
        Me.ErrorListDockPanel1.Dock = DevExpress.XtraBars.Docking.DockingStyle.Fill
        Me.ErrorListDockPanel1.Name = "ErrorListDockPanel1"
        '
        'ErrorListDockPanel1_Container
        '
        Me.ErrorListDockPanel1_Container.Name = "ErrorListDockPanel1_Container"
        '
        'FieldGuideDockPanel
        '
        Me.FieldGuideDockPanel.Controls.Add(Me.FieldGuideDockPanel_Container)
        Me.FieldGuideDockPanel.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.FieldGuideDockPanel.Name = "FieldGuideDockPanel"
        Me.FieldGuideDockPanel.Size = New System.Drawing.Size(280, 500)
        '
        'FieldGuideDockPanel_Container
        '
        Me.FieldGuideDockPanel_Container.Controls.Add(Me.FieldGuide)
        Me.FieldGuideDockPanel_Container.Name = "FieldGuideDockPanel_Container"
        '
        'FieldGuide
        '
        Me.FieldGuide.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FieldGuide.Name = "FieldGuide"
        '
        'FrmReportsDesigner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1200, 720)
        Me.Controls.Add(Me.StandardReportDesigner1)
        Me.Controls.Add(Me.FieldGuideDockPanel)
        Me.Controls.Add(Me.panelContainer1)
        Me.Controls.Add(Me.panelContainer4)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "FrmReportsDesigner"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        CType(Me.XrDesignBarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrDesignDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelContainer4.ResumeLayout(False)
        Me.GroupAndSortDockPanel1.ResumeLayout(False)
        Me.ErrorListDockPanel1.ResumeLayout(False)
        Me.panelContainer1.ResumeLayout(False)
        Me.panelContainer2.ResumeLayout(False)
        Me.ReportExplorerDockPanel1.ResumeLayout(False)
        Me.FieldListDockPanel1.ResumeLayout(False)
        Me.panelContainer3.ResumeLayout(False)
        Me.PropertyGridDockPanel1.ResumeLayout(False)
        Me.ReportGalleryDockPanel1.ResumeLayout(False)
        Me.FieldGuideDockPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
