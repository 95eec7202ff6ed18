Partial Class FrmSystemAlertsCenter
    Inherits DevExpress.XtraEditors.XtraForm

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSystemAlertsCenter))
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.StatusFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.SeverityFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.AlertKindFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnCompleteReview = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClear = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.TabSummary = New DevExpress.XtraTab.XtraTabPage()
        Me.GridSummary = New DevExpress.XtraGrid.GridControl()
        Me.GridViewSummary = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabSystem = New DevExpress.XtraTab.XtraTabPage()
        Me.GridSystem = New DevExpress.XtraGrid.GridControl()
        Me.GridViewSystem = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabReminders = New DevExpress.XtraTab.XtraTabPage()
        Me.GridReminders = New DevExpress.XtraGrid.GridControl()
        Me.GridViewReminders = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabDocuments = New DevExpress.XtraTab.XtraTabPage()
        Me.GridDocuments = New DevExpress.XtraGrid.GridControl()
        Me.GridViewDocuments = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabAccounting = New DevExpress.XtraTab.XtraTabPage()
        Me.GridAccounting = New DevExpress.XtraGrid.GridControl()
        Me.GridViewAccounting = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabDataQuality = New DevExpress.XtraTab.XtraTabPage()
        Me.GridDataQuality = New DevExpress.XtraGrid.GridControl()
        Me.GridViewDataQuality = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabInventory = New DevExpress.XtraTab.XtraTabPage()
        Me.GridInventory = New DevExpress.XtraGrid.GridControl()
        Me.GridViewInventory = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabWorkOrders = New DevExpress.XtraTab.XtraTabPage()
        Me.GridWorkOrders = New DevExpress.XtraGrid.GridControl()
        Me.GridViewWorkOrders = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabShiftsRooms = New DevExpress.XtraTab.XtraTabPage()
        Me.GridShiftsRooms = New DevExpress.XtraGrid.GridControl()
        Me.GridViewShiftsRooms = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TabRooms = New DevExpress.XtraTab.XtraTabPage()
        Me.GridRooms = New DevExpress.XtraGrid.GridControl()
        Me.GridViewRooms = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.StatusFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeverityFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AlertKindFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.TabSummary.SuspendLayout()
        CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabSystem.SuspendLayout()
        CType(Me.GridSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabReminders.SuspendLayout()
        CType(Me.GridReminders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewReminders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabDocuments.SuspendLayout()
        CType(Me.GridDocuments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewDocuments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabAccounting.SuspendLayout()
        CType(Me.GridAccounting, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewAccounting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabDataQuality.SuspendLayout()
        CType(Me.GridDataQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewDataQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabInventory.SuspendLayout()
        CType(Me.GridInventory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewInventory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabWorkOrders.SuspendLayout()
        CType(Me.GridWorkOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewWorkOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabShiftsRooms.SuspendLayout()
        CType(Me.GridShiftsRooms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewShiftsRooms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabRooms.SuspendLayout()
        CType(Me.GridRooms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewRooms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(1090, 58)
        Me.SidePanelTop.TabIndex = 0
        Me.SidePanelTop.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl1.Controls.Add(Me.StatusFilter)
        Me.GroupControl1.Controls.Add(Me.LabelControl8)
        Me.GroupControl1.Controls.Add(Me.SeverityFilter)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.AlertKindFilter)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.ToDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.FromDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(107, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(983, 58)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات البحث"
        '
        'StatusFilter
        '
        Me.StatusFilter.Location = New System.Drawing.Point(86, 18)
        Me.StatusFilter.Name = "StatusFilter"
        Me.StatusFilter.Properties.Appearance.Options.UseTextOptions = True
        Me.StatusFilter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StatusFilter.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusFilter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.StatusFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.StatusFilter.Size = New System.Drawing.Size(103, 22)
        Me.StatusFilter.TabIndex = 13
        Me.StatusFilter.TabStop = False
        Me.StatusFilter.ToolTip = "تخص تبويب تذكيرات المستندات فقط"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(196, 23)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl8.TabIndex = 12
        Me.LabelControl8.Text = "حالة التذكير :"
        '
        'SeverityFilter
        '
        Me.SeverityFilter.Location = New System.Drawing.Point(278, 18)
        Me.SeverityFilter.Name = "SeverityFilter"
        Me.SeverityFilter.Properties.Appearance.Options.UseTextOptions = True
        Me.SeverityFilter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SeverityFilter.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SeverityFilter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.SeverityFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SeverityFilter.Size = New System.Drawing.Size(103, 22)
        Me.SeverityFilter.TabIndex = 11
        Me.SeverityFilter.TabStop = False
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(388, 23)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(44, 13)
        Me.LabelControl4.TabIndex = 10
        Me.LabelControl4.Text = "الخطورة :"
        '
        'AlertKindFilter
        '
        Me.AlertKindFilter.Location = New System.Drawing.Point(448, 18)
        Me.AlertKindFilter.Name = "AlertKindFilter"
        Me.AlertKindFilter.Properties.Appearance.Options.UseTextOptions = True
        Me.AlertKindFilter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AlertKindFilter.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AlertKindFilter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.AlertKindFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.AlertKindFilter.Size = New System.Drawing.Size(114, 22)
        Me.AlertKindFilter.TabIndex = 9
        Me.AlertKindFilter.TabStop = False
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(570, 23)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl3.TabIndex = 8
        Me.LabelControl3.Text = "النوع :"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.Location = New System.Drawing.Point(623, 18)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.ToDate.Size = New System.Drawing.Size(112, 22)
        Me.ToDate.TabIndex = 5
        Me.ToDate.TabStop = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(741, 23)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl1.TabIndex = 4
        Me.LabelControl1.Text = "إلى تاريخ :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.Location = New System.Drawing.Point(805, 18)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.FromDate.Size = New System.Drawing.Size(112, 22)
        Me.FromDate.TabIndex = 3
        Me.FromDate.TabStop = False
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(926, 23)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 2
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnCompleteReview)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnClear)
        Me.PanelControl1.Controls.Add(Me.BtnRefresh)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 676)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1090, 45)
        Me.PanelControl1.TabIndex = 1
        '
        'BtnCompleteReview
        '
        Me.BtnCompleteReview.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnCompleteReview.Name = "BtnCompleteReview"
        Me.BtnCompleteReview.Size = New System.Drawing.Size(164, 41)
        Me.BtnCompleteReview.Text = "تمت مراجعة الطلب"
        Me.BtnCompleteReview.ToolTip = "إنجاز طلب مراجعة التصنيع المحدد للمستخدم الحالي فقط"
        Me.BtnCompleteReview.TabIndex = 5
        Me.BtnCompleteReview.Visible = False
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Options.UseTextOptions = True
        Me.BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(935, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 5
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة / تصدير"
        '
        'BtnClear
        '
        Me.BtnClear.Appearance.Options.UseTextOptions = True
        Me.BtnClear.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnClear.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnClear.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnClear.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClear.ImageOptions.SvgImage = CType(resources.GetObject("BtnClear.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClear.Location = New System.Drawing.Point(986, 2)
        Me.BtnClear.Name = "BtnClear"
        Me.BtnClear.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClear.Size = New System.Drawing.Size(51, 41)
        Me.BtnClear.TabIndex = 4
        Me.BtnClear.TabStop = False
        Me.BtnClear.ToolTip = "إعادة الفلاتر"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(1037, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 0
        Me.BtnRefresh.ToolTip = "تحديث البيانات"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 58)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.TabSummary
        Me.XtraTabControl1.Size = New System.Drawing.Size(1090, 618)
        Me.XtraTabControl1.TabIndex = 2
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabSummary, Me.TabSystem, Me.TabReminders, Me.TabDocuments, Me.TabAccounting, Me.TabDataQuality, Me.TabInventory, Me.TabWorkOrders, Me.TabShiftsRooms, Me.TabRooms})
        '
        'TabSummary
        '
        Me.TabSummary.Controls.Add(Me.GridSummary)
        Me.TabSummary.ImageOptions.SvgImage = LoadSvg(resources, "TabSummarySvg")
        Me.TabSummary.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabSummary.Name = "TabSummary"
        Me.TabSummary.Size = New System.Drawing.Size(1088, 594)
        Me.TabSummary.Text = "الحصيلة"
        '
        'GridSummary
        '
        Me.GridSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSummary.Location = New System.Drawing.Point(0, 0)
        Me.GridSummary.MainView = Me.GridViewSummary
        Me.GridSummary.Name = "GridSummary"
        Me.GridSummary.Size = New System.Drawing.Size(1088, 594)
        Me.GridSummary.TabIndex = 0
        Me.GridSummary.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewSummary})
        '
        'GridViewSummary
        '
        Me.GridViewSummary.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewSummary.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSummary.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSummary.GridControl = Me.GridSummary
        Me.GridViewSummary.Name = "GridViewSummary"
        Me.GridViewSummary.OptionsBehavior.Editable = False
        Me.GridViewSummary.OptionsBehavior.ReadOnly = True
        Me.GridViewSummary.OptionsFind.AlwaysVisible = True
        Me.GridViewSummary.OptionsPrint.PrintDetails = True
        Me.GridViewSummary.OptionsPrint.PrintFilterInfo = True
        Me.GridViewSummary.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewSummary.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewSummary.OptionsView.ColumnAutoWidth = True
        Me.GridViewSummary.OptionsView.RowAutoHeight = True
        Me.GridViewSummary.OptionsView.ShowAutoFilterRow = True
        Me.GridViewSummary.OptionsView.ShowGroupPanel = False
        '
        'TabSystem
        '
        Me.TabSystem.Controls.Add(Me.GridSystem)
        Me.TabSystem.ImageOptions.SvgImage = LoadSvg(resources, "TabNotificationsSvg")
        Me.TabSystem.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabSystem.Name = "TabSystem"
        Me.TabSystem.Size = New System.Drawing.Size(1182, 594)
        Me.TabSystem.Text = "إشعارات النظام"
        '
        'GridSystem
        '
        Me.GridSystem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSystem.Location = New System.Drawing.Point(0, 0)
        Me.GridSystem.MainView = Me.GridViewSystem
        Me.GridSystem.Name = "GridSystem"
        Me.GridSystem.Size = New System.Drawing.Size(1182, 594)
        Me.GridSystem.TabIndex = 0
        Me.GridSystem.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewSystem})
        '
        'GridViewSystem
        '
        Me.GridViewSystem.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewSystem.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSystem.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSystem.GridControl = Me.GridSystem
        Me.GridViewSystem.Name = "GridViewSystem"
        Me.GridViewSystem.OptionsBehavior.Editable = False
        Me.GridViewSystem.OptionsBehavior.ReadOnly = True
        Me.GridViewSystem.OptionsFind.AlwaysVisible = True
        Me.GridViewSystem.OptionsPrint.PrintDetails = True
        Me.GridViewSystem.OptionsPrint.PrintFilterInfo = True
        Me.GridViewSystem.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewSystem.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewSystem.OptionsView.ColumnAutoWidth = True
        Me.GridViewSystem.OptionsView.RowAutoHeight = True
        Me.GridViewSystem.OptionsView.ShowAutoFilterRow = True
        Me.GridViewSystem.OptionsView.ShowGroupPanel = False
        '
        'TabReminders
        '
        Me.TabReminders.Controls.Add(Me.GridReminders)
        Me.TabReminders.ImageOptions.SvgImage = LoadSvg(resources, "TabRemindersSvg")
        Me.TabReminders.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabReminders.Name = "TabReminders"
        Me.TabReminders.Size = New System.Drawing.Size(1182, 594)
        Me.TabReminders.Text = "تذكيرات المستندات"
        '
        'GridReminders
        '
        Me.GridReminders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridReminders.Location = New System.Drawing.Point(0, 0)
        Me.GridReminders.MainView = Me.GridViewReminders
        Me.GridReminders.Name = "GridReminders"
        Me.GridReminders.Size = New System.Drawing.Size(1182, 594)
        Me.GridReminders.TabIndex = 0
        Me.GridReminders.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewReminders})
        '
        'GridViewReminders
        '
        Me.GridViewReminders.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewReminders.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewReminders.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewReminders.GridControl = Me.GridReminders
        Me.GridViewReminders.Name = "GridViewReminders"
        Me.GridViewReminders.OptionsBehavior.Editable = False
        Me.GridViewReminders.OptionsBehavior.ReadOnly = True
        Me.GridViewReminders.OptionsFind.AlwaysVisible = True
        Me.GridViewReminders.OptionsPrint.PrintDetails = True
        Me.GridViewReminders.OptionsPrint.PrintFilterInfo = True
        Me.GridViewReminders.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewReminders.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewReminders.OptionsView.ColumnAutoWidth = True
        Me.GridViewReminders.OptionsView.RowAutoHeight = True
        Me.GridViewReminders.OptionsView.ShowAutoFilterRow = True
        Me.GridViewReminders.OptionsView.ShowGroupPanel = False
        '
        'TabDocuments
        '
        Me.TabDocuments.Controls.Add(Me.GridDocuments)
        Me.TabDocuments.ImageOptions.SvgImage = LoadSvg(resources, "TabReceivablesSvg")
        Me.TabDocuments.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabDocuments.Name = "TabDocuments"
        Me.TabDocuments.Size = New System.Drawing.Size(1182, 594)
        Me.TabDocuments.Text = "التحصيل والديون"
        '
        'GridDocuments
        '
        Me.GridDocuments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDocuments.Location = New System.Drawing.Point(0, 0)
        Me.GridDocuments.MainView = Me.GridViewDocuments
        Me.GridDocuments.Name = "GridDocuments"
        Me.GridDocuments.Size = New System.Drawing.Size(1182, 594)
        Me.GridDocuments.TabIndex = 0
        Me.GridDocuments.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewDocuments})
        '
        'GridViewDocuments
        '
        Me.GridViewDocuments.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewDocuments.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDocuments.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDocuments.GridControl = Me.GridDocuments
        Me.GridViewDocuments.Name = "GridViewDocuments"
        Me.GridViewDocuments.OptionsBehavior.Editable = False
        Me.GridViewDocuments.OptionsBehavior.ReadOnly = True
        Me.GridViewDocuments.OptionsFind.AlwaysVisible = True
        Me.GridViewDocuments.OptionsPrint.PrintDetails = True
        Me.GridViewDocuments.OptionsPrint.PrintFilterInfo = True
        Me.GridViewDocuments.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewDocuments.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewDocuments.OptionsView.ColumnAutoWidth = True
        Me.GridViewDocuments.OptionsView.RowAutoHeight = True
        Me.GridViewDocuments.OptionsView.ShowAutoFilterRow = True
        Me.GridViewDocuments.OptionsView.ShowGroupPanel = False
        '
        'TabAccounting
        '
        Me.TabAccounting.Controls.Add(Me.GridAccounting)
        Me.TabAccounting.ImageOptions.SvgImage = LoadSvg(resources, "TabPayablesSvg")
        Me.TabAccounting.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabAccounting.Name = "TabAccounting"
        Me.TabAccounting.Size = New System.Drawing.Size(1182, 594)
        Me.TabAccounting.Text = "التزامات الموردين"
        '
        'GridAccounting
        '
        Me.GridAccounting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridAccounting.Location = New System.Drawing.Point(0, 0)
        Me.GridAccounting.MainView = Me.GridViewAccounting
        Me.GridAccounting.Name = "GridAccounting"
        Me.GridAccounting.Size = New System.Drawing.Size(1182, 594)
        Me.GridAccounting.TabIndex = 0
        Me.GridAccounting.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewAccounting})
        '
        'GridViewAccounting
        '
        Me.GridViewAccounting.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewAccounting.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewAccounting.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewAccounting.GridControl = Me.GridAccounting
        Me.GridViewAccounting.Name = "GridViewAccounting"
        Me.GridViewAccounting.OptionsBehavior.Editable = False
        Me.GridViewAccounting.OptionsBehavior.ReadOnly = True
        Me.GridViewAccounting.OptionsFind.AlwaysVisible = True
        Me.GridViewAccounting.OptionsPrint.PrintDetails = True
        Me.GridViewAccounting.OptionsPrint.PrintFilterInfo = True
        Me.GridViewAccounting.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewAccounting.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewAccounting.OptionsView.ColumnAutoWidth = True
        Me.GridViewAccounting.OptionsView.RowAutoHeight = True
        Me.GridViewAccounting.OptionsView.ShowAutoFilterRow = True
        Me.GridViewAccounting.OptionsView.ShowGroupPanel = False
        '
        'TabDataQuality
        '
        Me.TabDataQuality.Controls.Add(Me.GridDataQuality)
        Me.TabDataQuality.ImageOptions.SvgImage = LoadSvg(resources, "TabDataQualitySvg")
        Me.TabDataQuality.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabDataQuality.Name = "TabDataQuality"
        Me.TabDataQuality.Size = New System.Drawing.Size(1182, 594)
        Me.TabDataQuality.Text = "نواقص بيانات مالية"
        '
        'GridDataQuality
        '
        Me.GridDataQuality.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDataQuality.Location = New System.Drawing.Point(0, 0)
        Me.GridDataQuality.MainView = Me.GridViewDataQuality
        Me.GridDataQuality.Name = "GridDataQuality"
        Me.GridDataQuality.Size = New System.Drawing.Size(1182, 594)
        Me.GridDataQuality.TabIndex = 0
        Me.GridDataQuality.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewDataQuality})
        '
        'GridViewDataQuality
        '
        Me.GridViewDataQuality.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewDataQuality.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDataQuality.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDataQuality.GridControl = Me.GridDataQuality
        Me.GridViewDataQuality.Name = "GridViewDataQuality"
        Me.GridViewDataQuality.OptionsBehavior.Editable = False
        Me.GridViewDataQuality.OptionsBehavior.ReadOnly = True
        Me.GridViewDataQuality.OptionsFind.AlwaysVisible = True
        Me.GridViewDataQuality.OptionsPrint.PrintDetails = True
        Me.GridViewDataQuality.OptionsPrint.PrintFilterInfo = True
        Me.GridViewDataQuality.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewDataQuality.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewDataQuality.OptionsView.ColumnAutoWidth = True
        Me.GridViewDataQuality.OptionsView.RowAutoHeight = True
        Me.GridViewDataQuality.OptionsView.ShowAutoFilterRow = True
        Me.GridViewDataQuality.OptionsView.ShowGroupPanel = False
        '
        'TabInventory
        '
        Me.TabInventory.Controls.Add(Me.GridInventory)
        Me.TabInventory.ImageOptions.SvgImage = LoadSvg(resources, "TabInventorySvg")
        Me.TabInventory.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabInventory.Name = "TabInventory"
        Me.TabInventory.Size = New System.Drawing.Size(1182, 594)
        Me.TabInventory.Text = "المخزون والصلاحية"
        '
        'GridInventory
        '
        Me.GridInventory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridInventory.Location = New System.Drawing.Point(0, 0)
        Me.GridInventory.MainView = Me.GridViewInventory
        Me.GridInventory.Name = "GridInventory"
        Me.GridInventory.Size = New System.Drawing.Size(1182, 594)
        Me.GridInventory.TabIndex = 0
        Me.GridInventory.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewInventory})
        '
        'GridViewInventory
        '
        Me.GridViewInventory.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewInventory.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewInventory.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewInventory.GridControl = Me.GridInventory
        Me.GridViewInventory.Name = "GridViewInventory"
        Me.GridViewInventory.OptionsBehavior.Editable = False
        Me.GridViewInventory.OptionsBehavior.ReadOnly = True
        Me.GridViewInventory.OptionsFind.AlwaysVisible = True
        Me.GridViewInventory.OptionsPrint.PrintDetails = True
        Me.GridViewInventory.OptionsPrint.PrintFilterInfo = True
        Me.GridViewInventory.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewInventory.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewInventory.OptionsView.ColumnAutoWidth = True
        Me.GridViewInventory.OptionsView.RowAutoHeight = True
        Me.GridViewInventory.OptionsView.ShowAutoFilterRow = True
        Me.GridViewInventory.OptionsView.ShowGroupPanel = False
        '
        'TabWorkOrders
        '
        Me.TabWorkOrders.Controls.Add(Me.GridWorkOrders)
        Me.TabWorkOrders.ImageOptions.SvgImage = LoadSvg(resources, "TabWorkOrderSvg")
        Me.TabWorkOrders.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabWorkOrders.Name = "TabWorkOrders"
        Me.TabWorkOrders.Size = New System.Drawing.Size(1182, 594)
        Me.TabWorkOrders.Text = "أوامر العمل والإنتاج"
        '
        'GridWorkOrders
        '
        Me.GridWorkOrders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridWorkOrders.Location = New System.Drawing.Point(0, 0)
        Me.GridWorkOrders.MainView = Me.GridViewWorkOrders
        Me.GridWorkOrders.Name = "GridWorkOrders"
        Me.GridWorkOrders.Size = New System.Drawing.Size(1182, 594)
        Me.GridWorkOrders.TabIndex = 0
        Me.GridWorkOrders.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewWorkOrders})
        '
        'GridViewWorkOrders
        '
        Me.GridViewWorkOrders.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewWorkOrders.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewWorkOrders.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewWorkOrders.GridControl = Me.GridWorkOrders
        Me.GridViewWorkOrders.Name = "GridViewWorkOrders"
        Me.GridViewWorkOrders.OptionsBehavior.Editable = False
        Me.GridViewWorkOrders.OptionsBehavior.ReadOnly = True
        Me.GridViewWorkOrders.OptionsFind.AlwaysVisible = True
        Me.GridViewWorkOrders.OptionsPrint.PrintDetails = True
        Me.GridViewWorkOrders.OptionsPrint.PrintFilterInfo = True
        Me.GridViewWorkOrders.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewWorkOrders.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewWorkOrders.OptionsView.ColumnAutoWidth = True
        Me.GridViewWorkOrders.OptionsView.RowAutoHeight = True
        Me.GridViewWorkOrders.OptionsView.ShowAutoFilterRow = True
        Me.GridViewWorkOrders.OptionsView.ShowGroupPanel = False
        '
        'TabShiftsRooms
        '
        Me.TabShiftsRooms.Controls.Add(Me.GridShiftsRooms)
        Me.TabShiftsRooms.ImageOptions.SvgImage = LoadSvg(resources, "TabShiftsSvg")
        Me.TabShiftsRooms.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabShiftsRooms.Name = "TabShiftsRooms"
        Me.TabShiftsRooms.Size = New System.Drawing.Size(1182, 594)
        Me.TabShiftsRooms.Text = "الورديات"
        '
        'GridShiftsRooms
        '
        Me.GridShiftsRooms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridShiftsRooms.Location = New System.Drawing.Point(0, 0)
        Me.GridShiftsRooms.MainView = Me.GridViewShiftsRooms
        Me.GridShiftsRooms.Name = "GridShiftsRooms"
        Me.GridShiftsRooms.Size = New System.Drawing.Size(1182, 594)
        Me.GridShiftsRooms.TabIndex = 0
        Me.GridShiftsRooms.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewShiftsRooms})
        '
        'GridViewShiftsRooms
        '
        Me.GridViewShiftsRooms.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewShiftsRooms.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewShiftsRooms.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewShiftsRooms.GridControl = Me.GridShiftsRooms
        Me.GridViewShiftsRooms.Name = "GridViewShiftsRooms"
        Me.GridViewShiftsRooms.OptionsBehavior.Editable = False
        Me.GridViewShiftsRooms.OptionsBehavior.ReadOnly = True
        Me.GridViewShiftsRooms.OptionsFind.AlwaysVisible = True
        Me.GridViewShiftsRooms.OptionsPrint.PrintDetails = True
        Me.GridViewShiftsRooms.OptionsPrint.PrintFilterInfo = True
        Me.GridViewShiftsRooms.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewShiftsRooms.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewShiftsRooms.OptionsView.ColumnAutoWidth = True
        Me.GridViewShiftsRooms.OptionsView.RowAutoHeight = True
        Me.GridViewShiftsRooms.OptionsView.ShowAutoFilterRow = True
        Me.GridViewShiftsRooms.OptionsView.ShowGroupPanel = False
        '
        'TabRooms
        '
        Me.TabRooms.Controls.Add(Me.GridRooms)
        Me.TabRooms.ImageOptions.SvgImage = LoadSvg(resources, "TabRoomsSvg")
        Me.TabRooms.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.TabRooms.Name = "TabRooms"
        Me.TabRooms.Size = New System.Drawing.Size(1182, 594)
        Me.TabRooms.Text = "الغرف"
        '
        'GridRooms
        '
        Me.GridRooms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridRooms.Location = New System.Drawing.Point(0, 0)
        Me.GridRooms.MainView = Me.GridViewRooms
        Me.GridRooms.Name = "GridRooms"
        Me.GridRooms.Size = New System.Drawing.Size(1182, 594)
        Me.GridRooms.TabIndex = 0
        Me.GridRooms.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewRooms})
        '
        'GridViewRooms
        '
        Me.GridViewRooms.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.Preview.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridViewRooms.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewRooms.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewRooms.GridControl = Me.GridRooms
        Me.GridViewRooms.Name = "GridViewRooms"
        Me.GridViewRooms.OptionsBehavior.Editable = False
        Me.GridViewRooms.OptionsBehavior.ReadOnly = True
        Me.GridViewRooms.OptionsFind.AlwaysVisible = True
        Me.GridViewRooms.OptionsPrint.PrintDetails = True
        Me.GridViewRooms.OptionsPrint.PrintFilterInfo = True
        Me.GridViewRooms.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewRooms.OptionsView.BestFitMaxRowCount = 300
        Me.GridViewRooms.OptionsView.ColumnAutoWidth = True
        Me.GridViewRooms.OptionsView.RowAutoHeight = True
        Me.GridViewRooms.OptionsView.ShowAutoFilterRow = True
        Me.GridViewRooms.OptionsView.ShowGroupPanel = False
        '
        'FrmSystemAlertsCenter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1090, 721)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmSystemAlertsCenter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "مركز إشعارات وتنبيهات سيلا"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.StatusFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeverityFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AlertKindFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.TabSummary.ResumeLayout(False)
        CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabSystem.ResumeLayout(False)
        CType(Me.GridSystem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewSystem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabReminders.ResumeLayout(False)
        CType(Me.GridReminders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewReminders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabDocuments.ResumeLayout(False)
        CType(Me.GridDocuments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewDocuments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabAccounting.ResumeLayout(False)
        CType(Me.GridAccounting, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewAccounting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabDataQuality.ResumeLayout(False)
        CType(Me.GridDataQuality, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewDataQuality, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabInventory.ResumeLayout(False)
        CType(Me.GridInventory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewInventory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabWorkOrders.ResumeLayout(False)
        CType(Me.GridWorkOrders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewWorkOrders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabShiftsRooms.ResumeLayout(False)
        CType(Me.GridShiftsRooms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewShiftsRooms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabRooms.ResumeLayout(False)
        CType(Me.GridRooms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewRooms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
