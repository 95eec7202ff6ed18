Partial Class FrmFinalReport
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinalReport))
        SideFill = New DevExpress.XtraEditors.SidePanel()
        XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        PageMotajara = New DevExpress.XtraTab.XtraTabPage()
        GridControl1 = New DevExpress.XtraGrid.GridControl()
        TradingSides = New UcSilaFinalAccountSides()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        G_MotajaraTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MotajaraMa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MotajaraMaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MotajaraDa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MotajaraDaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        PageTashgeel = New DevExpress.XtraTab.XtraTabPage()
        GridControl4 = New DevExpress.XtraGrid.GridControl()
        OperatingSides = New UcSilaFinalAccountSides()
        GridView4 = New DevExpress.XtraGrid.Views.Grid.GridView()
        colTashgelTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        G_TashgeelMa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_TashgeelMaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        G_TashgeelDa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_TashgeelDaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        PageMolakhesAldakhl = New DevExpress.XtraTab.XtraTabPage()
        GridControl5 = New DevExpress.XtraGrid.GridControl()
        SummarySides = New UcSilaFinalAccountSides()
        GridView5 = New DevExpress.XtraGrid.Views.Grid.GridView()
        colAldakhlTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        PageArbah = New DevExpress.XtraTab.XtraTabPage()
        GridControl2 = New DevExpress.XtraGrid.GridControl()
        IncomeSides = New UcSilaFinalAccountSides()
        GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        G_ArbahTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        G_ArbahMa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_ArbahMaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        G_ArbahDa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_ArbahDaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        PageMezania = New DevExpress.XtraTab.XtraTabPage()
        GridControl3 = New DevExpress.XtraGrid.GridControl()
        BalanceSides = New UcSilaFinalAccountSides()
        GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
        G_MezaniaTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MezaniaMa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MezaniaMaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MezaniaDa = New DevExpress.XtraGrid.Columns.GridColumn()
        G_MezaniaDaAlbayan = New DevExpress.XtraGrid.Columns.GridColumn()
        PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        BtnTarhel = New DevExpress.XtraEditors.SimpleButton()
        GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        TreeCostID = New DevExpress.XtraEditors.TextEdit()
        TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelProject = New DevExpress.XtraEditors.LabelControl()
        ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        LabelBranch = New DevExpress.XtraEditors.LabelControl()
        BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        BranchID = New DevExpress.XtraEditors.TextEdit()
        ProjectID = New DevExpress.XtraEditors.TextEdit()
        LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        ToDate = New DevExpress.XtraEditors.DateEdit()
        LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        FromDate = New DevExpress.XtraEditors.DateEdit()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        SideFill.SuspendLayout()
        CType(XtraTabControl1, ComponentModel.ISupportInitialize).BeginInit()
        XtraTabControl1.SuspendLayout()
        PageMotajara.SuspendLayout()
        CType(GridControl1, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, ComponentModel.ISupportInitialize).BeginInit()
        PageTashgeel.SuspendLayout()
        CType(GridControl4, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView4, ComponentModel.ISupportInitialize).BeginInit()
        PageMolakhesAldakhl.SuspendLayout()
        CType(GridControl5, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView5, ComponentModel.ISupportInitialize).BeginInit()
        PageArbah.SuspendLayout()
        CType(GridControl2, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView2, ComponentModel.ISupportInitialize).BeginInit()
        PageMezania.SuspendLayout()
        CType(GridControl3, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView3, ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).BeginInit()
        PanelControl1.SuspendLayout()
        CType(GroupControl1, ComponentModel.ISupportInitialize).BeginInit()
        GroupControl1.SuspendLayout()
        CType(TreeCostID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeCostName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' SideFill
        ' 
        SideFill.BorderThickness = 0
        SideFill.Controls.Add(XtraTabControl1)
        SideFill.Dock = DockStyle.Fill
        SideFill.Location = New Point(0, 0)
        SideFill.Margin = New Padding(3, 2, 3, 2)
        SideFill.Name = "SideFill"
        SideFill.Size = New Size(1028, 594)
        SideFill.TabIndex = 14
        ' 
        ' XtraTabControl1
        ' 
        XtraTabControl1.Dock = DockStyle.Fill
        XtraTabControl1.Location = New Point(0, 0)
        XtraTabControl1.Margin = New Padding(3, 2, 3, 2)
        XtraTabControl1.Name = "XtraTabControl1"
        XtraTabControl1.SelectedTabPage = PageMotajara
        XtraTabControl1.Size = New Size(1028, 594)
        XtraTabControl1.TabIndex = 16
        XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {PageTashgeel, PageMolakhesAldakhl, PageMotajara, PageArbah, PageMezania})
        XtraTabControl1.TabStop = False
        ' 
        ' PageMotajara
        ' 
        PageMotajara.Appearance.Header.Font = New Font("Segoe UI", 10F)
        PageMotajara.Appearance.Header.Options.UseFont = True
        PageMotajara.Controls.Add(GridControl1)
        ' 
        ' TradingSides
        ' 
        TradingSides.Name = "TradingSides"
        TradingSides.Dock = DockStyle.Fill
        TradingSides.Visible = True
        PageMotajara.Controls.Add(TradingSides)
        PageMotajara.Controls.SetChildIndex(TradingSides, 0)
        PageMotajara.ImageOptions.SvgImage = CType(resources.GetObject("PageMotajara.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        PageMotajara.ImageOptions.SvgImageSize = New Size(18, 18)
        PageMotajara.Name = "PageMotajara"
        PageMotajara.PageVisible = False
        PageMotajara.Size = New Size(1026, 552)
        PageMotajara.Text = "حساب المتاجرة"
        ' 
        ' GridControl1
        ' 
        GridControl1.Dock = DockStyle.Fill
        GridControl1.Location = New Point(0, 0)
        GridControl1.MainView = GridView1
        GridControl1.Name = "GridControl1"
        GridControl1.Size = New Size(1026, 552)
        GridControl1.TabIndex = 0
        GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView1})
        ' 
        ' GridView1
        ' 
        GridView1.Appearance.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView1.Appearance.FooterPanel.Options.UseFont = True
        GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView1.Appearance.HeaderPanel.Options.UseFont = True
        GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Row.Font = New Font("Segoe UI", 9F)
        GridView1.Appearance.Row.Options.UseFont = True
        GridView1.AppearancePrint.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        GridView1.AppearancePrint.Row.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView1.AppearancePrint.Row.Options.UseFont = True
        GridView1.ColumnPanelRowHeight = 24
        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {G_MotajaraTreeID, G_MotajaraMa, G_MotajaraMaAlbayan, G_MotajaraDa, G_MotajaraDaAlbayan})
        GridView1.FooterPanelHeight = 24
        GridView1.GridControl = GridControl1
        GridView1.GroupRowHeight = 24
        GridView1.Name = "GridView1"
        GridView1.OptionsView.ShowFooter = True
        GridView1.RowHeight = 24
        ' 
        ' G_MotajaraTreeID
        ' 
        G_MotajaraTreeID.Caption = "MotajaraTreeID"
        G_MotajaraTreeID.FieldName = "MotajaraTreeID"
        G_MotajaraTreeID.Name = "G_MotajaraTreeID"
        G_MotajaraTreeID.OptionsColumn.AllowFocus = False
        G_MotajaraTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MotajaraTreeID.OptionsColumn.AllowMove = False
        G_MotajaraTreeID.OptionsColumn.AllowShowHide = False
        ' 
        ' G_MotajaraMa
        ' 
        G_MotajaraMa.AppearanceCell.Options.UseTextOptions = True
        G_MotajaraMa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraMa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraMa.AppearanceHeader.Options.UseTextOptions = True
        G_MotajaraMa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraMa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraMa.Caption = "القيمة - مدين"
        G_MotajaraMa.FieldName = "MotajaraMa"
        G_MotajaraMa.Name = "G_MotajaraMa"
        G_MotajaraMa.OptionsColumn.AllowFocus = False
        G_MotajaraMa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MotajaraMa.OptionsColumn.AllowMove = False
        G_MotajaraMa.OptionsColumn.AllowShowHide = False
        G_MotajaraMa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MotajaraMa", "{0:n4}")})
        G_MotajaraMa.Visible = True
        G_MotajaraMa.VisibleIndex = 0
        G_MotajaraMa.Width = 140
        ' 
        ' G_MotajaraMaAlbayan
        ' 
        G_MotajaraMaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_MotajaraMaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraMaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraMaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_MotajaraMaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraMaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraMaAlbayan.Caption = "البيان - مدين"
        G_MotajaraMaAlbayan.FieldName = "MotajaraMaAlbayan"
        G_MotajaraMaAlbayan.Name = "G_MotajaraMaAlbayan"
        G_MotajaraMaAlbayan.OptionsColumn.AllowFocus = False
        G_MotajaraMaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MotajaraMaAlbayan.OptionsColumn.AllowMove = False
        G_MotajaraMaAlbayan.OptionsColumn.AllowShowHide = False
        G_MotajaraMaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MotajaraMaAlbayan", "المجموع")})
        G_MotajaraMaAlbayan.Visible = True
        G_MotajaraMaAlbayan.VisibleIndex = 1
        G_MotajaraMaAlbayan.Width = 310
        ' 
        ' G_MotajaraDa
        ' 
        G_MotajaraDa.AppearanceCell.Options.UseTextOptions = True
        G_MotajaraDa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraDa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraDa.AppearanceHeader.Options.UseTextOptions = True
        G_MotajaraDa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraDa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraDa.Caption = "القيمة - دائن"
        G_MotajaraDa.FieldName = "MotajaraDa"
        G_MotajaraDa.Name = "G_MotajaraDa"
        G_MotajaraDa.OptionsColumn.AllowFocus = False
        G_MotajaraDa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MotajaraDa.OptionsColumn.AllowMove = False
        G_MotajaraDa.OptionsColumn.AllowShowHide = False
        G_MotajaraDa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MotajaraDa", "{0:n4}")})
        G_MotajaraDa.Visible = True
        G_MotajaraDa.VisibleIndex = 2
        G_MotajaraDa.Width = 140
        ' 
        ' G_MotajaraDaAlbayan
        ' 
        G_MotajaraDaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_MotajaraDaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraDaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraDaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_MotajaraDaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MotajaraDaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MotajaraDaAlbayan.Caption = "البيان - دائن"
        G_MotajaraDaAlbayan.FieldName = "MotajaraDaAlbayan"
        G_MotajaraDaAlbayan.Name = "G_MotajaraDaAlbayan"
        G_MotajaraDaAlbayan.OptionsColumn.AllowFocus = False
        G_MotajaraDaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MotajaraDaAlbayan.OptionsColumn.AllowMove = False
        G_MotajaraDaAlbayan.OptionsColumn.AllowShowHide = False
        G_MotajaraDaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MotajaraDaAlbayan", "المجموع")})
        G_MotajaraDaAlbayan.Visible = True
        G_MotajaraDaAlbayan.VisibleIndex = 3
        G_MotajaraDaAlbayan.Width = 310
        ' 
        ' PageTashgeel
        ' 
        PageTashgeel.Appearance.Header.Font = New Font("Segoe UI", 10F)
        PageTashgeel.Appearance.Header.Options.UseFont = True
        PageTashgeel.Controls.Add(GridControl4)
        ' 
        ' OperatingSides
        ' 
        OperatingSides.Name = "OperatingSides"
        OperatingSides.Dock = DockStyle.Fill
        OperatingSides.Visible = True
        PageTashgeel.Controls.Add(OperatingSides)
        PageTashgeel.Controls.SetChildIndex(OperatingSides, 0)
        PageTashgeel.ImageOptions.SvgImage = CType(resources.GetObject("PageTashgeel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        PageTashgeel.ImageOptions.SvgImageSize = New Size(18, 18)
        PageTashgeel.Name = "PageTashgeel"
        PageTashgeel.PageVisible = False
        PageTashgeel.Size = New Size(1026, 552)
        PageTashgeel.Text = "حساب التشغيل"
        ' 
        ' GridControl4
        ' 
        GridControl4.Dock = DockStyle.Fill
        GridControl4.Location = New Point(0, 0)
        GridControl4.MainView = GridView4
        GridControl4.Name = "GridControl4"
        GridControl4.Size = New Size(1026, 552)
        GridControl4.TabIndex = 1
        GridControl4.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView4})
        ' 
        ' GridView4
        ' 
        GridView4.Appearance.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView4.Appearance.FooterPanel.Options.UseFont = True
        GridView4.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView4.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView4.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView4.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView4.Appearance.HeaderPanel.Options.UseFont = True
        GridView4.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView4.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView4.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView4.Appearance.Row.Font = New Font("Segoe UI", 9F)
        GridView4.Appearance.Row.Options.UseFont = True
        GridView4.AppearancePrint.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView4.AppearancePrint.FooterPanel.Options.UseFont = True
        GridView4.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView4.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView4.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView4.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView4.AppearancePrint.HeaderPanel.Options.UseFont = True
        GridView4.AppearancePrint.Row.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView4.AppearancePrint.Row.Options.UseFont = True
        GridView4.ColumnPanelRowHeight = 24
        GridView4.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colTashgelTreeID, G_TashgeelMa, G_TashgeelMaAlbayan, G_TashgeelDa, G_TashgeelDaAlbayan})
        GridView4.FooterPanelHeight = 24
        GridView4.GridControl = GridControl4
        GridView4.GroupRowHeight = 24
        GridView4.Name = "GridView4"
        GridView4.OptionsView.ShowFooter = True
        GridView4.RowHeight = 24
        ' 
        ' colTashgelTreeID
        ' 
        colTashgelTreeID.Caption = "TashgelTreeID"
        colTashgelTreeID.FieldName = "TashgelTreeID"
        colTashgelTreeID.Name = "colTashgelTreeID"
        colTashgelTreeID.OptionsColumn.AllowFocus = False
        colTashgelTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colTashgelTreeID.OptionsColumn.AllowMove = False
        colTashgelTreeID.OptionsColumn.AllowShowHide = False
        colTashgelTreeID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        ' 
        ' G_TashgeelMa
        ' 
        G_TashgeelMa.AppearanceCell.Options.UseTextOptions = True
        G_TashgeelMa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelMa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelMa.AppearanceHeader.Options.UseTextOptions = True
        G_TashgeelMa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelMa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelMa.Caption = "القيمة - مدين"
        G_TashgeelMa.FieldName = "TashgeelMa"
        G_TashgeelMa.Name = "G_TashgeelMa"
        G_TashgeelMa.OptionsColumn.AllowFocus = False
        G_TashgeelMa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_TashgeelMa.OptionsColumn.AllowMove = False
        G_TashgeelMa.OptionsColumn.AllowShowHide = False
        G_TashgeelMa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TashgeelMa", "{0:n4}")})
        G_TashgeelMa.Visible = True
        G_TashgeelMa.VisibleIndex = 0
        G_TashgeelMa.Width = 140
        ' 
        ' G_TashgeelMaAlbayan
        ' 
        G_TashgeelMaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_TashgeelMaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelMaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelMaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_TashgeelMaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelMaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelMaAlbayan.Caption = "البيان - مدين"
        G_TashgeelMaAlbayan.FieldName = "TashgeelMaAlbayan"
        G_TashgeelMaAlbayan.Name = "G_TashgeelMaAlbayan"
        G_TashgeelMaAlbayan.OptionsColumn.AllowFocus = False
        G_TashgeelMaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_TashgeelMaAlbayan.OptionsColumn.AllowMove = False
        G_TashgeelMaAlbayan.OptionsColumn.AllowShowHide = False
        G_TashgeelMaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MotajaraMaAlbayan", "المجموع")})
        G_TashgeelMaAlbayan.Visible = True
        G_TashgeelMaAlbayan.VisibleIndex = 1
        G_TashgeelMaAlbayan.Width = 310
        ' 
        ' G_TashgeelDa
        ' 
        G_TashgeelDa.AppearanceCell.Options.UseTextOptions = True
        G_TashgeelDa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelDa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelDa.AppearanceHeader.Options.UseTextOptions = True
        G_TashgeelDa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelDa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelDa.Caption = "القيمة - دائن"
        G_TashgeelDa.FieldName = "TashgeelDa"
        G_TashgeelDa.Name = "G_TashgeelDa"
        G_TashgeelDa.OptionsColumn.AllowFocus = False
        G_TashgeelDa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_TashgeelDa.OptionsColumn.AllowMove = False
        G_TashgeelDa.OptionsColumn.AllowShowHide = False
        G_TashgeelDa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TashgeelDa", "{0:n4}")})
        G_TashgeelDa.Visible = True
        G_TashgeelDa.VisibleIndex = 2
        G_TashgeelDa.Width = 140
        ' 
        ' G_TashgeelDaAlbayan
        ' 
        G_TashgeelDaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_TashgeelDaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelDaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelDaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_TashgeelDaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_TashgeelDaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_TashgeelDaAlbayan.Caption = "البيان - دائن"
        G_TashgeelDaAlbayan.FieldName = "TashgeelDaAlbayan"
        G_TashgeelDaAlbayan.Name = "G_TashgeelDaAlbayan"
        G_TashgeelDaAlbayan.OptionsColumn.AllowFocus = False
        G_TashgeelDaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_TashgeelDaAlbayan.OptionsColumn.AllowMove = False
        G_TashgeelDaAlbayan.OptionsColumn.AllowShowHide = False
        G_TashgeelDaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MotajaraDaAlbayan", "المجموع")})
        G_TashgeelDaAlbayan.Visible = True
        G_TashgeelDaAlbayan.VisibleIndex = 3
        G_TashgeelDaAlbayan.Width = 310
        ' 
        ' PageMolakhesAldakhl
        ' 
        PageMolakhesAldakhl.Appearance.Header.Font = New Font("Segoe UI", 10F)
        PageMolakhesAldakhl.Appearance.Header.Options.UseFont = True
        PageMolakhesAldakhl.Controls.Add(GridControl5)
        ' 
        ' SummarySides
        ' 
        SummarySides.Name = "SummarySides"
        SummarySides.Dock = DockStyle.Fill
        SummarySides.Visible = True
        PageMolakhesAldakhl.Controls.Add(SummarySides)
        PageMolakhesAldakhl.Controls.SetChildIndex(SummarySides, 0)
        PageMolakhesAldakhl.ImageOptions.SvgImage = CType(resources.GetObject("PageMolakhesAldakhl.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        PageMolakhesAldakhl.ImageOptions.SvgImageSize = New Size(18, 18)
        PageMolakhesAldakhl.Name = "PageMolakhesAldakhl"
        PageMolakhesAldakhl.PageVisible = False
        PageMolakhesAldakhl.Size = New Size(1026, 552)
        PageMolakhesAldakhl.Text = "حساب ملخص الدخل"
        ' 
        ' GridControl5
        ' 
        GridControl5.Dock = DockStyle.Fill
        GridControl5.Location = New Point(0, 0)
        GridControl5.MainView = GridView5
        GridControl5.Name = "GridControl5"
        GridControl5.Size = New Size(1026, 552)
        GridControl5.TabIndex = 2
        GridControl5.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView5})
        ' 
        ' GridView5
        ' 
        GridView5.Appearance.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView5.Appearance.FooterPanel.Options.UseFont = True
        GridView5.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView5.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView5.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView5.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView5.Appearance.HeaderPanel.Options.UseFont = True
        GridView5.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView5.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView5.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView5.Appearance.Row.Font = New Font("Segoe UI", 9F)
        GridView5.Appearance.Row.Options.UseFont = True
        GridView5.AppearancePrint.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView5.AppearancePrint.FooterPanel.Options.UseFont = True
        GridView5.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView5.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView5.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView5.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView5.AppearancePrint.HeaderPanel.Options.UseFont = True
        GridView5.AppearancePrint.Row.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView5.AppearancePrint.Row.Options.UseFont = True
        GridView5.ColumnPanelRowHeight = 24
        GridView5.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colAldakhlTreeID, GridColumn3, GridColumn4, GridColumn5, GridColumn6})
        GridView5.FooterPanelHeight = 24
        GridView5.GridControl = GridControl5
        GridView5.GroupRowHeight = 24
        GridView5.Name = "GridView5"
        GridView5.OptionsView.ShowFooter = True
        GridView5.RowHeight = 24
        ' 
        ' colAldakhlTreeID
        ' 
        colAldakhlTreeID.Caption = "AldakhlTreeID"
        colAldakhlTreeID.FieldName = "AldakhlTreeID"
        colAldakhlTreeID.Name = "colAldakhlTreeID"
        colAldakhlTreeID.OptionsColumn.AllowFocus = False
        colAldakhlTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        colAldakhlTreeID.OptionsColumn.AllowMove = False
        colAldakhlTreeID.OptionsColumn.AllowShowHide = False
        colAldakhlTreeID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        ' 
        ' GridColumn3
        ' 
        GridColumn3.AppearanceCell.Options.UseTextOptions = True
        GridColumn3.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn3.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn3.AppearanceHeader.Options.UseTextOptions = True
        GridColumn3.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn3.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn3.Caption = "القيمة - مدين"
        GridColumn3.FieldName = "AldakhlMa"
        GridColumn3.Name = "GridColumn3"
        GridColumn3.OptionsColumn.AllowFocus = False
        GridColumn3.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        GridColumn3.OptionsColumn.AllowMove = False
        GridColumn3.OptionsColumn.AllowShowHide = False
        GridColumn3.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "AldakhlMa", "{0:n4}")})
        GridColumn3.Visible = True
        GridColumn3.VisibleIndex = 0
        GridColumn3.Width = 140
        ' 
        ' GridColumn4
        ' 
        GridColumn4.AppearanceCell.Options.UseTextOptions = True
        GridColumn4.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn4.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn4.AppearanceHeader.Options.UseTextOptions = True
        GridColumn4.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn4.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn4.Caption = "البيان - مدين"
        GridColumn4.FieldName = "AldakhlMaAlbayan"
        GridColumn4.Name = "GridColumn4"
        GridColumn4.OptionsColumn.AllowFocus = False
        GridColumn4.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        GridColumn4.OptionsColumn.AllowMove = False
        GridColumn4.OptionsColumn.AllowShowHide = False
        GridColumn4.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MotajaraMaAlbayan", "المجموع")})
        GridColumn4.Visible = True
        GridColumn4.VisibleIndex = 1
        GridColumn4.Width = 310
        ' 
        ' GridColumn5
        ' 
        GridColumn5.AppearanceCell.Options.UseTextOptions = True
        GridColumn5.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn5.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn5.AppearanceHeader.Options.UseTextOptions = True
        GridColumn5.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn5.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn5.Caption = "القيمة - دائن"
        GridColumn5.FieldName = "AldakhlDa"
        GridColumn5.Name = "GridColumn5"
        GridColumn5.OptionsColumn.AllowFocus = False
        GridColumn5.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        GridColumn5.OptionsColumn.AllowMove = False
        GridColumn5.OptionsColumn.AllowShowHide = False
        GridColumn5.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "AldakhlDa", "{0:n4}")})
        GridColumn5.Visible = True
        GridColumn5.VisibleIndex = 2
        GridColumn5.Width = 140
        ' 
        ' GridColumn6
        ' 
        GridColumn6.AppearanceCell.Options.UseTextOptions = True
        GridColumn6.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn6.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn6.AppearanceHeader.Options.UseTextOptions = True
        GridColumn6.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridColumn6.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridColumn6.Caption = "البيان - دائن"
        GridColumn6.FieldName = "AldakhlDaAlbayan"
        GridColumn6.Name = "GridColumn6"
        GridColumn6.OptionsColumn.AllowFocus = False
        GridColumn6.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        GridColumn6.OptionsColumn.AllowMove = False
        GridColumn6.OptionsColumn.AllowShowHide = False
        GridColumn6.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MotajaraDaAlbayan", "المجموع")})
        GridColumn6.Visible = True
        GridColumn6.VisibleIndex = 3
        GridColumn6.Width = 310
        ' 
        ' PageArbah
        ' 
        PageArbah.Appearance.Header.Font = New Font("Segoe UI", 10F)
        PageArbah.Appearance.Header.Options.UseFont = True
        PageArbah.Controls.Add(GridControl2)
        ' 
        ' IncomeSides
        ' 
        IncomeSides.Name = "IncomeSides"
        IncomeSides.Dock = DockStyle.Fill
        IncomeSides.Visible = True
        PageArbah.Controls.Add(IncomeSides)
        PageArbah.Controls.SetChildIndex(IncomeSides, 0)
        PageArbah.ImageOptions.SvgImage = CType(resources.GetObject("PageArbah.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        PageArbah.ImageOptions.SvgImageSize = New Size(18, 18)
        PageArbah.Margin = New Padding(2)
        PageArbah.Name = "PageArbah"
        PageArbah.PageVisible = False
        PageArbah.Size = New Size(1026, 552)
        PageArbah.Text = "حساب الأرباح والخسائر"
        ' 
        ' GridControl2
        ' 
        GridControl2.Dock = DockStyle.Fill
        GridControl2.Location = New Point(0, 0)
        GridControl2.MainView = GridView2
        GridControl2.Name = "GridControl2"
        GridControl2.Size = New Size(1026, 552)
        GridControl2.TabIndex = 1
        GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView2})
        ' 
        ' GridView2
        ' 
        GridView2.Appearance.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView2.Appearance.FooterPanel.Options.UseFont = True
        GridView2.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView2.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView2.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView2.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView2.Appearance.HeaderPanel.Options.UseFont = True
        GridView2.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView2.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView2.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView2.Appearance.Row.Font = New Font("Segoe UI", 9F)
        GridView2.Appearance.Row.Options.UseFont = True
        GridView2.AppearancePrint.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView2.AppearancePrint.FooterPanel.Options.UseFont = True
        GridView2.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView2.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView2.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView2.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView2.AppearancePrint.HeaderPanel.Options.UseFont = True
        GridView2.AppearancePrint.Row.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView2.AppearancePrint.Row.Options.UseFont = True
        GridView2.ColumnPanelRowHeight = 24
        GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {G_ArbahTreeID, G_ArbahMa, G_ArbahMaAlbayan, G_ArbahDa, G_ArbahDaAlbayan})
        GridView2.FooterPanelHeight = 24
        GridView2.GridControl = GridControl2
        GridView2.GroupRowHeight = 24
        GridView2.Name = "GridView2"
        GridView2.OptionsView.ShowFooter = True
        GridView2.RowHeight = 24
        ' 
        ' G_ArbahTreeID
        ' 
        G_ArbahTreeID.Caption = "ArbahTreeID"
        G_ArbahTreeID.FieldName = "ArbahTreeID"
        G_ArbahTreeID.Name = "G_ArbahTreeID"
        G_ArbahTreeID.OptionsColumn.AllowShowHide = False
        ' 
        ' G_ArbahMa
        ' 
        G_ArbahMa.AppearanceCell.Options.UseTextOptions = True
        G_ArbahMa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahMa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahMa.AppearanceHeader.Options.UseTextOptions = True
        G_ArbahMa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahMa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahMa.Caption = "القيمة - مدين"
        G_ArbahMa.FieldName = "ArbahMa"
        G_ArbahMa.Name = "G_ArbahMa"
        G_ArbahMa.OptionsColumn.AllowFocus = False
        G_ArbahMa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_ArbahMa.OptionsColumn.AllowMove = False
        G_ArbahMa.OptionsColumn.AllowShowHide = False
        G_ArbahMa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ArbahMa", "{0:n4}")})
        G_ArbahMa.Visible = True
        G_ArbahMa.VisibleIndex = 0
        G_ArbahMa.Width = 140
        ' 
        ' G_ArbahMaAlbayan
        ' 
        G_ArbahMaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_ArbahMaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahMaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahMaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_ArbahMaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahMaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahMaAlbayan.Caption = "البيان - مدين"
        G_ArbahMaAlbayan.FieldName = "ArbahMaAlbayan"
        G_ArbahMaAlbayan.Name = "G_ArbahMaAlbayan"
        G_ArbahMaAlbayan.OptionsColumn.AllowFocus = False
        G_ArbahMaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_ArbahMaAlbayan.OptionsColumn.AllowMove = False
        G_ArbahMaAlbayan.OptionsColumn.AllowShowHide = False
        G_ArbahMaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "ArbahMaAlbayan", "المجموع")})
        G_ArbahMaAlbayan.Visible = True
        G_ArbahMaAlbayan.VisibleIndex = 1
        G_ArbahMaAlbayan.Width = 310
        ' 
        ' G_ArbahDa
        ' 
        G_ArbahDa.AppearanceCell.Options.UseTextOptions = True
        G_ArbahDa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahDa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahDa.AppearanceHeader.Options.UseTextOptions = True
        G_ArbahDa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahDa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahDa.Caption = "القيمة - دائن"
        G_ArbahDa.FieldName = "ArbahDa"
        G_ArbahDa.Name = "G_ArbahDa"
        G_ArbahDa.OptionsColumn.AllowFocus = False
        G_ArbahDa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_ArbahDa.OptionsColumn.AllowMove = False
        G_ArbahDa.OptionsColumn.AllowShowHide = False
        G_ArbahDa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ArbahDa", "{0:n4}")})
        G_ArbahDa.Visible = True
        G_ArbahDa.VisibleIndex = 2
        G_ArbahDa.Width = 140
        ' 
        ' G_ArbahDaAlbayan
        ' 
        G_ArbahDaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_ArbahDaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahDaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahDaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_ArbahDaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_ArbahDaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_ArbahDaAlbayan.Caption = "البيان - دائن"
        G_ArbahDaAlbayan.FieldName = "ArbahDaAlbayan"
        G_ArbahDaAlbayan.Name = "G_ArbahDaAlbayan"
        G_ArbahDaAlbayan.OptionsColumn.AllowFocus = False
        G_ArbahDaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_ArbahDaAlbayan.OptionsColumn.AllowMove = False
        G_ArbahDaAlbayan.OptionsColumn.AllowShowHide = False
        G_ArbahDaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "ArbahDaAlbayan", "المجموع")})
        G_ArbahDaAlbayan.Visible = True
        G_ArbahDaAlbayan.VisibleIndex = 3
        G_ArbahDaAlbayan.Width = 310
        ' 
        ' PageMezania
        ' 
        PageMezania.Appearance.Header.Font = New Font("Segoe UI", 10F)
        PageMezania.Appearance.Header.Options.UseFont = True
        PageMezania.Controls.Add(GridControl3)
        ' 
        ' BalanceSides
        ' 
        BalanceSides.Name = "BalanceSides"
        BalanceSides.Dock = DockStyle.Fill
        BalanceSides.Visible = True
        PageMezania.Controls.Add(BalanceSides)
        PageMezania.Controls.SetChildIndex(BalanceSides, 0)
        PageMezania.ImageOptions.SvgImage = CType(resources.GetObject("PageMezania.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        PageMezania.ImageOptions.SvgImageSize = New Size(18, 18)
        PageMezania.Margin = New Padding(2)
        PageMezania.Name = "PageMezania"
        PageMezania.Size = New Size(1026, 552)
        PageMezania.Text = "الميزانة"
        ' 
        ' GridControl3
        ' 
        GridControl3.Dock = DockStyle.Fill
        GridControl3.Location = New Point(0, 0)
        GridControl3.MainView = GridView3
        GridControl3.Name = "GridControl3"
        GridControl3.Size = New Size(1026, 552)
        GridControl3.TabIndex = 2
        GridControl3.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView3})
        ' 
        ' GridView3
        ' 
        GridView3.Appearance.FooterPanel.Font = New Font("Segoe UI", 10F)
        GridView3.Appearance.FooterPanel.Options.UseFont = True
        GridView3.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView3.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView3.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView3.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10F)
        GridView3.Appearance.HeaderPanel.Options.UseFont = True
        GridView3.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView3.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView3.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView3.Appearance.Row.Font = New Font("Segoe UI", 9F)
        GridView3.Appearance.Row.Options.UseFont = True
        GridView3.AppearancePrint.FooterPanel.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView3.AppearancePrint.FooterPanel.Options.UseFont = True
        GridView3.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        GridView3.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView3.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView3.AppearancePrint.HeaderPanel.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView3.AppearancePrint.HeaderPanel.Options.UseFont = True
        GridView3.AppearancePrint.Row.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        GridView3.AppearancePrint.Row.Options.UseFont = True
        GridView3.ColumnPanelRowHeight = 24
        GridView3.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {G_MezaniaTreeID, G_MezaniaMa, G_MezaniaMaAlbayan, G_MezaniaDa, G_MezaniaDaAlbayan})
        GridView3.FooterPanelHeight = 24
        GridView3.GridControl = GridControl3
        GridView3.GroupRowHeight = 24
        GridView3.Name = "GridView3"
        GridView3.OptionsView.ShowFooter = True
        GridView3.RowHeight = 24
        ' 
        ' G_MezaniaTreeID
        ' 
        G_MezaniaTreeID.Caption = "MezaniaTreeID"
        G_MezaniaTreeID.FieldName = "MezaniaTreeID"
        G_MezaniaTreeID.Name = "G_MezaniaTreeID"
        G_MezaniaTreeID.OptionsColumn.AllowShowHide = False
        ' 
        ' G_MezaniaMa
        ' 
        G_MezaniaMa.AppearanceCell.Options.UseTextOptions = True
        G_MezaniaMa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaMa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaMa.AppearanceHeader.Options.UseTextOptions = True
        G_MezaniaMa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaMa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaMa.Caption = "القيمة - الأصول"
        G_MezaniaMa.FieldName = "MezaniaMa"
        G_MezaniaMa.Name = "G_MezaniaMa"
        G_MezaniaMa.OptionsColumn.AllowFocus = False
        G_MezaniaMa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MezaniaMa.OptionsColumn.AllowMove = False
        G_MezaniaMa.OptionsColumn.AllowShowHide = False
        G_MezaniaMa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MezaniaMa", "{0:n4}")})
        G_MezaniaMa.Visible = True
        G_MezaniaMa.VisibleIndex = 0
        G_MezaniaMa.Width = 140
        ' 
        ' G_MezaniaMaAlbayan
        ' 
        G_MezaniaMaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_MezaniaMaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaMaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaMaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_MezaniaMaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaMaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaMaAlbayan.Caption = "البيان - الأصول"
        G_MezaniaMaAlbayan.FieldName = "MezaniaMaAlbayan"
        G_MezaniaMaAlbayan.Name = "G_MezaniaMaAlbayan"
        G_MezaniaMaAlbayan.OptionsColumn.AllowFocus = False
        G_MezaniaMaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MezaniaMaAlbayan.OptionsColumn.AllowMove = False
        G_MezaniaMaAlbayan.OptionsColumn.AllowShowHide = False
        G_MezaniaMaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MezaniaMaAlbayan", "المجموع")})
        G_MezaniaMaAlbayan.Visible = True
        G_MezaniaMaAlbayan.VisibleIndex = 1
        G_MezaniaMaAlbayan.Width = 310
        ' 
        ' G_MezaniaDa
        ' 
        G_MezaniaDa.AppearanceCell.Options.UseTextOptions = True
        G_MezaniaDa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaDa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaDa.AppearanceHeader.Options.UseTextOptions = True
        G_MezaniaDa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaDa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaDa.Caption = "القيمة - الخصوم"
        G_MezaniaDa.FieldName = "MezaniaDa"
        G_MezaniaDa.Name = "G_MezaniaDa"
        G_MezaniaDa.OptionsColumn.AllowFocus = False
        G_MezaniaDa.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MezaniaDa.OptionsColumn.AllowMove = False
        G_MezaniaDa.OptionsColumn.AllowShowHide = False
        G_MezaniaDa.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MezaniaDa", "{0:n4}")})
        G_MezaniaDa.Visible = True
        G_MezaniaDa.VisibleIndex = 2
        G_MezaniaDa.Width = 140
        ' 
        ' G_MezaniaDaAlbayan
        ' 
        G_MezaniaDaAlbayan.AppearanceCell.Options.UseTextOptions = True
        G_MezaniaDaAlbayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaDaAlbayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaDaAlbayan.AppearanceHeader.Options.UseTextOptions = True
        G_MezaniaDaAlbayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        G_MezaniaDaAlbayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        G_MezaniaDaAlbayan.Caption = "البيان - الخصوم"
        G_MezaniaDaAlbayan.FieldName = "MezaniaDaAlbayan"
        G_MezaniaDaAlbayan.Name = "G_MezaniaDaAlbayan"
        G_MezaniaDaAlbayan.OptionsColumn.AllowFocus = False
        G_MezaniaDaAlbayan.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        G_MezaniaDaAlbayan.OptionsColumn.AllowMove = False
        G_MezaniaDaAlbayan.OptionsColumn.AllowShowHide = False
        G_MezaniaDaAlbayan.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, "MezaniaDaAlbayan", "المجموع")})
        G_MezaniaDaAlbayan.Visible = True
        G_MezaniaDaAlbayan.VisibleIndex = 3
        G_MezaniaDaAlbayan.Width = 310
        ' 
        ' PanelControl1
        ' 
        PanelControl1.Controls.Add(BtnTarhel)
        PanelControl1.Controls.Add(GroupControl1)
        PanelControl1.Controls.Add(BtnPrint)
        PanelControl1.Controls.Add(BtnSearch)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.Location = New Point(0, 594)
        PanelControl1.Margin = New Padding(3, 4, 3, 4)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New Size(1028, 47)
        PanelControl1.TabIndex = 94
        ' 
        ' BtnTarhel
        ' 
        BtnTarhel.Dock = DockStyle.Left
        BtnTarhel.Enabled = False
        BtnTarhel.ImageOptions.SvgImage = CType(resources.GetObject("BtnTarhel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnTarhel.Location = New Point(2, 2)
        BtnTarhel.Name = "BtnTarhel"
        BtnTarhel.Size = New Size(117, 43)
        BtnTarhel.TabIndex = 177
        BtnTarhel.Text = "تدوير الأرصدة "
        BtnTarhel.ToolTip = "ترحيل المنظومة"
        ' 
        ' GroupControl1
        ' 
        GroupControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        GroupControl1.Controls.Add(BranchID)
        GroupControl1.Controls.Add(BranchName)
        GroupControl1.Controls.Add(LabelBranch)
        GroupControl1.Controls.Add(ProjectID)
        GroupControl1.Controls.Add(ProjectName)
        GroupControl1.Controls.Add(LabelProject)
        GroupControl1.Controls.Add(TreeCostID)
        GroupControl1.Controls.Add(TreeCostName)
        GroupControl1.Controls.Add(LabelControl27)
        GroupControl1.Controls.Add(ToDate)
        GroupControl1.Controls.Add(LabelControl2)
        GroupControl1.Controls.Add(LabelControl1)
        GroupControl1.Controls.Add(FromDate)
        GroupControl1.Dock = DockStyle.Fill
        GroupControl1.Location = New Point(2, 2)
        GroupControl1.Margin = New Padding(2)
        GroupControl1.Name = "GroupControl1"
        GroupControl1.ShowCaption = False
        GroupControl1.Size = New Size(904, 43)
        GroupControl1.TabIndex = 103
        ' 
        ' TreeCostID
        ' 
        TreeCostID.EnterMoveNextControl = True
        TreeCostID.Location = New Point(479, 10)
        TreeCostID.Margin = New Padding(9, 8, 9, 8)
        TreeCostID.Name = "TreeCostID"
        TreeCostID.Properties.ReadOnly = True
        TreeCostID.Size = New Size(12, 22)
        TreeCostID.TabIndex = 104
        TreeCostID.TabStop = False
        TreeCostID.ToolTip = "رقم العملية"
        TreeCostID.Visible = False
        ' 
        ' LabelProject
        ' 
        LabelProject.Location = New Point(249, 15)
        LabelProject.Name = "LabelProject"
        LabelProject.Size = New Size(47, 13)
        LabelProject.TabIndex = 90
        LabelProject.Text = "المشروع :"
        LabelProject.Visible = False
        ' 
        ' LabelBranch
        ' 
        LabelBranch.Location = New Point(249, 45)
        LabelBranch.Name = "LabelBranch"
        LabelBranch.Size = New Size(32, 13)
        LabelBranch.TabIndex = 195
        LabelBranch.Text = "الفرع :"
        LabelBranch.Visible = False
        ' 
        ' BranchName
        ' 
        BranchName.Location = New Point(56, 40)
        BranchName.Margin = New Padding(3, 2, 3, 2)
        BranchName.Name = "BranchName"
        BranchName.Properties.Appearance.Options.UseTextOptions = True
        BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        BranchName.RightToLeft = RightToLeft.Yes
        BranchName.Size = New Size(188, 22)
        BranchName.TabIndex = 196
        BranchName.TabStop = False
        BranchName.ToolTip = "فلتر الفرع: فارغ = كل الفروع لمن يملك ذلك، وإلا فرع الجلسة"
        BranchName.Visible = False
        ' 
        ' BranchID
        ' 
        BranchID.EnterMoveNextControl = True
        BranchID.Location = New Point(232, 40)
        BranchID.Margin = New Padding(9, 8, 9, 8)
        BranchID.Name = "BranchID"
        BranchID.Properties.ReadOnly = True
        BranchID.Size = New Size(12, 22)
        BranchID.TabIndex = 197
        BranchID.TabStop = False
        BranchID.Visible = False
        ' 
        ' ProjectName
        ' 
        ProjectName.Location = New Point(56, 10)
        ProjectName.Margin = New Padding(3, 2, 3, 2)
        ProjectName.Name = "ProjectName"
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ProjectName.RightToLeft = RightToLeft.Yes
        ProjectName.Size = New Size(188, 22)
        ProjectName.TabIndex = 91
        ProjectName.TabStop = False
        ProjectName.ToolTip = "المشروع"
        ProjectName.Visible = False
        ' 
        ' ProjectID
        ' 
        ProjectID.EnterMoveNextControl = True
        ProjectID.Location = New Point(232, 10)
        ProjectID.Margin = New Padding(9, 8, 9, 8)
        ProjectID.Name = "ProjectID"
        ProjectID.Properties.ReadOnly = True
        ProjectID.Size = New Size(12, 22)
        ProjectID.TabIndex = 92
        ProjectID.TabStop = False
        ProjectID.Visible = False
        ' 
        ' TreeCostName
        ' 
        TreeCostName.EnterMoveNextControl = True
        TreeCostName.Location = New Point(303, 10)
        TreeCostName.Margin = New Padding(3, 2, 3, 2)
        TreeCostName.Name = "TreeCostName"
        TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        TreeCostName.RightToLeft = RightToLeft.Yes
        TreeCostName.Size = New Size(188, 22)
        TreeCostName.TabIndex = 105
        TreeCostName.TabStop = False
        TreeCostName.Tag = "*"
        ' 
        ' LabelControl27
        ' 
        LabelControl27.Location = New Point(501, 15)
        LabelControl27.Margin = New Padding(3, 2, 3, 2)
        LabelControl27.Name = "LabelControl27"
        LabelControl27.Size = New Size(63, 13)
        LabelControl27.TabIndex = 103
        LabelControl27.Text = "مركز التكلفة :"
        ' 
        ' ToDate
        ' 
        ToDate.EditValue = Nothing
        ToDate.EnterMoveNextControl = True
        ToDate.Location = New Point(570, 10)
        ToDate.Margin = New Padding(3, 2, 3, 2)
        ToDate.Name = "ToDate"
        ToDate.Properties.Appearance.Options.UseFont = True
        ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ToDate.Size = New Size(103, 22)
        ToDate.TabIndex = 100
        ' 
        ' LabelControl2
        ' 
        LabelControl2.Appearance.Options.UseFont = True
        LabelControl2.Location = New Point(847, 15)
        LabelControl2.Margin = New Padding(3, 2, 3, 2)
        LabelControl2.Name = "LabelControl2"
        LabelControl2.Size = New Size(51, 13)
        LabelControl2.TabIndex = 101
        LabelControl2.Text = "من تاريخ :"
        ' 
        ' LabelControl1
        ' 
        LabelControl1.Appearance.Options.UseFont = True
        LabelControl1.Location = New Point(679, 15)
        LabelControl1.Margin = New Padding(3, 2, 3, 2)
        LabelControl1.Name = "LabelControl1"
        LabelControl1.Size = New Size(54, 13)
        LabelControl1.TabIndex = 99
        LabelControl1.Text = "إلي تاريخ :"
        ' 
        ' FromDate
        ' 
        FromDate.EditValue = Nothing
        FromDate.EnterMoveNextControl = True
        FromDate.Location = New Point(739, 10)
        FromDate.Margin = New Padding(3, 2, 3, 2)
        FromDate.Name = "FromDate"
        FromDate.Properties.Appearance.Options.UseFont = True
        FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        FromDate.Size = New Size(103, 22)
        FromDate.TabIndex = 102
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New Point(906, 2)
        BtnPrint.Margin = New Padding(3, 4, 3, 4)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.Enabled = False
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(60, 43)
        BtnPrint.TabIndex = 2
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F2)"
        ' 
        ' BtnSearch
        ' 
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSearch.Location = New Point(966, 2)
        BtnSearch.Margin = New Padding(3, 4, 3, 4)
        BtnSearch.Name = "BtnSearch"
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.Size = New Size(60, 43)
        BtnSearch.TabIndex = 0
        BtnSearch.ToolTip = "بحث"
        ' 
        ' FrmFinalReport
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1028, 641)
        Controls.Add(SideFill)
        Controls.Add(PanelControl1)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Margin = New Padding(3, 2, 3, 2)
        Name = "FrmFinalReport"
        RightToLeft = RightToLeft.Yes
        StartPosition = FormStartPosition.CenterScreen
        Tag = "الحسابات"
        Text = "الحسابات | الحسابات الختامية"
        SideFill.ResumeLayout(False)
        CType(XtraTabControl1, ComponentModel.ISupportInitialize).EndInit()
        XtraTabControl1.ResumeLayout(False)
        PageMotajara.ResumeLayout(False)
        CType(GridControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, ComponentModel.ISupportInitialize).EndInit()
        PageTashgeel.ResumeLayout(False)
        CType(GridControl4, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView4, ComponentModel.ISupportInitialize).EndInit()
        PageMolakhesAldakhl.ResumeLayout(False)
        CType(GridControl5, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView5, ComponentModel.ISupportInitialize).EndInit()
        PageArbah.ResumeLayout(False)
        CType(GridControl2, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView2, ComponentModel.ISupportInitialize).EndInit()
        PageMezania.ResumeLayout(False)
        CType(GridControl3, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView3, ComponentModel.ISupportInitialize).EndInit()
        CType(PanelControl1, ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        CType(GroupControl1, ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        GroupControl1.PerformLayout()
        CType(TreeCostID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchName.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(BranchID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectID.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeaderLayout = New TableLayoutPanel()
        ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        CType(ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        ReportFilterLayout.SuspendLayout()
        ReportDrawerLayout.SuspendLayout()
        ReportResultsHost.SuspendLayout()
        ReportFilterDrawer.SuspendLayout()
        ReportDrawerHeader.SuspendLayout()
        ReportDrawerViewport.SuspendLayout()
        ReportFilterLayout.Name = "ReportFilterLayout"
        ReportFilterLayout.Root = ReportFilterRoot
        ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportFilterLayout.Dock = DockStyle.Top
        ReportFilterLayout.AutoSize = False
        ReportFilterLayout.Size = New Size(840, 82)
        ReportFilterLayout.RightToLeft = RightToLeft.Yes
        ReportFilterLayout.AllowCustomization = False
        ReportFilterLayout.Tag = "220"
        ReportFilterRoot.Name = "ReportFilterRoot"
        ReportFilterRoot.TextVisible = False
        ReportFilterRoot.GroupBordersVisible = False
        ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100.0R}})
        ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 22.0R}})
        ReportQuickFilters.Name = "ReportQuickFilters"
        ReportQuickFilters.Text = ""
        ReportQuickFilters.TextVisible = False
        ReportQuickFilters.GroupBordersVisible = False
        ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 50.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 50.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Absolute, .Width = 140.0R}})
        ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}})
        ReportFilterLayout.Controls.Add(FromDate)
        FromDate.Dock = DockStyle.None
        FromDate.Anchor = AnchorStyles.None
        FromDate.TabIndex = 0
        FromDate.TabStop = True
        ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        ReportLayoutFromDate.Control = FromDate
        ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.Text = "من تاريخ :"
        ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutFromDate.TextToControlDistance = 6
        ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutFromDate.TextSize = New Size(68, 18)
        FromDate.Properties.Appearance.Options.UseTextOptions = True
        FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        FromDate.ToolTip = "من تاريخ"
        FromDate.Visible = True
        ReportFilterLayout.Controls.Add(ToDate)
        ToDate.Dock = DockStyle.None
        ToDate.Anchor = AnchorStyles.None
        ToDate.TabIndex = 1
        ToDate.TabStop = True
        ReportLayoutToDate.Name = "ReportLayoutToDate"
        ReportLayoutToDate.Control = ToDate
        ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.Text = "إلى تاريخ :"
        ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutToDate.TextToControlDistance = 6
        ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutToDate.TextSize = New Size(68, 18)
        ToDate.Properties.Appearance.Options.UseTextOptions = True
        ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        ToDate.ToolTip = "إلى تاريخ"
        ToDate.Visible = True
        ReportFilterLayout.Controls.Add(BtnReportFilters)
        BtnReportFilters.Name = "BtnReportFilters"
        BtnReportFilters.Text = "الفلاتر"
        BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        BtnReportFilters.TabIndex = 2
        BtnReportFilters.TabStop = True
        BtnReportFilters.Size = New Size(126, 41)
        BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        BtnReportFilters.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnReportFilters.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        ReportLayoutFilterButton.Control = BtnReportFilters
        ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFilterButton.TextVisible = False
        ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 2
        ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutFromDate, ReportLayoutToDate, ReportLayoutFilterButton})
        ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        ReportFilterLayout.Controls.Add(ReportAdvancedSummary)
        ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        ReportAdvancedSummary.TabIndex = 3
        ReportLayoutSummary.Name = "ReportLayoutSummary"
        ReportLayoutSummary.Control = ReportAdvancedSummary
        ReportLayoutSummary.TextVisible = False
        ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutSummary.MinSize = New Size(80, 22)
        ReportLayoutSummary.MaxSize = New Size(0, 22)
        ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportQuickFilters, ReportLayoutSummary})
        ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        ReportPrimaryFilters.Text = "سياق الحركة"
        ReportPrimaryFilters.TextVisible = True
        ReportPrimaryFilters.GroupBordersVisible = True
        ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = SizeType.Percent, .Width = 100.0R}})
        ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = SizeType.Absolute, .Height = 34.0R}})
        ReportDrawerLayout.Controls.Add(TreeCostName)
        TreeCostName.Dock = DockStyle.None
        TreeCostName.Anchor = AnchorStyles.None
        TreeCostName.TabIndex = 0
        TreeCostName.TabStop = True
        ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        ReportLayoutTreeCostName.Control = TreeCostName
        ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutTreeCostName.MinSize = New Size(80, 34)
        ReportLayoutTreeCostName.MaxSize = New Size(0, 34)
        ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutTreeCostName.TextToControlDistance = 6
        ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutTreeCostName.TextSize = New Size(88, 18)
        TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        TreeCostName.ToolTip = "مركز التكلفة"
        TreeCostName.Visible = True
        ReportDrawerLayout.Controls.Add(ProjectName)
        ProjectName.Dock = DockStyle.None
        ProjectName.Anchor = AnchorStyles.None
        ProjectName.TabIndex = 1
        ProjectName.TabStop = True
        ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        ReportLayoutProjectName.Control = ProjectName
        ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutProjectName.MinSize = New Size(80, 34)
        ReportLayoutProjectName.MaxSize = New Size(0, 34)
        ReportLayoutProjectName.Text = "المشروع :"
        ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutProjectName.TextToControlDistance = 6
        ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutProjectName.TextSize = New Size(88, 18)
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutProjectName.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutProjectName.OptionsTableLayoutItem.ColumnIndex = 0
        ProjectName.Visible = True
        ReportDrawerLayout.Controls.Add(BranchName)
        BranchName.Dock = DockStyle.None
        BranchName.Anchor = AnchorStyles.None
        BranchName.TabIndex = 2
        BranchName.TabStop = True
        ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        ReportLayoutBranchName.Control = BranchName
        ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutBranchName.MinSize = New Size(80, 34)
        ReportLayoutBranchName.MaxSize = New Size(0, 34)
        ReportLayoutBranchName.Text = "الفرع :"
        ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutBranchName.TextToControlDistance = 6
        ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        ReportLayoutBranchName.TextSize = New Size(88, 18)
        BranchName.Properties.Appearance.Options.UseTextOptions = True
        BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 2
        ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        BranchName.Visible = True
        ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportLayoutTreeCostName, ReportLayoutProjectName, ReportLayoutBranchName})
        ReportDrawerSpace.Name = "ReportDrawerSpace"
        ReportDrawerSpace.AllowHotTrack = False
        ReportDrawerSpace.Size = New Size(360, 10)
        ReportDrawerRoot.Name = "ReportDrawerRoot"
        ReportDrawerRoot.Text = ""
        ReportDrawerRoot.TextVisible = False
        ReportDrawerRoot.GroupBordersVisible = False
        ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {ReportPrimaryFilters, ReportDrawerSpace})
        ReportDrawerLayout.Name = "ReportDrawerLayout"
        ReportDrawerLayout.Root = ReportDrawerRoot
        ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportDrawerLayout.AllowCustomization = False
        ReportDrawerLayout.AutoScroll = False
        ReportDrawerLayout.AutoSize = True
        ReportDrawerLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ReportDrawerLayout.RightToLeft = RightToLeft.Yes
        ReportDrawerLayout.Dock = DockStyle.Top
        ReportDrawerLayout.Size = New Size(360, 337)
        ReportDrawerViewport.Name = "ReportDrawerViewport"
        ReportDrawerViewport.AutoScroll = True
        ReportDrawerViewport.RightToLeft = RightToLeft.No
        ReportDrawerViewport.Dock = DockStyle.Fill
        ReportDrawerViewport.Size = New Size(368, 337)
        ReportDrawerViewport.Controls.Add(ReportDrawerLayout)
        ReportDrawerTitle.Name = "ReportDrawerTitle"
        ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ReportDrawerTitle.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        ReportDrawerTitle.Appearance.Options.UseFont = True
        ReportDrawerTitle.Anchor = AnchorStyles.Right
        ReportDrawerTitle.Margin = New Padding(0)
        ReportDrawerTitle.Padding = New Padding(0)
        ReportDrawerTitle.Text = "فلاتر التقرير"
        ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnPinReportFilters.Name = "BtnPinReportFilters"
        BtnPinReportFilters.Text = ""
        BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        BtnPinReportFilters.Dock = DockStyle.Fill
        BtnPinReportFilters.Margin = New Padding(6, 2, 0, 2)
        BtnPinReportFilters.Size = New Size(28, 28)
        BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPinReportFilters.ImageOptions.SvgImageSize = New Size(16, 16)
        BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        ReportDrawerHeaderLayout.Dock = DockStyle.Fill
        ReportDrawerHeaderLayout.RightToLeft = RightToLeft.Yes
        ReportDrawerHeaderLayout.Padding = New Padding(8, 0, 8, 0)
        ReportDrawerHeaderLayout.Margin = New Padding(0)
        ReportDrawerHeaderLayout.ColumnCount = 3
        ReportDrawerHeaderLayout.RowCount = 1
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 34.0F))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ReportDrawerHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ReportDrawerHeaderLayout.Controls.Add(ReportDrawerTitle, 0, 0)
        ReportDrawerHeaderLayout.Controls.Add(BtnPinReportFilters, 1, 0)
        ReportDrawerHeader.Name = "ReportDrawerHeader"
        ReportDrawerHeader.RightToLeft = RightToLeft.Yes
        ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportDrawerHeader.Dock = DockStyle.Top
        ReportDrawerHeader.Size = New Size(368, 32)
        ReportDrawerHeader.Controls.Add(ReportDrawerHeaderLayout)
        ReportFilterDrawer.Name = "ReportFilterDrawer"
        ReportFilterDrawer.RightToLeft = RightToLeft.Yes
        ReportFilterDrawer.Dock = DockStyle.Left
        ReportFilterDrawer.Size = New Size(384, 384)
        ReportFilterDrawer.Padding = New Padding(8, 8, 8, 8)
        ReportFilterDrawer.Visible = False
        ReportFilterDrawer.Controls.Add(ReportDrawerViewport)
        ReportFilterDrawer.Controls.Add(ReportDrawerHeader)
        ReportResultsHost.Name = "ReportResultsHost"
        ReportResultsHost.RightToLeft = RightToLeft.Yes
        ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportResultsHost.Dock = DockStyle.Fill
        ReportResultsHost.Size = New Size(840, 400)
        ReportResultsHost.Padding = New Padding(16, 16, 16, 16)
        ReportResultsHost.Controls.Add(SideFill)
        SideFill.Dock = DockStyle.Fill
        SideFill.Visible = True
        ReportResultsHost.Controls.Add(ReportFilterDrawer)
        PanelControl1.Dock = DockStyle.Bottom
        PanelControl1.MinimumSize = New Size(0, 45)
        PanelControl1.MaximumSize = New Size(0, 45)
        PanelControl1.Height = 45
        BtnSearch.Visible = True
        BtnSearch.Dock = DockStyle.Right
        BtnSearch.Size = New Size(90, 41)
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnSearch.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnSearch.Text = "بحث"
        BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnSearch.ImageOptions.ImageToTextIndent = 6
        BtnSearch.ToolTip = "بحث"
        BtnPrint.Visible = True
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.Size = New Size(96, 41)
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnPrint.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnPrint.Text = "طباعة"
        BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnPrint.ImageOptions.ImageToTextIndent = 6
        BtnPrint.ToolTip = "طباعة (F2)"
        BtnTarhel.Visible = True
        BtnTarhel.Dock = DockStyle.Right
        BtnTarhel.Size = New Size(132, 41)
        BtnTarhel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnTarhel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        BtnTarhel.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnTarhel.Text = "تدوير الأرصدة"
        BtnTarhel.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnTarhel.ImageOptions.ImageToTextIndent = 6
        BtnTarhel.ToolTip = "تدوير الأرصدة"
        PanelControl1.Controls.SetChildIndex(BtnSearch, 2)
        PanelControl1.Controls.SetChildIndex(BtnPrint, 1)
        PanelControl1.Controls.SetChildIndex(BtnTarhel, 0)
        GroupControl1.Visible = False
        GroupControl1.Dock = DockStyle.None
        GroupControl1.Size = New Size(1, 1)
        Controls.Add(ReportFilterLayout)
        Controls.Add(ReportResultsHost)
        Controls.SetChildIndex(ReportFilterLayout, 1)
        Controls.SetChildIndex(ReportResultsHost, 0)
        PanelControl1.SendToBack()
        IconOptions.Image = My.Resources.Resources.OS_png
        Font = New Font("Segoe UI", 9F)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        KeyPreview = True
        MinimumSize = New Size(640, 400)
        ClientSize = New Size(840, 540)
        CType(ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        ReportDrawerViewport.ResumeLayout(False)
        ReportDrawerHeader.ResumeLayout(False)
        ReportFilterDrawer.ResumeLayout(False)
        ReportResultsHost.ResumeLayout(False)
        ReportDrawerLayout.ResumeLayout(False)
        ReportDrawerLayout.PerformLayout()
        ReportFilterLayout.ResumeLayout(False)
        WindowState = FormWindowState.Maximized
        MinimumSize = New Size(920, 560)
        ResumeLayout(False)
    End Sub

End Class
