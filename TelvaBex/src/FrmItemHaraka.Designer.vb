Partial Class FrmItemHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemHaraka))
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.ReportTotalsQuantity = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportTotalsQuantityRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportTotalTotalKmiaShra = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalKmiaPay = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportTotalTotalAlfarq = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportSectionState = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionTracking = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionContext = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportItemCategory = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ReportItemGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ReportItemClassification = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutStoreName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutItemName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutReportItemCategory = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutReportItemGroup = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutReportItemClassification = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTxtItemBarcode = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBtnSearchItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSerialNumber = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSlahiaDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChWaitHarakaOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChHajezHarakaOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChReportWithBigUnity = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutAlhozma = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelAlhozma = New DevExpress.XtraEditors.LabelControl()
        Me.Alhozma = New DevExpress.XtraEditors.TextEdit()
        Me.ChReportWithBigUnity = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.SerialNumber = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.ChHajezHarakaOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.SlahiaDate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ChWaitHarakaOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BtnSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.TxtItemBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName = New DevExpress.XtraEditors.ButtonEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.ReportStatisticsHost = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFormType_Number = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemHarak = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaShra = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemBayan = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.TotalAlfarq = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalKmiaPay = New DevExpress.XtraEditors.TextEdit()
        Me.TotalKmiaShra = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.Alhozma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChReportWithBigUnity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SerialNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHajezHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChWaitHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.TotalAlfarq.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaPay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalKmiaShra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSearch)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 495)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(878, 45)
        Me.PanelControl1.TabIndex = 0
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 0)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnNew, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnSearch, 2)
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(723, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.TabIndex = 2
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(774, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSearch
        '
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearch.Location = New System.Drawing.Point(825, 2)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.TabIndex = 0
        Me.BtnSearch.ToolTip = "البـحـث (F11)"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(878, 157)
        Me.SidePanelTop.TabIndex = 7
        Me.SidePanelTop.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.LabelAlhozma)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.LabelControl11)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.ProjectID)
        Me.GroupControl1.Controls.Add(Me.BranchID)
        Me.GroupControl1.Controls.Add(Me.LabelControl27)
        Me.GroupControl1.Controls.Add(Me.StoreID)
        Me.GroupControl1.Controls.Add(Me.LabelControl16)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.ItemID)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(3, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(875, 157)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الصنف"
        '
        'LabelAlhozma
        '
        Me.LabelAlhozma.Location = New System.Drawing.Point(448, 128)
        Me.LabelAlhozma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelAlhozma.Name = "LabelAlhozma"
        Me.LabelAlhozma.Size = New System.Drawing.Size(60, 13)
        Me.LabelAlhozma.TabIndex = 167
        Me.LabelAlhozma.Text = "رقم الحزمة :"
        Me.LabelAlhozma.Visible = False
        '
        'Alhozma
        '
        Me.Alhozma.EditValue = ""
        Me.Alhozma.Location = New System.Drawing.Point(251, 123)
        Me.Alhozma.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Alhozma.Name = "Alhozma"
        Me.Alhozma.Properties.Appearance.Options.UseTextOptions = True
        Me.Alhozma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Alhozma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Alhozma.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Alhozma.Size = New System.Drawing.Size(191, 22)
        Me.Alhozma.TabIndex = 168
        Me.Alhozma.Tag = "CLEAR"
        Me.Alhozma.Visible = False
        '
        'ChReportWithBigUnity
        '
        Me.ChReportWithBigUnity.EnterMoveNextControl = True
        Me.ChReportWithBigUnity.Location = New System.Drawing.Point(535, 31)
        Me.ChReportWithBigUnity.Name = "ChReportWithBigUnity"
        Me.ChReportWithBigUnity.Properties.AutoWidth = True
        Me.ChReportWithBigUnity.Properties.Caption = ""
        Me.ChReportWithBigUnity.Size = New System.Drawing.Size(20, 20)
        Me.ChReportWithBigUnity.TabIndex = 166
        Me.ChReportWithBigUnity.ToolTip = "عرض الكمية بالوحدة الكبري"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(448, 97)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(78, 13)
        Me.LabelControl3.TabIndex = 17
        Me.LabelControl3.Text = "الرقم التسلسلي :"
        '
        'SerialNumber
        '
        Me.SerialNumber.EditValue = ""
        Me.SerialNumber.Location = New System.Drawing.Point(251, 92)
        Me.SerialNumber.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SerialNumber.Name = "SerialNumber"
        Me.SerialNumber.Properties.Appearance.Options.UseTextOptions = True
        Me.SerialNumber.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SerialNumber.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SerialNumber.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SerialNumber.Size = New System.Drawing.Size(191, 22)
        Me.SerialNumber.TabIndex = 18
        Me.SerialNumber.Tag = "CLEAR"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(191, 97)
        Me.LabelControl11.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl11.TabIndex = 19
        Me.LabelControl11.Text = "الصلاحية :"
        '
        'ChHajezHarakaOnly
        '
        Me.ChHajezHarakaOnly.Location = New System.Drawing.Point(535, 122)
        Me.ChHajezHarakaOnly.Name = "ChHajezHarakaOnly"
        Me.ChHajezHarakaOnly.Properties.AutoWidth = True
        Me.ChHajezHarakaOnly.Properties.OffText = "الحـركـة المحجوزة"
        Me.ChHajezHarakaOnly.Properties.OnText = "الحـركـة المحجوزة"
        Me.ChHajezHarakaOnly.Size = New System.Drawing.Size(134, 24)
        Me.ChHajezHarakaOnly.TabIndex = 0
        Me.ChHajezHarakaOnly.TabStop = False
        '
        'SlahiaDate
        '
        Me.SlahiaDate.EnterMoveNextControl = True
        Me.SlahiaDate.Location = New System.Drawing.Point(5, 92)
        Me.SlahiaDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SlahiaDate.Name = "SlahiaDate"
        Me.SlahiaDate.Properties.Appearance.Options.UseTextOptions = True
        Me.SlahiaDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SlahiaDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SlahiaDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SlahiaDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SlahiaDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SlahiaDate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SlahiaDate.Size = New System.Drawing.Size(180, 22)
        Me.SlahiaDate.TabIndex = 20
        Me.SlahiaDate.Tag = "SkipDirtyEvent"
        '
        'ChWaitHarakaOnly
        '
        Me.ChWaitHarakaOnly.Location = New System.Drawing.Point(672, 122)
        Me.ChWaitHarakaOnly.Name = "ChWaitHarakaOnly"
        Me.ChWaitHarakaOnly.Properties.AutoWidth = True
        Me.ChWaitHarakaOnly.Properties.OffText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Properties.OnText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Size = New System.Drawing.Size(128, 24)
        Me.ChWaitHarakaOnly.TabIndex = 21
        Me.ChWaitHarakaOnly.TabStop = False
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(788, 92)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        '
        'ProjectID
        '
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(788, 92)
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Properties.ReadOnly = True
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.TabStop = False
        Me.ProjectID.Visible = False
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(788, 92)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 15
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(532, 92)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(268, 22)
        Me.TreeCostName.TabIndex = 16
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.Tag = "*"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(806, 97)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 14
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'StoreID
        '
        Me.StoreID.Location = New System.Drawing.Point(430, 60)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(12, 22)
        Me.StoreID.TabIndex = 12
        Me.StoreID.TabStop = False
        Me.StoreID.Tag = "CLEAR"
        Me.StoreID.Visible = False
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(448, 65)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl16.TabIndex = 11
        Me.LabelControl16.Text = "المخزن :"
        '
        'StoreName
        '
        Me.StoreName.EnterMoveNextControl = True
        Me.StoreName.Location = New System.Drawing.Point(5, 60)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.StoreName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.Size = New System.Drawing.Size(437, 22)
        Me.StoreName.TabIndex = 13
        Me.StoreName.Tag = "CLEAR"
        '
        'BtnSearchItem
        '
        Me.BtnSearchItem.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchItem.Appearance.Options.UseFont = True
        Me.BtnSearchItem.ImageOptions.Image = CType(resources.GetObject("BtnSearchItem.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchItem.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearchItem.Location = New System.Drawing.Point(6, 31)
        Me.BtnSearchItem.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnSearchItem.Name = "BtnSearchItem"
        Me.BtnSearchItem.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchItem.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnSearchItem.Size = New System.Drawing.Size(20, 20)
        Me.BtnSearchItem.TabIndex = 6
        Me.BtnSearchItem.TabStop = False
        Me.BtnSearchItem.ToolTip = "البحث عـن صنـف"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.EnterMoveNextControl = True
        Me.ToDate.Location = New System.Drawing.Point(532, 60)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(97, 22)
        Me.ToDate.TabIndex = 10
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(635, 65)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl2.TabIndex = 9
        Me.LabelControl2.Text = "إلى تاريخ :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(689, 60)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(111, 22)
        Me.FromDate.TabIndex = 8
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(806, 65)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 7
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'ItemID
        '
        Me.ItemID.EnterMoveNextControl = True
        Me.ItemID.Location = New System.Drawing.Point(396, 30)
        Me.ItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemID.Properties.ReadOnly = True
        Me.ItemID.Size = New System.Drawing.Size(46, 22)
        Me.ItemID.TabIndex = 3
        Me.ItemID.TabStop = False
        Me.ItemID.ToolTip = "رقم العملية"
        Me.ItemID.Visible = False
        '
        'TxtItemBarcode
        '
        Me.TxtItemBarcode.EditValue = "البحث برقم الباركود ..."
        Me.TxtItemBarcode.EnterMoveNextControl = True
        Me.TxtItemBarcode.Location = New System.Drawing.Point(532, 30)
        Me.TxtItemBarcode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtItemBarcode.Name = "TxtItemBarcode"
        Me.TxtItemBarcode.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtItemBarcode.Properties.ReadOnly = True
        Me.TxtItemBarcode.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TxtItemBarcode.Size = New System.Drawing.Size(268, 22)
        Me.TxtItemBarcode.TabIndex = 0
        Me.TxtItemBarcode.Tag = "CLEAR"
        '
        'ItemName
        '
        Me.ItemName.Location = New System.Drawing.Point(5, 30)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ItemName.AccessibleName = "اختيار الصنف أو مسحه"
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(437, 22)
        Me.ItemName.TabIndex = 1
        Me.ItemName.Tag = "*"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(448, 35)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 2
        Me.LabelControl5.Text = "اسم الصنف :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(806, 35)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقم الباركود :"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 157)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.ReportStatisticsHost.Name = "ReportStatisticsHost"
        Me.ReportStatisticsHost.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ReportStatisticsHost.Height = 48
        Me.ReportStatisticsHost.AutoScroll = True
        Me.ReportStatisticsHost.Visible = False
        Me.GridControl1.Size = New System.Drawing.Size(878, 326)
        Me.GridControl1.TabIndex = 2
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.EvenRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.GroupRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.Lines.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Lines.Options.UseFont = True
        Me.GridView1.AppearancePrint.OddRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.OddRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.Preview.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Preview.Options.UseFont = True
        Me.GridView1.AppearancePrint.Row.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Row.Options.UseFont = True
        Me.colCardItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardDefultItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardItemStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCardItemOnPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemFullName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemHasSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocumentDate, Me.colFormType_Number, Me.colFatoraID, Me.colDocumentType, Me.colDocumentTypeName, Me.colDocumentNo, Me.colTreeName, Me.colUnitName, Me.colSlahiaDate, Me.colStoreName, Me.colItemHarak, Me.colKmiaShra, Me.colKmiaPay, Me.colMelsavel, Me.colItemBayan, Me.colCardItemAlwasf, Me.colCardDefultItemBarcode, Me.colCardItemSecondName, Me.colCardItemPartNumber, Me.colCardItemModel, Me.colCardItemMadeYear, Me.colCardItemStoreName, Me.colCardItemAlraqmAltejary, Me.colCardItemOnPay, Me.colItemFullName, Me.colItemNote, Me.colItemHasSerialNumber})
        '
        'colItemFullName
        '
        Me.colItemFullName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemFullName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemFullName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemFullName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemFullName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemFullName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemFullName.Caption = "الاسم الكامل"
        Me.colItemFullName.FieldName = "ItemFullName"
        Me.colItemFullName.MinWidth = 90
        Me.colItemFullName.Name = "colItemFullName"
        Me.colItemFullName.OptionsColumn.AllowFocus = False
        Me.colItemFullName.OptionsColumn.ReadOnly = True
        Me.colItemFullName.Visible = False
        Me.colItemFullName.Width = 150
        '
        'colItemNote
        '
        Me.colItemNote.AppearanceCell.Options.UseTextOptions = True
        Me.colItemNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.Caption = "ملاحظات الصنف"
        Me.colItemNote.FieldName = "ItemNote"
        Me.colItemNote.MinWidth = 90
        Me.colItemNote.Name = "colItemNote"
        Me.colItemNote.OptionsColumn.AllowFocus = False
        Me.colItemNote.OptionsColumn.ReadOnly = True
        Me.colItemNote.Visible = False
        Me.colItemNote.Width = 130
        '
        'colItemHasSerialNumber
        '
        Me.colItemHasSerialNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colItemHasSerialNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemHasSerialNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemHasSerialNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemHasSerialNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemHasSerialNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemHasSerialNumber.Caption = "له رقم تسلسلي"
        Me.colItemHasSerialNumber.FieldName = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.MinWidth = 90
        Me.colItemHasSerialNumber.Name = "colItemHasSerialNumber"
        Me.colItemHasSerialNumber.OptionsColumn.AllowFocus = False
        Me.colItemHasSerialNumber.OptionsColumn.ReadOnly = True
        Me.colItemHasSerialNumber.Visible = False
        Me.colItemHasSerialNumber.Width = 90
        '
        'colCardItemAlwasf
        '
        Me.colCardItemAlwasf.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemAlwasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemAlwasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemAlwasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemAlwasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemAlwasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemAlwasf.Caption = "وصف الصنف"
        Me.colCardItemAlwasf.FieldName = "ItemAlwasf"
        Me.colCardItemAlwasf.MinWidth = 90
        Me.colCardItemAlwasf.Name = "colCardItemAlwasf"
        Me.colCardItemAlwasf.OptionsColumn.AllowFocus = False
        Me.colCardItemAlwasf.OptionsColumn.ReadOnly = True
        Me.colCardItemAlwasf.Visible = False
        Me.colCardItemAlwasf.Width = 140
        '
        'colCardDefultItemBarcode
        '
        Me.colCardDefultItemBarcode.AppearanceCell.Options.UseTextOptions = True
        Me.colCardDefultItemBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardDefultItemBarcode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardDefultItemBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardDefultItemBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardDefultItemBarcode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardDefultItemBarcode.Caption = "باركود الصنف"
        Me.colCardDefultItemBarcode.FieldName = "DefultItemBarcode"
        Me.colCardDefultItemBarcode.MinWidth = 90
        Me.colCardDefultItemBarcode.Name = "colCardDefultItemBarcode"
        Me.colCardDefultItemBarcode.OptionsColumn.AllowFocus = False
        Me.colCardDefultItemBarcode.OptionsColumn.ReadOnly = True
        Me.colCardDefultItemBarcode.Visible = False
        Me.colCardDefultItemBarcode.Width = 110
        '
        'colCardItemSecondName
        '
        Me.colCardItemSecondName.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemSecondName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemSecondName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemSecondName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemSecondName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemSecondName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemSecondName.Caption = "الاسم الثاني"
        Me.colCardItemSecondName.FieldName = "ItemSecondName"
        Me.colCardItemSecondName.MinWidth = 90
        Me.colCardItemSecondName.Name = "colCardItemSecondName"
        Me.colCardItemSecondName.OptionsColumn.AllowFocus = False
        Me.colCardItemSecondName.OptionsColumn.ReadOnly = True
        Me.colCardItemSecondName.Visible = False
        Me.colCardItemSecondName.Width = 120
        '
        'colCardItemPartNumber
        '
        Me.colCardItemPartNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemPartNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemPartNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemPartNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemPartNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemPartNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemPartNumber.Caption = "رقم القطعة"
        Me.colCardItemPartNumber.FieldName = "ItemPartNumber"
        Me.colCardItemPartNumber.MinWidth = 90
        Me.colCardItemPartNumber.Name = "colCardItemPartNumber"
        Me.colCardItemPartNumber.OptionsColumn.AllowFocus = False
        Me.colCardItemPartNumber.OptionsColumn.ReadOnly = True
        Me.colCardItemPartNumber.Visible = False
        Me.colCardItemPartNumber.Width = 110
        '
        'colCardItemModel
        '
        Me.colCardItemModel.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemModel.Caption = "الموديل"
        Me.colCardItemModel.FieldName = "ItemModel"
        Me.colCardItemModel.MinWidth = 90
        Me.colCardItemModel.Name = "colCardItemModel"
        Me.colCardItemModel.OptionsColumn.AllowFocus = False
        Me.colCardItemModel.OptionsColumn.ReadOnly = True
        Me.colCardItemModel.Visible = False
        Me.colCardItemModel.Width = 100
        '
        'colCardItemMadeYear
        '
        Me.colCardItemMadeYear.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemMadeYear.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemMadeYear.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemMadeYear.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemMadeYear.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemMadeYear.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemMadeYear.Caption = "سنة الصنع"
        Me.colCardItemMadeYear.FieldName = "ItemMadeYear"
        Me.colCardItemMadeYear.MinWidth = 90
        Me.colCardItemMadeYear.Name = "colCardItemMadeYear"
        Me.colCardItemMadeYear.OptionsColumn.AllowFocus = False
        Me.colCardItemMadeYear.OptionsColumn.ReadOnly = True
        Me.colCardItemMadeYear.Visible = False
        Me.colCardItemMadeYear.Width = 90
        '
        'colCardItemStoreName
        '
        Me.colCardItemStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemStoreName.Caption = "مكان التخزين"
        Me.colCardItemStoreName.FieldName = "ItemStoreName"
        Me.colCardItemStoreName.MinWidth = 90
        Me.colCardItemStoreName.Name = "colCardItemStoreName"
        Me.colCardItemStoreName.OptionsColumn.AllowFocus = False
        Me.colCardItemStoreName.OptionsColumn.ReadOnly = True
        Me.colCardItemStoreName.Visible = False
        Me.colCardItemStoreName.Width = 110
        '
        'colCardItemAlraqmAltejary
        '
        Me.colCardItemAlraqmAltejary.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemAlraqmAltejary.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemAlraqmAltejary.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemAlraqmAltejary.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemAlraqmAltejary.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemAlraqmAltejary.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemAlraqmAltejary.Caption = "الرقم التجاري"
        Me.colCardItemAlraqmAltejary.FieldName = "ItemAlraqmAltejary"
        Me.colCardItemAlraqmAltejary.MinWidth = 90
        Me.colCardItemAlraqmAltejary.Name = "colCardItemAlraqmAltejary"
        Me.colCardItemAlraqmAltejary.OptionsColumn.AllowFocus = False
        Me.colCardItemAlraqmAltejary.OptionsColumn.ReadOnly = True
        Me.colCardItemAlraqmAltejary.Visible = False
        Me.colCardItemAlraqmAltejary.Width = 110
        '
        'colCardItemOnPay
        '
        Me.colCardItemOnPay.AppearanceCell.Options.UseTextOptions = True
        Me.colCardItemOnPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemOnPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemOnPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colCardItemOnPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCardItemOnPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCardItemOnPay.Caption = "هذا الصنف على المبيع"
        Me.colCardItemOnPay.FieldName = "ItemOnPay"
        Me.colCardItemOnPay.MinWidth = 90
        Me.colCardItemOnPay.Name = "colCardItemOnPay"
        Me.colCardItemOnPay.OptionsColumn.AllowFocus = False
        Me.colCardItemOnPay.OptionsColumn.ReadOnly = True
        Me.colCardItemOnPay.Visible = False
        Me.colCardItemOnPay.Width = 110
        '
        'GridView1
        '
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colDocumentDate
        '
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.MinWidth = 90
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.OptionsColumn.AllowEdit = False
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 0
        Me.colDocumentDate.Width = 90
        '
        'colFormType_Number
        '
        Me.colFormType_Number.Caption = "FormType_Number"
        Me.colFormType_Number.FieldName = "FormType_Number"
        Me.colFormType_Number.Name = "colFormType_Number"
        Me.colFormType_Number.OptionsColumn.AllowEdit = False
        Me.colFormType_Number.OptionsColumn.AllowShowHide = False
        Me.colFormType_Number.OptionsColumn.ReadOnly = True
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "الرقم الآلي"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.MinWidth = 90
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowEdit = False
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraID.OptionsColumn.AllowMove = False
        Me.colFatoraID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = False
        Me.colFatoraID.Width = 90
        '
        'colDocumentType
        '
        Me.colDocumentType.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.Caption = "رقم الدفتر"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.MinWidth = 90
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowEdit = False
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.AllowMove = False
        Me.colDocumentType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        Me.colDocumentType.Visible = False
        Me.colDocumentType.Width = 90
        '
        'colDocumentTypeName
        '
        Me.colDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.Caption = "نوع المستند"
        Me.colDocumentTypeName.FieldName = "DocumentTypeName"
        Me.colDocumentTypeName.MinWidth = 90
        Me.colDocumentTypeName.Name = "colDocumentTypeName"
        Me.colDocumentTypeName.OptionsColumn.AllowEdit = False
        Me.colDocumentTypeName.OptionsColumn.AllowFocus = False
        Me.colDocumentTypeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentTypeName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentTypeName.OptionsColumn.ReadOnly = True
        Me.colDocumentTypeName.Visible = True
        Me.colDocumentTypeName.VisibleIndex = 1
        Me.colDocumentTypeName.Width = 101
        '
        'colDocumentNo
        '
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.Caption = "رقم المستند"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.MinWidth = 90
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.VisibleIndex = 2
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.OptionsColumn.AllowEdit = False
        Me.colDocumentNo.OptionsColumn.AllowFocus = False
        Me.colDocumentNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentNo.OptionsColumn.ReadOnly = True
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 90
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowEdit = False
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 3
        Me.colTreeName.Width = 175
        '
        'colUnitName
        '
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.MinWidth = 90
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.VisibleIndex = 5
        Me.colUnitName.Visible = True
        Me.colUnitName.OptionsColumn.AllowEdit = False
        Me.colUnitName.OptionsColumn.AllowFocus = False
        Me.colUnitName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.Width = 90
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.Caption = "تاريخ الصلاحية"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.MinWidth = 90
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.OptionsColumn.AllowEdit = False
        Me.colSlahiaDate.OptionsColumn.AllowFocus = False
        Me.colSlahiaDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSlahiaDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSlahiaDate.OptionsColumn.ReadOnly = True
        Me.colSlahiaDate.Width = 90
        '
        'colStoreName
        '
        Me.colStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.MinWidth = 90
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.OptionsColumn.AllowFocus = False
        Me.colStoreName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colStoreName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colStoreName.OptionsColumn.ReadOnly = True
        Me.colStoreName.Visible = True
        Me.colStoreName.VisibleIndex = 4
        Me.colStoreName.Width = 90
        '
        'colItemHarak
        '
        Me.colItemHarak.AppearanceCell.Options.UseTextOptions = True
        Me.colItemHarak.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemHarak.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemHarak.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemHarak.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemHarak.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemHarak.Caption = "الحركة"
        Me.colItemHarak.FieldName = "ItemHarak"
        Me.colItemHarak.MinWidth = 90
        Me.colItemHarak.Name = "colItemHarak"
        Me.colItemHarak.OptionsColumn.AllowEdit = False
        Me.colItemHarak.OptionsColumn.AllowFocus = False
        Me.colItemHarak.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemHarak.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemHarak.OptionsColumn.ReadOnly = True
        '
        'colKmiaShra
        '
        Me.colKmiaShra.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaShra.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaShra.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaShra.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaShra.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaShra.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaShra.Caption = "الوارد"
        Me.colKmiaShra.FieldName = "KmiaShra"
        Me.colKmiaShra.MinWidth = 90
        Me.colKmiaShra.Name = "colKmiaShra"
        Me.colKmiaShra.OptionsColumn.AllowEdit = False
        Me.colKmiaShra.OptionsColumn.AllowFocus = False
        Me.colKmiaShra.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaShra.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaShra.OptionsColumn.ReadOnly = True
        Me.colKmiaShra.Visible = True
        Me.colKmiaShra.VisibleIndex = 6
        Me.colKmiaShra.Width = 90
        '
        'colKmiaPay
        '
        Me.colKmiaPay.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaPay.Caption = "الصادر"
        Me.colKmiaPay.FieldName = "KmiaPay"
        Me.colKmiaPay.MinWidth = 90
        Me.colKmiaPay.Name = "colKmiaPay"
        Me.colKmiaPay.OptionsColumn.AllowEdit = False
        Me.colKmiaPay.OptionsColumn.AllowFocus = False
        Me.colKmiaPay.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaPay.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaPay.OptionsColumn.ReadOnly = True
        Me.colKmiaPay.Visible = True
        Me.colKmiaPay.VisibleIndex = 7
        Me.colKmiaPay.Width = 90
        '
        'colMelsavel
        '
        Me.colMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMelsavel.Caption = "الرصيد"
        Me.colMelsavel.FieldName = "Melsavel"
        Me.colMelsavel.MinWidth = 90
        Me.colMelsavel.Name = "colMelsavel"
        Me.colMelsavel.OptionsColumn.AllowEdit = False
        Me.colMelsavel.OptionsColumn.AllowFocus = False
        Me.colMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMelsavel.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMelsavel.OptionsColumn.ReadOnly = True
        Me.colMelsavel.Visible = True
        Me.colMelsavel.VisibleIndex = 8
        Me.colMelsavel.Width = 94
        '
        'colItemBayan
        '
        Me.colItemBayan.AppearanceCell.Options.UseTextOptions = True
        Me.colItemBayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBayan.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemBayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBayan.Caption = "بيان المنتج"
        Me.colItemBayan.FieldName = "ItemBayan"
        Me.colItemBayan.MinWidth = 90
        Me.colItemBayan.Name = "colItemBayan"
        Me.colItemBayan.OptionsColumn.AllowEdit = False
        Me.colItemBayan.OptionsColumn.AllowFocus = False
        Me.colItemBayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemBayan.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemBayan.OptionsColumn.ReadOnly = True
        '
        'SidePanel1
        '
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.GroupControl2)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel1.Location = New System.Drawing.Point(0, 483)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(878, 39)
        Me.SidePanel1.TabIndex = 25
        Me.SidePanel1.TabStop = False
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.TotalAlfarq)
        Me.GroupControl2.Controls.Add(Me.LabelControl6)
        Me.GroupControl2.Controls.Add(Me.LabelControl10)
        Me.GroupControl2.Controls.Add(Me.TotalKmiaPay)
        Me.GroupControl2.Controls.Add(Me.TotalKmiaShra)
        Me.GroupControl2.Controls.Add(Me.LabelControl12)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(878, 39)
        Me.GroupControl2.TabIndex = 0
        Me.GroupControl2.Text = "البحث"
        '
        'TotalAlfarq
        '
        Me.TotalAlfarq.EditValue = ""
        Me.TotalAlfarq.Location = New System.Drawing.Point(22, 8)
        Me.TotalAlfarq.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalAlfarq.Name = "TotalAlfarq"
        Me.TotalAlfarq.Properties.Appearance.Options.UseFont = True
        Me.TotalAlfarq.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalAlfarq.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalAlfarq.Properties.DisplayFormat.FormatString = "d"
        Me.TotalAlfarq.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq.Properties.EditFormat.FormatString = "d"
        Me.TotalAlfarq.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq.Properties.ReadOnly = True
        Me.TotalAlfarq.Size = New System.Drawing.Size(151, 22)
        Me.TotalAlfarq.TabIndex = 5
        Me.TotalAlfarq.TabStop = False
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(178, 13)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(91, 13)
        Me.LabelControl6.TabIndex = 4
        Me.LabelControl6.Text = "الرصيد خلال الفترة :"
        '
        'LabelControl10
        '
        Me.LabelControl10.Appearance.Options.UseFont = True
        Me.LabelControl10.Location = New System.Drawing.Point(740, 13)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(119, 13)
        Me.LabelControl10.TabIndex = 0
        Me.LabelControl10.Text = "إجمالي الوارد خلال الفترة :"
        '
        'TotalKmiaPay
        '
        Me.TotalKmiaPay.EditValue = ""
        Me.TotalKmiaPay.Location = New System.Drawing.Point(280, 8)
        Me.TotalKmiaPay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaPay.Name = "TotalKmiaPay"
        Me.TotalKmiaPay.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaPay.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaPay.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaPay.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaPay.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaPay.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaPay.Properties.ReadOnly = True
        Me.TotalKmiaPay.Size = New System.Drawing.Size(157, 22)
        Me.TotalKmiaPay.TabIndex = 3
        Me.TotalKmiaPay.TabStop = False
        '
        'TotalKmiaShra
        '
        Me.TotalKmiaShra.EditValue = ""
        Me.TotalKmiaShra.Location = New System.Drawing.Point(578, 8)
        Me.TotalKmiaShra.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaShra.Name = "TotalKmiaShra"
        Me.TotalKmiaShra.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaShra.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaShra.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaShra.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaShra.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaShra.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra.Properties.ReadOnly = True
        Me.TotalKmiaShra.Size = New System.Drawing.Size(157, 22)
        Me.TotalKmiaShra.TabIndex = 1
        Me.TotalKmiaShra.TabStop = False
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.Options.UseFont = True
        Me.LabelControl12.Location = New System.Drawing.Point(442, 13)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(125, 13)
        Me.LabelControl12.TabIndex = 2
        Me.LabelControl12.Text = "إجمالي الصادر خلال الفترة :"
        '
        'FrmItemHaraka
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(840, 540)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.PanelControl1)
        Me.SidePanel1.Visible = False
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanel1.Size = New System.Drawing.Size(1, 1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmItemHaraka"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "المخزون"
        Me.Text = "تقرير حركة صنف"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.Alhozma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChReportWithBigUnity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SerialNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHajezHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChWaitHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.TotalAlfarq.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaPay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalKmiaShra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportItemCategory.Name = "ReportItemCategory"
        Me.ReportItemCategory.Properties.Buttons.Clear()
        Me.ReportItemCategory.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ReportItemCategory.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ReportItemGroup.Name = "ReportItemGroup"
        Me.ReportItemGroup.Properties.Buttons.Clear()
        Me.ReportItemGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ReportItemGroup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ReportItemClassification.Name = "ReportItemClassification"
        Me.ReportItemClassification.Properties.Buttons.Clear()
        Me.ReportItemClassification.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ReportItemClassification.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutStoreName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutReportItemCategory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutReportItemGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutReportItemClassification, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTxtItemBarcode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBtnSearchItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSerialNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSlahiaDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChHajezHarakaOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChReportWithBigUnity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutAlhozma, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportPrimaryFilters.Text = "تعريف الصنف"
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutSerialNumber.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutSlahiaDate.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutChHajezHarakaOnly.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutChReportWithBigUnity.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutAlhozma.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportAdvancedFilters.TextVisible = True
        Me.ReportAdvancedFilters.GroupBordersVisible = True
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportAdvancedFilters.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.Location = New System.Drawing.Point(0, 0)
        Me.ReportPrimaryFilters.Size = New System.Drawing.Size(416, 240)
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.TabIndex = 0
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.FromDate.TabStop = True
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromDate.ToolTip = "من تاريخ"
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.TabIndex = 1
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ToDate.TabStop = True
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ReportFilterLayout.Controls.Add(Me.StoreName)
        Me.StoreName.Dock = System.Windows.Forms.DockStyle.None
        Me.StoreName.TabIndex = 2
        Me.ReportLayoutStoreName.Name = "ReportLayoutStoreName"
        Me.ReportLayoutStoreName.Control = Me.StoreName
        Me.StoreName.TabStop = True
        Me.ReportLayoutStoreName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutStoreName.Text = "المخزن :"
        Me.ReportLayoutStoreName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutStoreName.TextToControlDistance = 6
        Me.ReportLayoutStoreName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutStoreName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutStoreName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutStoreName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutStoreName.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutStoreName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutStoreName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportLayoutStoreName.OptionsTableLayoutItem.RowIndex = 0
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.ToolTip = "المخزن"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemName)
        Me.ItemName.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemName.TabIndex = 1
        Me.ReportLayoutItemName.Name = "ReportLayoutItemName"
        Me.ReportLayoutItemName.Control = Me.ItemName
        Me.ItemName.TabStop = True
        Me.ReportLayoutItemName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.Text = "الصنف :"
        Me.ReportLayoutItemName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutItemName.TextToControlDistance = 6
        Me.ReportLayoutItemName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.ToolTip = "الصنف"
        Me.ReportDrawerLayout.Controls.Add(Me.ReportItemCategory)
        Me.ReportItemCategory.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportItemCategory.TabIndex = 2
        Me.ReportLayoutReportItemCategory.Name = "ReportLayoutReportItemCategory"
        Me.ReportLayoutReportItemCategory.Control = Me.ReportItemCategory
        Me.ReportItemCategory.TabStop = True
        Me.ReportLayoutReportItemCategory.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportItemCategory.Text = "الفئة :"
        Me.ReportLayoutReportItemCategory.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutReportItemCategory.TextToControlDistance = 6
        Me.ReportLayoutReportItemCategory.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutReportItemCategory.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutReportItemCategory.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportItemCategory.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutReportItemCategory.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutReportItemCategory.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportItemCategory.Properties.Appearance.Options.UseTextOptions = True
        Me.ReportItemCategory.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportItemCategory.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportItemCategory.ToolTip = "الفئة"
        Me.ReportDrawerLayout.Controls.Add(Me.ReportItemGroup)
        Me.ReportItemGroup.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportItemGroup.TabIndex = 3
        Me.ReportLayoutReportItemGroup.Name = "ReportLayoutReportItemGroup"
        Me.ReportLayoutReportItemGroup.Control = Me.ReportItemGroup
        Me.ReportItemGroup.TabStop = True
        Me.ReportLayoutReportItemGroup.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportItemGroup.Text = "المجموعة :"
        Me.ReportLayoutReportItemGroup.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutReportItemGroup.TextToControlDistance = 6
        Me.ReportLayoutReportItemGroup.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutReportItemGroup.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutReportItemGroup.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportItemGroup.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutReportItemGroup.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutReportItemGroup.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportItemGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ReportItemGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportItemGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportItemGroup.ToolTip = "المجموعة"
        Me.ReportDrawerLayout.Controls.Add(Me.ReportItemClassification)
        Me.ReportItemClassification.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportItemClassification.TabIndex = 4
        Me.ReportLayoutReportItemClassification.Name = "ReportLayoutReportItemClassification"
        Me.ReportLayoutReportItemClassification.Control = Me.ReportItemClassification
        Me.ReportItemClassification.TabStop = True
        Me.ReportLayoutReportItemClassification.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportItemClassification.Text = "التصنيف :"
        Me.ReportLayoutReportItemClassification.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutReportItemClassification.TextToControlDistance = 6
        Me.ReportLayoutReportItemClassification.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutReportItemClassification.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutReportItemClassification.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportItemClassification.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutReportItemClassification.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutReportItemClassification.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportItemClassification.Properties.Appearance.Options.UseTextOptions = True
        Me.ReportItemClassification.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportItemClassification.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportItemClassification.ToolTip = "التصنيف"
        Me.ReportDrawerLayout.Controls.Add(Me.TxtItemBarcode)
        Me.TxtItemBarcode.Dock = System.Windows.Forms.DockStyle.None
        Me.TxtItemBarcode.TabIndex = 0
        Me.ReportLayoutTxtItemBarcode.Name = "ReportLayoutTxtItemBarcode"
        Me.ReportLayoutTxtItemBarcode.Control = Me.TxtItemBarcode
        Me.TxtItemBarcode.TabStop = True
        Me.ReportLayoutTxtItemBarcode.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTxtItemBarcode.Text = "الباركود :"
        Me.ReportLayoutTxtItemBarcode.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTxtItemBarcode.TextToControlDistance = 6
        Me.ReportLayoutTxtItemBarcode.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTxtItemBarcode.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTxtItemBarcode.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTxtItemBarcode.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTxtItemBarcode.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTxtItemBarcode.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.TxtItemBarcode.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtItemBarcode.ToolTip = "الباركود"
        Me.BtnSearchItem.Visible = False
        Me.BtnSearchItem.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnSearchItem.TabIndex = 1
        Me.ReportLayoutTxtItemBarcode.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTxtItemBarcode.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutTxtItemBarcode.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutItemName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutItemName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutItemName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutReportItemCategory.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutReportItemCategory.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutReportItemCategory.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutReportItemGroup.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutReportItemGroup.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutReportItemGroup.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutReportItemClassification.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportLayoutReportItemClassification.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutReportItemClassification.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTxtItemBarcode, Me.ReportLayoutItemName, Me.ReportLayoutReportItemCategory, Me.ReportLayoutReportItemGroup, Me.ReportLayoutReportItemClassification})
        Me.ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        Me.ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportAdvancedFilters.Location = New System.Drawing.Point(0, 156)
        Me.ReportAdvancedFilters.Size = New System.Drawing.Size(416, 240)
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 50.0R}})
        Me.ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}})
        Me.ReportAdvancedFilters.Text = "فلاتر إضافية"
        Me.ReportAdvancedFilters.ExpandButtonVisible = True
        Me.ReportAdvancedFilters.Expanded = False
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.TabIndex = 5
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
        Me.TreeCostName.TabStop = True
        Me.ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeCostName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeCostName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        Me.ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTreeCostName.TextToControlDistance = 6
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 0
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.ToolTip = "مركز التكلفة"
        Me.ReportDrawerLayout.Controls.Add(Me.ProjectName)
        Me.ProjectName.Dock = System.Windows.Forms.DockStyle.None
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Buttons.Clear()
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(158, 22)
        Me.ProjectName.TabIndex = 5
        Me.ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        Me.ReportLayoutProjectName.Control = Me.ProjectName
        Me.ProjectName.TabStop = True
        Me.ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.Text = "المشروع :"
        Me.ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutProjectName.TextToControlDistance = 6
        Me.ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutProjectName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.ToolTip = "المشروع"
        Me.ReportDrawerLayout.Controls.Add(Me.BranchName)
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Buttons.Clear()
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(158, 22)
        Me.BranchName.TabIndex = 6
        Me.ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        Me.ReportLayoutBranchName.Control = Me.BranchName
        Me.BranchName.TabStop = True
        Me.ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.Text = "الفرع :"
        Me.ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutBranchName.TextToControlDistance = 6
        Me.ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutBranchName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.ToolTip = "الفرع"
        Me.ReportDrawerLayout.Controls.Add(Me.SerialNumber)
        Me.SerialNumber.Dock = System.Windows.Forms.DockStyle.None
        Me.SerialNumber.TabIndex = 7
        Me.ReportLayoutSerialNumber.Name = "ReportLayoutSerialNumber"
        Me.ReportLayoutSerialNumber.Control = Me.SerialNumber
        Me.SerialNumber.TabStop = True
        Me.ReportLayoutSerialNumber.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSerialNumber.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSerialNumber.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutSerialNumber.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutSerialNumber.Text = "الرقم التسلسلي :"
        Me.ReportLayoutSerialNumber.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutSerialNumber.TextToControlDistance = 6
        Me.ReportLayoutSerialNumber.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutSerialNumber.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutSerialNumber.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSerialNumber.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutSerialNumber.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutSerialNumber.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutSerialNumber.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutSerialNumber.OptionsTableLayoutItem.RowIndex = 0
        Me.SerialNumber.Properties.Appearance.Options.UseTextOptions = True
        Me.SerialNumber.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SerialNumber.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SerialNumber.ToolTip = "الرقم التسلسلي"
        Me.ReportDrawerLayout.Controls.Add(Me.SlahiaDate)
        Me.SlahiaDate.Dock = System.Windows.Forms.DockStyle.None
        Me.SlahiaDate.TabIndex = 8
        Me.ReportLayoutSlahiaDate.Name = "ReportLayoutSlahiaDate"
        Me.ReportLayoutSlahiaDate.Control = Me.SlahiaDate
        Me.SlahiaDate.TabStop = True
        Me.ReportLayoutSlahiaDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSlahiaDate.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSlahiaDate.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutSlahiaDate.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutSlahiaDate.Text = "الصلاحية :"
        Me.ReportLayoutSlahiaDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutSlahiaDate.TextToControlDistance = 6
        Me.ReportLayoutSlahiaDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutSlahiaDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutSlahiaDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutSlahiaDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutSlahiaDate.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutSlahiaDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutSlahiaDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutSlahiaDate.OptionsTableLayoutItem.RowIndex = 1
        Me.SlahiaDate.Properties.Appearance.Options.UseTextOptions = True
        Me.SlahiaDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SlahiaDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SlahiaDate.ToolTip = "الصلاحية"
        Me.ReportDrawerLayout.Controls.Add(Me.ChWaitHarakaOnly)
        Me.ChWaitHarakaOnly.Dock = System.Windows.Forms.DockStyle.None
        Me.ChWaitHarakaOnly.TabIndex = 10
        Me.ReportLayoutChWaitHarakaOnly.Name = "ReportLayoutChWaitHarakaOnly"
        Me.ReportLayoutChWaitHarakaOnly.Control = Me.ChWaitHarakaOnly
        Me.ChWaitHarakaOnly.TabStop = True
        Me.ReportLayoutChWaitHarakaOnly.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChWaitHarakaOnly.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChWaitHarakaOnly.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChWaitHarakaOnly.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChWaitHarakaOnly.Text = "الحركات المعلقة :"
        Me.ReportLayoutChWaitHarakaOnly.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChWaitHarakaOnly.TextVisible = False
        Me.ChWaitHarakaOnly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChWaitHarakaOnly.Properties.OnText = "الحركات المعلقة"
        Me.ChWaitHarakaOnly.Properties.OffText = "الحركات المعلقة"
        Me.ChWaitHarakaOnly.Properties.ShowText = True
        Me.ChWaitHarakaOnly.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitHarakaOnly.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitHarakaOnly.Properties.AutoWidth = False
        Me.ReportLayoutChWaitHarakaOnly.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutChWaitHarakaOnly.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutChWaitHarakaOnly.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.RowIndex = 1
        Me.ChWaitHarakaOnly.Properties.Appearance.Options.UseTextOptions = True
        Me.ChWaitHarakaOnly.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChWaitHarakaOnly.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChWaitHarakaOnly.ToolTip = "الحركات المعلقة"
        Me.ReportDrawerLayout.Controls.Add(Me.ChHajezHarakaOnly)
        Me.ChHajezHarakaOnly.Dock = System.Windows.Forms.DockStyle.None
        Me.ChHajezHarakaOnly.TabIndex = 11
        Me.ReportLayoutChHajezHarakaOnly.Name = "ReportLayoutChHajezHarakaOnly"
        Me.ReportLayoutChHajezHarakaOnly.Control = Me.ChHajezHarakaOnly
        Me.ChHajezHarakaOnly.TabStop = True
        Me.ReportLayoutChHajezHarakaOnly.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChHajezHarakaOnly.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChHajezHarakaOnly.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChHajezHarakaOnly.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChHajezHarakaOnly.Text = "حركات الحجز :"
        Me.ReportLayoutChHajezHarakaOnly.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChHajezHarakaOnly.TextVisible = False
        Me.ChHajezHarakaOnly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChHajezHarakaOnly.Properties.OnText = "حركات الحجز"
        Me.ChHajezHarakaOnly.Properties.OffText = "حركات الحجز"
        Me.ChHajezHarakaOnly.Properties.ShowText = True
        Me.ChHajezHarakaOnly.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChHajezHarakaOnly.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChHajezHarakaOnly.Properties.AutoWidth = False
        Me.ReportLayoutChHajezHarakaOnly.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutChHajezHarakaOnly.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutChHajezHarakaOnly.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChHajezHarakaOnly.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutChHajezHarakaOnly.OptionsTableLayoutItem.RowIndex = 2
        Me.ChHajezHarakaOnly.Properties.Appearance.Options.UseTextOptions = True
        Me.ChHajezHarakaOnly.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChHajezHarakaOnly.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChHajezHarakaOnly.ToolTip = "حركات الحجز"
        Me.ReportDrawerLayout.Controls.Add(Me.ChReportWithBigUnity)
        Me.ChReportWithBigUnity.Dock = System.Windows.Forms.DockStyle.None
        Me.ChReportWithBigUnity.TabIndex = 12
        Me.ReportLayoutChReportWithBigUnity.Name = "ReportLayoutChReportWithBigUnity"
        Me.ReportLayoutChReportWithBigUnity.Control = Me.ChReportWithBigUnity
        Me.ChReportWithBigUnity.TabStop = True
        Me.ReportLayoutChReportWithBigUnity.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChReportWithBigUnity.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChReportWithBigUnity.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChReportWithBigUnity.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChReportWithBigUnity.Text = "الوحدة الكبرى :"
        Me.ReportLayoutChReportWithBigUnity.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChReportWithBigUnity.TextVisible = False
        Me.ChReportWithBigUnity.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChReportWithBigUnity.Properties.Caption = "الوحدة الكبرى"
        Me.ChReportWithBigUnity.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChReportWithBigUnity.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChReportWithBigUnity.Properties.AutoWidth = False
        Me.ReportLayoutChReportWithBigUnity.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutChReportWithBigUnity.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutChReportWithBigUnity.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChReportWithBigUnity.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutChReportWithBigUnity.OptionsTableLayoutItem.RowIndex = 2
        Me.ChReportWithBigUnity.Properties.Appearance.Options.UseTextOptions = True
        Me.ChReportWithBigUnity.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChReportWithBigUnity.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChReportWithBigUnity.ToolTip = "الوحدة الكبرى"
        Me.ReportDrawerLayout.Controls.Add(Me.Alhozma)
        Me.Alhozma.Dock = System.Windows.Forms.DockStyle.None
        Me.Alhozma.TabIndex = 9
        Me.ReportLayoutAlhozma.Name = "ReportLayoutAlhozma"
        Me.ReportLayoutAlhozma.Control = Me.Alhozma
        Me.Alhozma.TabStop = True
        Me.ReportLayoutAlhozma.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutAlhozma.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutAlhozma.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutAlhozma.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutAlhozma.Text = "الحزمة :"
        Me.ReportLayoutAlhozma.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutAlhozma.TextToControlDistance = 6
        Me.ReportLayoutAlhozma.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutAlhozma.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutAlhozma.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutAlhozma.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutAlhozma.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutAlhozma.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutAlhozma.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutAlhozma.OptionsTableLayoutItem.RowIndex = 3
        Me.Alhozma.Properties.Appearance.Options.UseTextOptions = True
        Me.Alhozma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Alhozma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Alhozma.ToolTip = "الحزمة"
        Me.ReportSectionContext.Name = "ReportSectionContext"
        Me.ReportSectionContext.Text = "سياق الحركة"
        Me.ReportSectionContext.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionContext.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionContext.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionContext.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionTracking.Name = "ReportSectionTracking"
        Me.ReportSectionTracking.Text = "تتبع الصنف"
        Me.ReportSectionTracking.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionTracking.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionTracking.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionTracking.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionTracking.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportSectionState.Name = "ReportSectionState"
        Me.ReportSectionState.Text = "حالة الحركة والوحدة"
        Me.ReportSectionState.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ReportSectionState.AppearanceItemCaption.Options.UseFont = True
        Me.ReportSectionState.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportSectionState.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportSectionState.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        Me.ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionContext, Me.ReportLayoutTreeCostName, Me.ReportLayoutProjectName, Me.ReportLayoutBranchName, Me.ReportSectionTracking, Me.ReportLayoutSerialNumber, Me.ReportLayoutSlahiaDate, Me.ReportLayoutAlhozma, Me.ReportSectionState, Me.ReportLayoutChWaitHarakaOnly, Me.ReportLayoutChHajezHarakaOnly, Me.ReportLayoutChReportWithBigUnity})
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.MaximumSize = New System.Drawing.Size(0, 0)
        Me.ReportFilterLayout.Size = New System.Drawing.Size(878, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanelTop.Size = New System.Drawing.Size(1, 1)
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsLayout.StoreVisualOptions = False
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportAdvancedSummary.TabIndex = 4
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 34.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutStoreName, Me.ReportLayoutFilterButton})
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.BtnSearchItem.Visible = False
        Me.BtnSearchItem.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnSearchItem.TabStop = False
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Size = New System.Drawing.Size(432, 337)
        Me.ReportPrimaryFilters.Location = New System.Drawing.Point(0, 0)
        Me.ReportAdvancedFilters.Location = New System.Drawing.Point(0, 310)
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Location = New System.Drawing.Point(0, 600)
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(400, 10)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportAdvancedFilters, Me.ReportDrawerSpace})
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(432, 337)
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(432, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(432, 32)
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.ReportDrawerTitle.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        Me.ReportResultsHost.Controls.Add(Me.GridControl1)
        Me.ReportResultsHost.Controls.Add(Me.ReportStatisticsHost)
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        CType(Me.ReportLayoutAlhozma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChReportWithBigUnity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChHajezHarakaOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSlahiaDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSerialNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBtnSearchItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTxtItemBarcode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutReportItemClassification, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutReportItemGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutReportItemCategory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutItemName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutStoreName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportFilterLayout.ResumeLayout(False)
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportTotalsQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportTotalsQuantityRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportTotalsQuantity.Root = Me.ReportTotalsQuantityRoot
        Me.ReportTotalsQuantity.Name = "ReportTotalsQuantity"
        Me.ReportTotalsQuantity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTotalsQuantity.Size = New System.Drawing.Size(900, 34)
        Me.ReportTotalsQuantity.AllowCustomization = False
        Me.ReportTotalsQuantity.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportTotalsQuantityRoot.Name = "ReportTotalsQuantityRoot"
        Me.ReportTotalsQuantityRoot.TextVisible = False
        Me.ReportTotalsQuantityRoot.GroupBordersVisible = False
        Me.ReportTotalsQuantityRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 1, 1)
        Me.ReportTotalsQuantityRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportTotalsQuantityRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333333333333R}})
        Me.ReportTotalsQuantityRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Height = 100.0R}})
        Me.ReportTotalsQuantity.Controls.Add(Me.TotalKmiaShra)
        Me.TotalKmiaShra.Properties.ReadOnly = True
        Me.TotalKmiaShra.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaShra.Name = "ReportTotalTotalKmiaShra"
        Me.ReportTotalTotalKmiaShra.Control = Me.TotalKmiaShra
        Me.ReportTotalTotalKmiaShra.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaShra.Text = "إجمالي الوارد :"
        Me.ReportTotalTotalKmiaShra.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportTotalTotalKmiaShra.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportTotalTotalKmiaShra.TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaShra.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportTotalsQuantity.Controls.Add(Me.TotalKmiaPay)
        Me.TotalKmiaPay.Properties.ReadOnly = True
        Me.TotalKmiaPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalKmiaPay.Name = "ReportTotalTotalKmiaPay"
        Me.ReportTotalTotalKmiaPay.Control = Me.TotalKmiaPay
        Me.ReportTotalTotalKmiaPay.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalKmiaPay.Text = "إجمالي الصادر :"
        Me.ReportTotalTotalKmiaPay.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportTotalTotalKmiaPay.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportTotalTotalKmiaPay.TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalKmiaPay.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportTotalsQuantity.Controls.Add(Me.TotalAlfarq)
        Me.TotalAlfarq.Properties.ReadOnly = True
        Me.TotalAlfarq.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportTotalTotalAlfarq.Name = "ReportTotalTotalAlfarq"
        Me.ReportTotalTotalAlfarq.Control = Me.TotalAlfarq
        Me.ReportTotalTotalAlfarq.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportTotalTotalAlfarq.Text = "الرصيد :"
        Me.ReportTotalTotalAlfarq.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportTotalTotalAlfarq.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportTotalTotalAlfarq.TextSize = New System.Drawing.Size(110, 16)
        Me.ReportTotalTotalAlfarq.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportTotalsQuantityRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportTotalTotalKmiaShra, Me.ReportTotalTotalKmiaPay, Me.ReportTotalTotalAlfarq})
        Me.LabelControl6.Visible = False
        Me.LabelControl10.Visible = False
        Me.LabelControl12.Visible = False
        CType(Me.ReportTotalsQuantityRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportTotalsQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.Controls.Add(Me.ReportTotalsQuantity)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelControl1.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSearch.Text = "بحث"
        Me.BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSearch.ImageOptions.ImageToTextIndent = 6
        Me.BtnSearch.ToolTip = "بحث"
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.Text = "مسح الفلاتر"
        Me.BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnNew.ImageOptions.ImageToTextIndent = 6
        Me.BtnNew.ToolTip = "مسح الفلاتر"
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة"
        Me.ResumeLayout(False)
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
