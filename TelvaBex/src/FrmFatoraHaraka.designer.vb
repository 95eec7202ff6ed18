Partial Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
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
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportSectionState = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionContext = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportSectionPayment = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutStoreName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutDocumentTypeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutSheetName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFatoraType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFatoraSaarchType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromDateSada = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDateSada = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeName_Mandob = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutShippingComName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutGarmetraAmalName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutEstehqaqDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutEstehqaqSearch = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChWaitFatoraOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChHajezFatoraOnly = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutShowDeleted = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.EstehqaqSearch = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDateSada = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDateSada = New DevExpress.XtraEditors.DateEdit()
        Me.EstehqaqDate = New DevExpress.XtraEditors.DateEdit()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ShowDeleted = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ChHajezFatoraOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ShippingComID = New DevExpress.XtraEditors.TextEdit()
        Me.ChWaitFatoraOnly = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ShippingComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_Mandob = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Mandob = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl31 = New DevExpress.XtraEditors.LabelControl()
        Me.EstehqaqDay = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl30 = New DevExpress.XtraEditors.LabelControl()
        Me.SheetID = New DevExpress.XtraEditors.TextEdit()
        Me.SheetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl26 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.DocumentTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FatoraSaarchType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.ReportStatisticsHost = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.LblLastManufactured = New DevExpress.XtraEditors.LabelControl()
        Me.colSilaMfgStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlkhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMandobQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraRebah = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSadadType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraDetailsNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEstehqaqDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDateSadad = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProjectName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBranchName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlmadfo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlbaqy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDateTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDaysOverdue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_Mandob = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingComName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingCustomerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingCustomerMobile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingAdress = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingItemDetails = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingRajaa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.MobileNo = New System.Windows.Forms.Label()
        Me.TreeMelsavel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.TotalFatoraRebah = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalAlsafy = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalAlkhasm = New DevExpress.XtraEditors.TextEdit()
        Me.TotalTotal = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.EstehqaqSearch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDateSada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDateSada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EstehqaqDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EstehqaqDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowDeleted.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHajezFatoraOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShippingComID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChWaitFatoraOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShippingComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EstehqaqDay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraSaarchType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        Me.SidePanel1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.TotalFatoraRebah.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalAlsafy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalAlkhasm.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalTotal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.LabelControl18)
        Me.GroupControl1.Controls.Add(Me.LabelControl19)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl1.Controls.Add(Me.LabelControl37)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl1.Controls.Add(Me.ShippingComID)
        Me.GroupControl1.Controls.Add(Me.LabelControl12)
        Me.GroupControl1.Controls.Add(Me.TreeID_Mandob)
        Me.GroupControl1.Controls.Add(Me.LabelControl31)
        Me.GroupControl1.Controls.Add(Me.EstehqaqDay)
        Me.GroupControl1.Controls.Add(Me.LabelControl30)
        Me.GroupControl1.Controls.Add(Me.SheetID)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.ProjectID)
        Me.GroupControl1.Controls.Add(Me.BranchID)
        Me.GroupControl1.Controls.Add(Me.LabelControl27)
        Me.GroupControl1.Controls.Add(Me.LabelControl26)
        Me.GroupControl1.Controls.Add(Me.StoreID)
        Me.GroupControl1.Controls.Add(Me.LabelControl16)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.TreeID)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.LabelControl6)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(936, 200)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الفاتورة"
        '
        'EstehqaqSearch
        '
        Me.EstehqaqSearch.EnterMoveNextControl = True
        Me.EstehqaqSearch.Location = New System.Drawing.Point(679, 136)
        Me.EstehqaqSearch.Name = "EstehqaqSearch"
        Me.EstehqaqSearch.Properties.AutoWidth = True
        Me.EstehqaqSearch.Properties.Caption = ""
        Me.EstehqaqSearch.Size = New System.Drawing.Size(20, 20)
        Me.EstehqaqSearch.TabIndex = 183
        Me.EstehqaqSearch.ToolTip = "البحث بتاريخ الإستحقاق"
        '
        'LabelControl18
        '
        Me.LabelControl18.Location = New System.Drawing.Point(272, 140)
        Me.LabelControl18.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(79, 13)
        Me.LabelControl18.TabIndex = 179
        Me.LabelControl18.Text = "تاريخ السداد من :"
        '
        'FromDateSada
        '
        Me.FromDateSada.EditValue = Nothing
        Me.FromDateSada.EnterMoveNextControl = True
        Me.FromDateSada.Location = New System.Drawing.Point(158, 135)
        Me.FromDateSada.Name = "FromDateSada"
        Me.FromDateSada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDateSada.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDateSada.Size = New System.Drawing.Size(108, 22)
        Me.FromDateSada.TabIndex = 180
        Me.FromDateSada.TabStop = False
        '
        'LabelControl19
        '
        Me.LabelControl19.Location = New System.Drawing.Point(129, 140)
        Me.LabelControl19.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(22, 13)
        Me.LabelControl19.TabIndex = 181
        Me.LabelControl19.Text = "إلى :"
        '
        'ToDateSada
        '
        Me.ToDateSada.EditValue = Nothing
        Me.ToDateSada.EnterMoveNextControl = True
        Me.ToDateSada.Location = New System.Drawing.Point(12, 135)
        Me.ToDateSada.Name = "ToDateSada"
        Me.ToDateSada.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDateSada.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDateSada.Size = New System.Drawing.Size(111, 22)
        Me.ToDateSada.TabIndex = 182
        Me.ToDateSada.TabStop = False
        '
        'EstehqaqDate
        '
        Me.EstehqaqDate.EditValue = Nothing
        Me.EstehqaqDate.Location = New System.Drawing.Point(705, 135)
        Me.EstehqaqDate.Name = "EstehqaqDate"
        Me.EstehqaqDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EstehqaqDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EstehqaqDate.Size = New System.Drawing.Size(134, 22)
        Me.EstehqaqDate.TabIndex = 25
        Me.EstehqaqDate.TabStop = False
        Me.EstehqaqDate.Tag = "تاريخ الإستحقاق"
        '
        'GarmetraAmalState
        '
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(827, 167)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalState.TabIndex = 178
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(847, 171)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl37.TabIndex = 175
        Me.LabelControl37.Text = "أمــر الـعمـــل :"
        '
        'GarmetraAmalID
        '
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(815, 167)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalID.TabIndex = 176
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        '
        'GarmetraAmalName
        '
        Me.GarmetraAmalName.EnterMoveNextControl = True
        Me.GarmetraAmalName.Location = New System.Drawing.Point(419, 167)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(420, 22)
        Me.GarmetraAmalName.TabIndex = 177
        Me.GarmetraAmalName.Tag = ""
        '
        'ShowDeleted
        '
        Me.ShowDeleted.Location = New System.Drawing.Point(12, 166)
        Me.ShowDeleted.Name = "ShowDeleted"
        Me.ShowDeleted.Properties.AutoWidth = True
        Me.ShowDeleted.Properties.OffText = "الحركة المحذوفة"
        Me.ShowDeleted.Properties.OnText = "الحركة المحذوفة"
        Me.ShowDeleted.Size = New System.Drawing.Size(132, 24)
        Me.ShowDeleted.TabIndex = 174
        Me.ShowDeleted.TabStop = False
        '
        'ChHajezFatoraOnly
        '
        Me.ChHajezFatoraOnly.Location = New System.Drawing.Point(146, 166)
        Me.ChHajezFatoraOnly.Name = "ChHajezFatoraOnly"
        Me.ChHajezFatoraOnly.Properties.AutoWidth = True
        Me.ChHajezFatoraOnly.Properties.OffText = "الفواتير المحجوزة"
        Me.ChHajezFatoraOnly.Properties.OnText = "الفواتير المحجوزة"
        Me.ChHajezFatoraOnly.Size = New System.Drawing.Size(136, 24)
        Me.ChHajezFatoraOnly.TabIndex = 28
        Me.ChHajezFatoraOnly.TabStop = False
        '
        'ShippingComID
        '
        Me.ShippingComID.EnterMoveNextControl = True
        Me.ShippingComID.Location = New System.Drawing.Point(254, 102)
        Me.ShippingComID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShippingComID.Name = "ShippingComID"
        Me.ShippingComID.Properties.ReadOnly = True
        Me.ShippingComID.Size = New System.Drawing.Size(12, 22)
        Me.ShippingComID.TabIndex = 22
        Me.ShippingComID.TabStop = False
        Me.ShippingComID.ToolTip = "رقم العملية"
        Me.ShippingComID.Visible = False
        '
        'ChWaitFatoraOnly
        '
        Me.ChWaitFatoraOnly.Location = New System.Drawing.Point(283, 166)
        Me.ChWaitFatoraOnly.Name = "ChWaitFatoraOnly"
        Me.ChWaitFatoraOnly.Properties.AutoWidth = True
        Me.ChWaitFatoraOnly.Properties.OffText = "الفواتير المعلقة"
        Me.ChWaitFatoraOnly.Properties.OnText = "الفواتير المعلقة"
        Me.ChWaitFatoraOnly.Size = New System.Drawing.Size(130, 24)
        Me.ChWaitFatoraOnly.TabIndex = 27
        Me.ChWaitFatoraOnly.TabStop = False
        '
        'ShippingComName
        '
        Me.ShippingComName.Location = New System.Drawing.Point(12, 102)
        Me.ShippingComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ShippingComName.Name = "ShippingComName"
        Me.ShippingComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ShippingComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShippingComName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShippingComName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.ShippingComName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ShippingComName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShippingComName.Size = New System.Drawing.Size(254, 22)
        Me.ShippingComName.TabIndex = 23
        Me.ShippingComName.TabStop = False
        Me.ShippingComName.Tag = "*"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(272, 107)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl12.TabIndex = 21
        Me.LabelControl12.Text = "التوصيـل :"
        '
        'TreeID_Mandob
        '
        Me.TreeID_Mandob.EnterMoveNextControl = True
        Me.TreeID_Mandob.Location = New System.Drawing.Point(593, 135)
        Me.TreeID_Mandob.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Mandob.Name = "TreeID_Mandob"
        Me.TreeID_Mandob.Properties.ReadOnly = True
        Me.TreeID_Mandob.Size = New System.Drawing.Size(12, 22)
        Me.TreeID_Mandob.TabIndex = 30
        Me.TreeID_Mandob.TabStop = False
        Me.TreeID_Mandob.ToolTip = "رقم العملية"
        Me.TreeID_Mandob.Visible = False
        '
        'TreeName_Mandob
        '
        Me.TreeName_Mandob.Location = New System.Drawing.Point(419, 135)
        Me.TreeName_Mandob.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Mandob.Name = "TreeName_Mandob"
        Me.TreeName_Mandob.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Mandob.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Mandob.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.TreeName_Mandob.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName_Mandob.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Mandob.Size = New System.Drawing.Size(186, 22)
        Me.TreeName_Mandob.TabIndex = 31
        Me.TreeName_Mandob.TabStop = False
        Me.TreeName_Mandob.Tag = "*"
        '
        'LabelControl31
        '
        Me.LabelControl31.Location = New System.Drawing.Point(610, 140)
        Me.LabelControl31.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl31.Name = "LabelControl31"
        Me.LabelControl31.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl31.TabIndex = 29
        Me.LabelControl31.Text = "المندوب :"
        '
        'EstehqaqDay
        '
        Me.EstehqaqDay.Location = New System.Drawing.Point(705, 135)
        Me.EstehqaqDay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EstehqaqDay.Name = "EstehqaqDay"
        Me.EstehqaqDay.Properties.Appearance.Options.UseTextOptions = True
        Me.EstehqaqDay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EstehqaqDay.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EstehqaqDay.Properties.ReadOnly = True
        Me.EstehqaqDay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.EstehqaqDay.Size = New System.Drawing.Size(39, 22)
        Me.EstehqaqDay.TabIndex = 26
        Me.EstehqaqDay.TabStop = False
        Me.EstehqaqDay.Tag = "عدد أيـام الإستحقاق"
        Me.EstehqaqDay.Visible = False
        '
        'LabelControl30
        '
        Me.LabelControl30.Location = New System.Drawing.Point(847, 140)
        Me.LabelControl30.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl30.Name = "LabelControl30"
        Me.LabelControl30.Size = New System.Drawing.Size(78, 13)
        Me.LabelControl30.TabIndex = 24
        Me.LabelControl30.Text = "تاريخ الإستحقاق :"
        '
        'SheetID
        '
        Me.SheetID.Location = New System.Drawing.Point(461, 33)
        Me.SheetID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SheetID.Name = "SheetID"
        Me.SheetID.Properties.ReadOnly = True
        Me.SheetID.Size = New System.Drawing.Size(12, 22)
        Me.SheetID.TabIndex = 4
        Me.SheetID.TabStop = False
        Me.SheetID.Tag = "CLEAR"
        Me.SheetID.Visible = False
        '
        'SheetName
        '
        Me.SheetName.EditValue = ""
        Me.SheetName.Location = New System.Drawing.Point(339, 33)
        Me.SheetName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SheetName.Name = "SheetName"
        Me.SheetName.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SheetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SheetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.SheetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SheetName.Size = New System.Drawing.Size(134, 22)
        Me.SheetName.TabIndex = 5
        Me.SheetName.TabStop = False
        Me.SheetName.Tag = ""
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(827, 102)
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
        Me.ProjectID.Location = New System.Drawing.Point(827, 102)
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
        Me.TreeCostID.Location = New System.Drawing.Point(827, 102)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 17
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(681, 102)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(158, 22)
        Me.TreeCostName.TabIndex = 18
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.Tag = "*"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(847, 106)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 16
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'LabelControl26
        '
        Me.LabelControl26.Location = New System.Drawing.Point(611, 107)
        Me.LabelControl26.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl26.Name = "LabelControl26"
        Me.LabelControl26.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl26.TabIndex = 19
        Me.LabelControl26.Text = "حالة الفاتورة :"
        '
        'FatoraType
        '
        Me.FatoraType.EditValue = "الكــل"
        Me.FatoraType.Location = New System.Drawing.Point(339, 102)
        Me.FatoraType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraType.Name = "FatoraType"
        Me.FatoraType.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FatoraType.Properties.Items.AddRange(New Object() {"الكــل", "خالص", "غير خالص", "فاتورة حجز"})
        Me.FatoraType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FatoraType.Size = New System.Drawing.Size(266, 22)
        Me.FatoraType.TabIndex = 20
        Me.FatoraType.TabStop = False
        Me.FatoraType.Tag = "index"
        '
        'StoreID
        '
        Me.StoreID.Location = New System.Drawing.Point(254, 69)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(12, 22)
        Me.StoreID.TabIndex = 14
        Me.StoreID.TabStop = False
        Me.StoreID.Tag = "CLEAR"
        Me.StoreID.Visible = False
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(272, 74)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl16.TabIndex = 13
        Me.LabelControl16.Text = "المخزن :"
        '
        'StoreName
        '
        Me.StoreName.EnterMoveNextControl = True
        Me.StoreName.Location = New System.Drawing.Point(12, 69)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.StoreName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.Size = New System.Drawing.Size(254, 22)
        Me.StoreName.TabIndex = 15
        Me.StoreName.Tag = "CLEAR"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.Location = New System.Drawing.Point(169, 33)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(97, 22)
        Me.FromDate.TabIndex = 7
        Me.FromDate.TabStop = False
        '
        'DocumentTypeName
        '
        Me.DocumentTypeName.EditValue = "فاتورة مبيعات"
        Me.DocumentTypeName.Location = New System.Drawing.Point(475, 33)
        Me.DocumentTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocumentTypeName.Name = "DocumentTypeName"
        Me.DocumentTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentTypeName.Properties.Items.AddRange(New Object() {"فاتورة مبيعات", "فاتورة مشتريات", "فاتورة مردودات مبيعات", "فاتورة مردودات مشتريات", "عرض سعر", "طلب شراء", "مذكرة مخزون", "مخزون أول المدة", "فاتورة تصنيع"})
        Me.DocumentTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DocumentTypeName.Size = New System.Drawing.Size(120, 22)
        Me.DocumentTypeName.TabIndex = 3
        Me.DocumentTypeName.TabStop = False
        Me.DocumentTypeName.Tag = "index"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(272, 38)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 6
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.Location = New System.Drawing.Point(12, 33)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(97, 22)
        Me.ToDate.TabIndex = 9
        Me.ToDate.TabStop = False
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(600, 38)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "نوع الفاتورة :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(115, 38)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl1.TabIndex = 8
        Me.LabelControl1.Text = "إلى تاريخ :"
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(827, 69)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(12, 22)
        Me.TreeID.TabIndex = 11
        Me.TreeID.TabStop = False
        Me.TreeID.ToolTip = "رقم العملية"
        Me.TreeID.Visible = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(847, 73)
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
        Me.InitializeComponentPart5()
    End Sub

End Class
