Partial Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        GridControl1 = New DevExpress.XtraGrid.GridControl()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        FatoraDetailsLevel = New DevExpress.XtraGrid.GridLevelNode()
        FatoraDetailsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        colDetailItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailQuantity = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailNote = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailLength = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailWidth = New DevExpress.XtraGrid.Columns.GridColumn()
        colDetailCount = New DevExpress.XtraGrid.Columns.GridColumn()
        colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        colFormType_Number = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentID = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        colCurrSarf = New DevExpress.XtraGrid.Columns.GridColumn()
        colEnterNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colVisitFatra = New DevExpress.XtraGrid.Columns.GridColumn()
        colPayMethodName = New DevExpress.XtraGrid.Columns.GridColumn()
        colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        colComName = New DevExpress.XtraGrid.Columns.GridColumn()
        colPayMethod = New DevExpress.XtraGrid.Columns.GridColumn()
        colChPrivate = New DevExpress.XtraGrid.Columns.GridColumn()
        colChCompany = New DevExpress.XtraGrid.Columns.GridColumn()
        colma = New DevExpress.XtraGrid.Columns.GridColumn()
        colda = New DevExpress.XtraGrid.Columns.GridColumn()
        colMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        ColNote = New DevExpress.XtraGrid.Columns.GridColumn()
        colFatoraDetailsNote = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        colSetPoint = New DevExpress.XtraGrid.Columns.GridColumn()
        colSetPointNote = New DevExpress.XtraGrid.Columns.GridColumn()
        BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        GroupHospitalFilters = New DevExpress.XtraEditors.GroupControl()
        GroupHospitalPayType = New DevExpress.XtraEditors.GroupControl()
        ChNaqdy = New DevExpress.XtraEditors.CheckEdit()
        ChAllCompany = New DevExpress.XtraEditors.CheckEdit()
        ChCard = New DevExpress.XtraEditors.CheckEdit()
        ChAjel = New DevExpress.XtraEditors.CheckEdit()
        GroupHospitalSickType = New DevExpress.XtraEditors.GroupControl()
        ChPrivate = New DevExpress.XtraEditors.CheckEdit()
        ChCompany = New DevExpress.XtraEditors.CheckEdit()
        CmbVisitFatra = New DevExpress.XtraEditors.ComboBoxEdit()
        CmbPayMethod = New DevExpress.XtraEditors.ComboBoxEdit()
        ToEnterNo = New DevExpress.XtraEditors.TextEdit()
        FromEnterNo = New DevExpress.XtraEditors.TextEdit()
        LabelHospitalVisitFatra = New DevExpress.XtraEditors.LabelControl()
        LabelHospitalPayMethod = New DevExpress.XtraEditors.LabelControl()
        LabelHospitalPayType = New DevExpress.XtraEditors.LabelControl()
        LabelHospitalEnterNo = New DevExpress.XtraEditors.LabelControl()
        LabelHospitalToEnterNo = New DevExpress.XtraEditors.LabelControl()
        LabelHospitalFromEnterNo = New DevExpress.XtraEditors.LabelControl()
        LabelItemSar = New DevExpress.XtraEditors.LabelControl()
        FromQaidID = New DevExpress.XtraEditors.TextEdit()
        LabelItemSarJ = New DevExpress.XtraEditors.LabelControl()
        ToQaidID = New DevExpress.XtraEditors.TextEdit()
        ChLandPrint = New DevExpress.XtraEditors.CheckEdit()
        GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        OrderByDate = New DevExpress.XtraEditors.CheckEdit()
        ChShowFatoraDetails = New DevExpress.XtraEditors.ToggleSwitch()
        ChWaitHarakaOnly = New DevExpress.XtraEditors.ToggleSwitch()
        TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        CurrID = New DevExpress.XtraEditors.TextEdit()
        FromDate = New DevExpress.XtraEditors.DateEdit()
        CurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        TreeCostID = New DevExpress.XtraEditors.TextEdit()
        ToDate = New DevExpress.XtraEditors.DateEdit()
        TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelProject = New DevExpress.XtraEditors.LabelControl()
        ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelBranch = New DevExpress.XtraEditors.LabelControl()
        BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        BranchID = New DevExpress.XtraEditors.TextEdit()
        ProjectID = New DevExpress.XtraEditors.TextEdit()
        LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        TreeID = New DevExpress.XtraEditors.TextEdit()
        PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        BtnSetFatoraType = New DevExpress.XtraEditors.SimpleButton()
        SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        BtnPrintMotalaba = New DevExpress.XtraEditors.SimpleButton()
        BtnFinalPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnPrint2 = New DevExpress.XtraEditors.SimpleButton()
        GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        TreeParentNum = New DevExpress.XtraEditors.TextEdit()
        TreeLevel = New DevExpress.XtraEditors.TextEdit()
        TreeParentLevel = New DevExpress.XtraEditors.TextEdit()
        TreeParentID = New DevExpress.XtraEditors.TextEdit()
        TreeMelsavel = New DevExpress.XtraEditors.LabelControl()
        MobileNo = New Label()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnNew = New DevExpress.XtraEditors.SimpleButton()
        BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        BarManager1 = New DevExpress.XtraBars.BarManager(components)
        barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        BarSetPoint = New DevExpress.XtraBars.BarButtonItem()
        BarSetPointArchive = New DevExpress.XtraBars.BarButtonItem()
        BarOpenAllRows = New DevExpress.XtraBars.BarButtonItem()
        BarCollapseAllRows = New DevExpress.XtraBars.BarButtonItem()
        PopupMenu1 = New DevExpress.XtraBars.PopupMenu(components)
        Bar1 = New DevExpress.XtraBars.Bar()
        CType(GridControl1, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, ComponentModel.ISupportInitialize).BeginInit()
        CType(FatoraDetailsView, ComponentModel.ISupportInitialize).BeginInit()
        CType(BtnImageEdit, ComponentModel.ISupportInitialize).BeginInit()
        SidePanelTop.SuspendLayout()
        CType(GroupControl1, ComponentModel.ISupportInitialize).BeginInit()
        GroupControl1.SuspendLayout()
        CType(GroupControl2, ComponentModel.ISupportInitialize).BeginInit()
        GroupControl2.SuspendLayout()
        CType(GroupHospitalFilters, ComponentModel.ISupportInitialize).BeginInit()
        GroupHospitalFilters.SuspendLayout()
        CType(GroupHospitalPayType, ComponentModel.ISupportInitialize).BeginInit()
        GroupHospitalPayType.SuspendLayout()
        CType(ChNaqdy.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChAllCompany.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChCard.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChAjel.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupHospitalSickType, ComponentModel.ISupportInitialize).BeginInit()
        GroupHospitalSickType.SuspendLayout()
        CType(ChPrivate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChCompany.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(CmbVisitFatra.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(CmbPayMethod.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToEnterNo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromEnterNo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromQaidID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToQaidID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChLandPrint.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GarmetraAmalState.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GarmetraAmalID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(GarmetraAmalName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(OrderByDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChShowFatoraDetails.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChWaitHarakaOnly.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(CurrID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(CurrName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).BeginInit()
        PanelControl1.SuspendLayout()
        CType(GroupInVisibleField, ComponentModel.ISupportInitialize).BeginInit()
        GroupInVisibleField.SuspendLayout()
        CType(TreeParentNum.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeLevel.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeParentLevel.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeParentID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BarManager1, ComponentModel.ISupportInitialize).BeginInit()
        CType(PopupMenu1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' GridControl1
        ' 
        GridControl1.Dock = DockStyle.Fill
        GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridControl1.EmbeddedNavigator.Margin = New Padding(3, 2, 3, 2)
        GridControl1.Location = New Point(0, 173)
        ' 
        ' FatoraDetailsLevel
        ' 
        FatoraDetailsLevel.LevelTemplate = FatoraDetailsView
        FatoraDetailsLevel.RelationName = "FatoraDetails"

        GridControl1.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {FatoraDetailsLevel})
        GridControl1.MainView = GridView1
        GridControl1.Margin = New Padding(3, 2, 3, 2)
        GridControl1.Name = "GridControl1"
        GridControl1.Size = New Size(954, 386)
        GridControl1.TabIndex = 0
        GridControl1.TabStop = False
        GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView1, FatoraDetailsView})
        ' 
        ' GridView1
        ' 
        GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Empty.Options.UseTextOptions = True
        GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.OddRow.Options.UseTextOptions = True
        GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Preview.Options.UseTextOptions = True
        GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Row.Options.UseTextOptions = True
        GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.VertLine.Options.UseTextOptions = True
        GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.EvenRow.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.EvenRow.Options.UseFont = True
        GridView1.AppearancePrint.EvenRow.Options.UseTextOptions = True
        GridView1.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.FilterPanel.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.FilterPanel.Options.UseFont = True
        GridView1.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.FooterPanel.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.GroupFooter.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.GroupFooter.Options.UseFont = True
        GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.GroupRow.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.GroupRow.Options.UseFont = True
        GridView1.AppearancePrint.GroupRow.Options.UseTextOptions = True
        GridView1.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        GridView1.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.Lines.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.Lines.Options.UseFont = True
        GridView1.AppearancePrint.Lines.Options.UseTextOptions = True
        GridView1.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.OddRow.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.OddRow.Options.UseFont = True
        GridView1.AppearancePrint.OddRow.Options.UseTextOptions = True
        GridView1.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.Preview.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.Preview.Options.UseFont = True
        GridView1.AppearancePrint.Preview.Options.UseTextOptions = True
        GridView1.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.Row.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.Row.Options.UseFont = True
        GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colIDNumber, colDocumentDate, colFormType_Number, colDocumentID, colDocumentNo, colQaidID, colDocumentTypeName, colTreeName, colTreeCostName, colCurrName, colCurrSarf, colEnterNo, colVisitFatra, colPayMethodName, colSickName, colEiadaName, colDocName, colComName, colPayMethod, colChPrivate, colChCompany, colma, colda, colMelsavel, ColNote, colFatoraDetailsNote, colDocumentType, colDocumentWait, colSetPoint, colSetPointNote})
        GridView1.CustomizationFormBounds = New Rectangle(0, 418, 200, 243)
        GridView1.DetailHeight = 267
        GridView1.FixedLineWidth = 1
        GridView1.GridControl = GridControl1
        GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        GridView1.Name = "GridView1"
        GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        GridView1.OptionsBehavior.ReadOnly = True
        GridView1.OptionsPrint.ExpandAllDetails = True
        GridView1.OptionsPrint.PrintDetails = True
        GridView1.OptionsPrint.PrintPreview = True
        GridView1.OptionsPrint.PrintVertLines = False
        GridView1.OptionsView.ShowAutoFilterRow = True
        GridView1.OptionsView.ShowFooter = True
        GridView1.OptionsView.ShowGroupPanel = False
        ' 
        ' FatoraDetailsView
        ' 
        FatoraDetailsView.Appearance.FooterPanel.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        FatoraDetailsView.Appearance.FooterPanel.Options.UseFont = True
        FatoraDetailsView.Appearance.FooterPanel.Options.UseTextOptions = True
        FatoraDetailsView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FatoraDetailsView.Appearance.HeaderPanel.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        FatoraDetailsView.Appearance.HeaderPanel.Options.UseFont = True
        FatoraDetailsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        FatoraDetailsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FatoraDetailsView.Appearance.HeaderPanel.TextOptions.RightToLeft = False
        FatoraDetailsView.Appearance.Row.Font = New Font("Segoe UI", 9F)
        FatoraDetailsView.Appearance.Row.Options.UseFont = True
        FatoraDetailsView.Appearance.Row.Options.UseTextOptions = True
        FatoraDetailsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FatoraDetailsView.Appearance.Row.TextOptions.RightToLeft = False
        FatoraDetailsView.AppearancePrint.HeaderPanel.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        FatoraDetailsView.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 8F, FontStyle.Bold)
        FatoraDetailsView.AppearancePrint.HeaderPanel.Options.UseBackColor = True
        FatoraDetailsView.AppearancePrint.HeaderPanel.Options.UseFont = True
        FatoraDetailsView.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        FatoraDetailsView.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FatoraDetailsView.AppearancePrint.HeaderPanel.TextOptions.RightToLeft = False
        FatoraDetailsView.AppearancePrint.Row.Font = New Font("Segoe UI", 8F)
        FatoraDetailsView.AppearancePrint.Row.Options.UseFont = True
        FatoraDetailsView.AppearancePrint.Row.Options.UseTextOptions = True
        FatoraDetailsView.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FatoraDetailsView.AppearancePrint.Row.TextOptions.RightToLeft = False
        FatoraDetailsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colDetailItemName, colDetailCarIDNo, colDetailUnitName, colDetailLength, colDetailWidth, colDetailCount, colDetailQuantity, colDetailPrice, colDetailTotal, colDetailNote})
        FatoraDetailsView.GridControl = GridControl1
        FatoraDetailsView.Name = "FatoraDetailsView"
        FatoraDetailsView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        FatoraDetailsView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        FatoraDetailsView.OptionsBehavior.Editable = False
        FatoraDetailsView.OptionsBehavior.ReadOnly = True
        FatoraDetailsView.OptionsCustomization.AllowGroup = False
        FatoraDetailsView.OptionsPrint.PrintFooter = False
        FatoraDetailsView.OptionsPrint.PrintHeader = True
        FatoraDetailsView.OptionsPrint.UsePrintStyles = True
        FatoraDetailsView.OptionsSelection.EnableAppearanceFocusedCell = False
        FatoraDetailsView.OptionsView.ColumnAutoWidth = True
        FatoraDetailsView.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
        FatoraDetailsView.OptionsView.ShowFooter = True
        FatoraDetailsView.OptionsView.ShowGroupPanel = False
        FatoraDetailsView.OptionsView.ShowHorizontalLines = DevExpress.Utils.DefaultBoolean.True
        FatoraDetailsView.OptionsView.ShowIndicator = False
        FatoraDetailsView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.True
        ' 
        ' colDetailItemName
        ' 
        colDetailItemName.AppearanceCell.Options.UseTextOptions = True
        colDetailItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        colDetailItemName.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        colDetailItemName.Caption = "اسم الصنف"
        colDetailItemName.FieldName = "ItemName"
        colDetailItemName.MinWidth = 160
        colDetailItemName.Name = "colDetailItemName"

        colDetailItemName.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "ItemName", "الإجمالي")})
        colDetailItemName.Visible = True
        colDetailItemName.VisibleIndex = 0
        colDetailItemName.Width = 260
        ' 
        ' colDetailCarIDNo
        ' 
        colDetailCarIDNo.AppearanceCell.Options.UseTextOptions = True
        colDetailCarIDNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailCarIDNo.Caption = "رقم الهيكل"
        colDetailCarIDNo.FieldName = "CarIDNo"
        colDetailCarIDNo.MinWidth = 110
        colDetailCarIDNo.Name = "colDetailCarIDNo"
        colDetailCarIDNo.Width = 150
        ' 
        ' colDetailUnitName
        ' 
        colDetailUnitName.AppearanceCell.Options.UseTextOptions = True
        colDetailUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailUnitName.Caption = "الوحدة"
        colDetailUnitName.FieldName = "UnitName"
        colDetailUnitName.MinWidth = 70
        colDetailUnitName.Name = "colDetailUnitName"
        colDetailUnitName.Visible = True
        colDetailUnitName.VisibleIndex = 1
        colDetailUnitName.Width = 90
        ' 
        ' colDetailLength
        ' 
        colDetailLength.AppearanceCell.Options.UseTextOptions = True
        colDetailLength.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailLength.Caption = "الطول"
        colDetailLength.DisplayFormat.FormatString = "n3"
        colDetailLength.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colDetailLength.FieldName = "Altol"
        colDetailLength.MinWidth = 70
        colDetailLength.Name = "colDetailLength"
        colDetailLength.Width = 80
        ' 
        ' colDetailWidth
        ' 
        colDetailWidth.AppearanceCell.Options.UseTextOptions = True
        colDetailWidth.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailWidth.Caption = "العرض"
        colDetailWidth.DisplayFormat.FormatString = "n3"
        colDetailWidth.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colDetailWidth.FieldName = "Alard"
        colDetailWidth.MinWidth = 70
        colDetailWidth.Name = "colDetailWidth"
        colDetailWidth.Width = 80
        ' 
        ' colDetailCount
        ' 
        colDetailCount.AppearanceCell.Options.UseTextOptions = True
        colDetailCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailCount.Caption = "العدد"
        colDetailCount.DisplayFormat.FormatString = "n3"
        colDetailCount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colDetailCount.FieldName = "Aladad"
        colDetailCount.MinWidth = 70
        colDetailCount.Name = "colDetailCount"
        colDetailCount.Width = 80
        ' 
        ' colDetailQuantity
        ' 
        colDetailQuantity.AppearanceCell.Options.UseTextOptions = True
        colDetailQuantity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailQuantity.Caption = "الكمية"
        colDetailQuantity.DisplayFormat.FormatString = "n3"
        colDetailQuantity.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colDetailQuantity.FieldName = "FatoraKmia"
        colDetailQuantity.MinWidth = 70
        colDetailQuantity.Name = "colDetailQuantity"

        colDetailQuantity.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraKmia", "{0:n3}")})
        colDetailQuantity.Visible = True
        colDetailQuantity.VisibleIndex = 2
        colDetailQuantity.Width = 90
        ' 
        ' colDetailPrice
        ' 
        colDetailPrice.AppearanceCell.Options.UseTextOptions = True
        colDetailPrice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailPrice.Caption = "السعر"
        colDetailPrice.DisplayFormat.FormatString = "n3"
        colDetailPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colDetailPrice.FieldName = "Sar"
        colDetailPrice.MinWidth = 70
        colDetailPrice.Name = "colDetailPrice"
        colDetailPrice.Visible = True
        colDetailPrice.VisibleIndex = 3
        colDetailPrice.Width = 90
        ' 
        ' colDetailTotal
        ' 
        colDetailTotal.AppearanceCell.Options.UseTextOptions = True
        colDetailTotal.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDetailTotal.Caption = "الإجمالي"
        colDetailTotal.DisplayFormat.FormatString = "n3"
        colDetailTotal.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colDetailTotal.FieldName = "Sum"
        colDetailTotal.MinWidth = 80
        colDetailTotal.Name = "colDetailTotal"

        colDetailTotal.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Sum", "{0:n3}")})
        colDetailTotal.Visible = True
        colDetailTotal.VisibleIndex = 4
        colDetailTotal.Width = 100
        ' 
        ' colDetailNote
        ' 
        colDetailNote.AppearanceCell.Options.UseTextOptions = True
        colDetailNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        colDetailNote.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        colDetailNote.Caption = "الملاحظات"
        colDetailNote.FieldName = "FatoraGridNote"
        colDetailNote.MinWidth = 120
        colDetailNote.Name = "colDetailNote"
        colDetailNote.Width = 220
        ' 
        ' colIDNumber
        ' 
        colIDNumber.AppearanceCell.Options.UseTextOptions = True
        colIDNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colIDNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colIDNumber.AppearanceHeader.Options.UseTextOptions = True
        colIDNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colIDNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colIDNumber.Caption = "colIDNumber"
        colIDNumber.FieldName = "IDNumber"
        colIDNumber.Name = "colIDNumber"
        colIDNumber.OptionsColumn.AllowEdit = False
        colIDNumber.OptionsColumn.AllowFocus = False
        colIDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colIDNumber.OptionsColumn.AllowMove = False
        colIDNumber.OptionsColumn.AllowShowHide = False
        colIDNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colIDNumber.OptionsColumn.ReadOnly = True
        ' 
        ' colDocumentDate
        ' 
        colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentDate.Caption = "التاريخ"
        colDocumentDate.FieldName = "DocumentDate"
        colDocumentDate.MinWidth = 90
        colDocumentDate.Name = "colDocumentDate"
        colDocumentDate.OptionsColumn.AllowEdit = False
        colDocumentDate.OptionsColumn.AllowFocus = False
        colDocumentDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colDocumentDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colDocumentDate.OptionsColumn.ReadOnly = True
        colDocumentDate.Visible = True
        colDocumentDate.VisibleIndex = 0
        colDocumentDate.Width = 100
        ' 
        ' colFormType_Number
        ' 
        colFormType_Number.AppearanceCell.Options.UseTextOptions = True
        colFormType_Number.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colFormType_Number.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colFormType_Number.AppearanceHeader.Options.UseTextOptions = True
        colFormType_Number.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colFormType_Number.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colFormType_Number.Caption = "FormType_Number"
        colFormType_Number.FieldName = "FormType_Number"
        colFormType_Number.Name = "colFormType_Number"
        colFormType_Number.OptionsColumn.AllowEdit = False
        colFormType_Number.OptionsColumn.AllowShowHide = False
        colFormType_Number.OptionsColumn.ReadOnly = True
        ' 
        ' colDocumentID
        ' 
        colDocumentID.AppearanceCell.Options.UseTextOptions = True
        colDocumentID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentID.AppearanceHeader.Options.UseTextOptions = True
        colDocumentID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentID.Caption = "الرقم الآلي"
        colDocumentID.FieldName = "DocumentID"
        colDocumentID.Name = "colDocumentID"
        colDocumentID.MinWidth = 90
        colDocumentID.OptionsColumn.AllowEdit = False
        colDocumentID.OptionsColumn.AllowFocus = False
        colDocumentID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colDocumentID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colDocumentID.OptionsColumn.ReadOnly = True
        colDocumentID.Width = 76
        ' 
        ' colDocumentNo
        ' 
        colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentNo.Caption = "رقم المستند"
        colDocumentNo.FieldName = "DocumentNo"
        colDocumentNo.MinWidth = 90
        colDocumentNo.Name = "colDocumentNo"
        colDocumentNo.OptionsColumn.AllowEdit = False
        colDocumentNo.OptionsColumn.AllowFocus = False
        colDocumentNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colDocumentNo.OptionsColumn.AllowShowHide = False
        colDocumentNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colDocumentNo.OptionsColumn.ReadOnly = True
        colDocumentNo.Visible = True
        colDocumentNo.VisibleIndex = 2
        colDocumentNo.Width = 100
        ' 
        ' colQaidID
        ' 
        colQaidID.AppearanceCell.Options.UseTextOptions = True
        colQaidID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colQaidID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colQaidID.AppearanceHeader.Options.UseTextOptions = True
        colQaidID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colQaidID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colQaidID.Caption = "رقم القيد"
        colQaidID.FieldName = "QaidID"
        colQaidID.MinWidth = 90
        colQaidID.Name = "colQaidID"
        colQaidID.OptionsColumn.AllowEdit = False
        colQaidID.OptionsColumn.AllowFocus = False
        colQaidID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colQaidID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colQaidID.OptionsColumn.ReadOnly = True
        colQaidID.Width = 62
        ' 
        ' colDocumentTypeName
        ' 
        colDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        colDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        colDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colDocumentTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colDocumentTypeName.Caption = "نوع المستند"
        colDocumentTypeName.FieldName = "DocumentTypeName"
        colDocumentTypeName.MinWidth = 90
        colDocumentTypeName.Name = "colDocumentTypeName"
        colDocumentTypeName.OptionsColumn.AllowEdit = False
        colDocumentTypeName.OptionsColumn.AllowFocus = False
        colDocumentTypeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colDocumentTypeName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colDocumentTypeName.OptionsColumn.ReadOnly = True
        colDocumentTypeName.Visible = True
        colDocumentTypeName.VisibleIndex = 1
        colDocumentTypeName.Width = 120
        ' 
        ' colTreeName
        ' 
        colTreeName.AppearanceCell.Options.UseTextOptions = True
        colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeName.AppearanceHeader.Options.UseTextOptions = True
        colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeName.Caption = "اسم الحساب"
        colTreeName.FieldName = "TreeName"
        colTreeName.MinWidth = 90
        colTreeName.Name = "colTreeName"
        colTreeName.OptionsColumn.AllowEdit = False
        colTreeName.OptionsColumn.AllowFocus = False
        colTreeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colTreeName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.True
        colTreeName.OptionsColumn.ReadOnly = True
        colTreeName.Visible = True
        colTreeName.VisibleIndex = 3
        colTreeName.Width = 200
        ' 
        ' colTreeCostName
        ' 
        colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeCostName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colTreeCostName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colTreeCostName.Caption = "مركز التكلفة"
        colTreeCostName.FieldName = "TreeCostName"
        colTreeCostName.Name = "colTreeCostName"
        colTreeCostName.Width = 130
        colTreeCostName.OptionsColumn.AllowEdit = False
        colTreeCostName.OptionsColumn.AllowFocus = False
        colTreeCostName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colTreeCostName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.True
        colTreeCostName.OptionsColumn.ReadOnly = True
        colTreeCostName.Visible = True
        colTreeCostName.VisibleIndex = 4
        ' 
        ' colCurrName
        ' 
        colCurrName.AppearanceCell.Options.UseTextOptions = True
        colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrName.AppearanceHeader.Options.UseTextOptions = True
        colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrName.Caption = "العملة"
        colCurrName.FieldName = "CurrName"
        colCurrName.Name = "colCurrName"
        colCurrName.OptionsColumn.AllowFocus = False
        colCurrName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colCurrName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colCurrName.OptionsColumn.ReadOnly = True
        colCurrName.Visible = True
        colCurrName.VisibleIndex = 9
        colCurrName.Width = 90
        ' 
        ' colCurrSarf
        ' 
        colCurrSarf.AppearanceCell.Options.UseTextOptions = True
        colCurrSarf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrSarf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrSarf.AppearanceHeader.Options.UseTextOptions = True
        colCurrSarf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colCurrSarf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colCurrSarf.Caption = "سعر الصرف"
        colCurrSarf.FieldName = "CurrSarf"
        colCurrSarf.Name = "colCurrSarf"
        colCurrSarf.MinWidth = 90
        colCurrSarf.OptionsColumn.AllowFocus = False
        colCurrSarf.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colCurrSarf.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colCurrSarf.OptionsColumn.ReadOnly = True
        colCurrSarf.Visible = True
        colCurrSarf.VisibleIndex = 10
        colCurrSarf.Width = 90
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
    End Sub
End Class
