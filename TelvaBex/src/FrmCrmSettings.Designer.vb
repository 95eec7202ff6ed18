<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCrmSettings
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmSettings))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GeneralPage = New DevExpress.XtraTab.XtraTabPage()
        Me.GeneralHint = New DevExpress.XtraEditors.LabelControl()
        Me.GeneralTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LblStaleDays = New DevExpress.XtraEditors.LabelControl()
        Me.StaleDaysSpin = New DevExpress.XtraEditors.SpinEdit()
        Me.LblVisitProof = New DevExpress.XtraEditors.LabelControl()
        Me.VisitProofCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.LblMatchMeters = New DevExpress.XtraEditors.LabelControl()
        Me.MatchMetersSpin = New DevExpress.XtraEditors.SpinEdit()
        Me.LblCreditDays = New DevExpress.XtraEditors.LabelControl()
        Me.CreditDaysSpin = New DevExpress.XtraEditors.SpinEdit()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.StagesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.StagesGrid = New DevExpress.XtraGrid.GridControl()
        Me.StagesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColStage_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStage_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStage_SortOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStage_ColorKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStage_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SourcesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.SourcesGrid = New DevExpress.XtraGrid.GridControl()
        Me.SourcesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColSrc_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSrc_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSrc_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ActivitiesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ActivityTypesGrid = New DevExpress.XtraGrid.GridControl()
        Me.ActivityTypesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColAct_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAct_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAct_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LostReasonsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.LostReasonsGrid = New DevExpress.XtraGrid.GridControl()
        Me.LostReasonsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColLost_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColLost_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColLost_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CategoriesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.CategoriesGrid = New DevExpress.XtraGrid.GridControl()
        Me.CategoriesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColCat_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCat_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCat_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TagsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.TagsGrid = New DevExpress.XtraGrid.GridControl()
        Me.TagsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColTag_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTag_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTag_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TemplatesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.TemplatesHint = New DevExpress.XtraEditors.LabelControl()
        Me.TemplatesGrid = New DevExpress.XtraGrid.GridControl()
        Me.TemplatesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColTpl_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTpl_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTpl_Body = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTpl_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FieldsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.FieldsGrid = New DevExpress.XtraGrid.GridControl()
        Me.FieldsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColFld_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColFld_EntityKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColFld_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColFld_FieldType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColFld_Choices = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColFld_Archived = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TeamPage = New DevExpress.XtraTab.XtraTabPage()
        Me.UsersGrid = New DevExpress.XtraGrid.GridControl()
        Me.UsersView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColUsr_UserNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_UserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_TeamId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_RoleCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_CanAmounts = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_CanExport = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_CanSend = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_CanArchive = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_CanAssign = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUsr_Enabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSaveGeneral = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEdit = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArchive = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnUp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDown = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.ShowArchivedCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.GeneralPage.SuspendLayout()
        Me.GeneralTable.SuspendLayout()
        CType(Me.StaleDaysSpin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VisitProofCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MatchMetersSpin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CreditDaysSpin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.StagesPage.SuspendLayout()
        CType(Me.StagesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StagesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SourcesPage.SuspendLayout()
        CType(Me.SourcesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourcesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActivitiesPage.SuspendLayout()
        CType(Me.ActivityTypesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActivityTypesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LostReasonsPage.SuspendLayout()
        CType(Me.LostReasonsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LostReasonsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CategoriesPage.SuspendLayout()
        CType(Me.CategoriesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CategoriesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TagsPage.SuspendLayout()
        CType(Me.TagsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TagsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TemplatesPage.SuspendLayout()
        CType(Me.TemplatesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemplatesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FieldsPage.SuspendLayout()
        CType(Me.FieldsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FieldsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TeamPage.SuspendLayout()
        CType(Me.UsersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UsersView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0F, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "الإعدادات"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "قوائم علاقات العملاء وصلاحيات الفريق — التعديل لمدير الفريق، والسجل المؤرشف يبقى محفوظًا."
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'GeneralPage
        '
        Me.GeneralPage.Name = "GeneralPage"
        Me.GeneralPage.Text = "عام"
        Me.GeneralPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabGeneralSvg"))))
        Me.GeneralPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GeneralHint
        '
        Me.GeneralHint.Name = "GeneralHint"
        Me.GeneralHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.GeneralHint.Height = 30
        Me.GeneralHint.Padding = New System.Windows.Forms.Padding(10, 4, 10, 2)
        Me.GeneralHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.GeneralHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GeneralHint.Appearance.Options.UseTextOptions = True
        Me.GeneralHint.Text = "القيمة 0 تعطّل الإعداد: 0 أيام بلا تنبيه، و0 يوم ائتمان = بلا موعد محدد."
        '
        'GeneralTable
        '
        Me.GeneralTable.Name = "GeneralTable"
        Me.GeneralTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.GeneralTable.Height = 182
        Me.GeneralTable.Padding = New System.Windows.Forms.Padding(10, 6, 10, 4)
        Me.GeneralTable.ColumnCount = 2
        Me.GeneralTable.RowCount = 5
        Me.GeneralTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 320.0F))
        Me.GeneralTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.GeneralTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0F))
        Me.GeneralTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0F))
        Me.GeneralTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0F))
        Me.GeneralTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0F))
        Me.GeneralTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'LblStaleDays
        '
        Me.LblStaleDays.Name = "LblStaleDays"
        Me.LblStaleDays.Text = "تنبيه المدير بعد (أيام) بلا خطوة قادمة :"
        Me.LblStaleDays.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblStaleDays.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblStaleDays.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblStaleDays.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblStaleDays.Appearance.Options.UseTextOptions = True
        '
        'StaleDaysSpin
        '
        Me.StaleDaysSpin.Name = "StaleDaysSpin"
        Me.StaleDaysSpin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StaleDaysSpin.Properties.IsFloatValue = False
        Me.StaleDaysSpin.Properties.MinValue = 0D
        Me.StaleDaysSpin.Properties.MaxValue = 90D
        Me.StaleDaysSpin.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'LblVisitProof
        '
        Me.LblVisitProof.Name = "LblVisitProof"
        Me.LblVisitProof.Text = "تفعيل إثبات الزيارة من الهاتف :"
        Me.LblVisitProof.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblVisitProof.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblVisitProof.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblVisitProof.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblVisitProof.Appearance.Options.UseTextOptions = True
        '
        'VisitProofCheck
        '
        Me.VisitProofCheck.Name = "VisitProofCheck"
        Me.VisitProofCheck.Text = "مفعّل"
        Me.VisitProofCheck.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'LblMatchMeters
        '
        Me.LblMatchMeters.Name = "LblMatchMeters"
        Me.LblMatchMeters.Text = "مسافة المطابقة (متر) :"
        Me.LblMatchMeters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblMatchMeters.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblMatchMeters.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblMatchMeters.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblMatchMeters.Appearance.Options.UseTextOptions = True
        '
        'MatchMetersSpin
        '
        Me.MatchMetersSpin.Name = "MatchMetersSpin"
        Me.MatchMetersSpin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MatchMetersSpin.Properties.IsFloatValue = False
        Me.MatchMetersSpin.Properties.MinValue = 50D
        Me.MatchMetersSpin.Properties.MaxValue = 5000D
        Me.MatchMetersSpin.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'LblCreditDays
        '
        Me.LblCreditDays.Name = "LblCreditDays"
        Me.LblCreditDays.Text = "أيام الائتمان الافتراضية :"
        Me.LblCreditDays.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCreditDays.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCreditDays.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCreditDays.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCreditDays.Appearance.Options.UseTextOptions = True
        '
        'CreditDaysSpin
        '
        Me.CreditDaysSpin.Name = "CreditDaysSpin"
        Me.CreditDaysSpin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CreditDaysSpin.Properties.IsFloatValue = False
        Me.CreditDaysSpin.Properties.MinValue = 0D
        Me.CreditDaysSpin.Properties.MaxValue = 365D
        Me.CreditDaysSpin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GeneralTable.Controls.Add(Me.LblStaleDays, 0, 0)
        Me.GeneralTable.Controls.Add(Me.StaleDaysSpin, 1, 0)
        Me.GeneralTable.Controls.Add(Me.LblVisitProof, 0, 1)
        Me.GeneralTable.Controls.Add(Me.VisitProofCheck, 1, 1)
        Me.GeneralTable.Controls.Add(Me.LblMatchMeters, 0, 2)
        Me.GeneralTable.Controls.Add(Me.MatchMetersSpin, 1, 2)
        Me.GeneralTable.Controls.Add(Me.LblCreditDays, 0, 3)
        Me.GeneralTable.Controls.Add(Me.CreditDaysSpin, 1, 3)
        Me.GeneralPage.Controls.Add(Me.GeneralTable)
        Me.GeneralPage.Controls.Add(Me.GeneralHint)
        '
        'StagesPage
        '
        Me.StagesPage.Name = "StagesPage"
        Me.StagesPage.Text = "المراحل"
        Me.StagesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabStagesSvg"))))
        Me.StagesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'StagesGrid
        '
        Me.StagesGrid.Name = "StagesGrid"
        Me.StagesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StagesGrid.MainView = Me.StagesView
        Me.StagesGrid.ViewCollection.Add(Me.StagesView)
        '
        'StagesView
        '
        Me.StagesView.Name = "StagesView"
        Me.StagesView.GridControl = Me.StagesGrid
        Me.StagesView.OptionsBehavior.AutoPopulateColumns = False
        Me.StagesView.OptionsBehavior.Editable = False
        Me.StagesView.OptionsView.ShowGroupPanel = False
        Me.StagesView.OptionsView.ShowIndicator = False
        Me.StagesView.OptionsView.ColumnAutoWidth = True
        Me.StagesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.StagesView.OptionsCustomization.AllowGroup = False
        '
        'ColStage_Id
        '
        Me.ColStage_Id.Name = "ColStage_Id"
        Me.ColStage_Id.FieldName = "ID"
        Me.ColStage_Id.Visible = False
        '
        'ColStage_Name
        '
        Me.ColStage_Name.Name = "ColStage_Name"
        Me.ColStage_Name.FieldName = "Name"
        Me.ColStage_Name.Caption = "الاسم"
        Me.ColStage_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColStage_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStage_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStage_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStage_Name.Visible = True
        Me.ColStage_Name.VisibleIndex = 0
        Me.ColStage_Name.Width = 260
        Me.ColStage_Name.MinWidth = 150
        '
        'ColStage_SortOrder
        '
        Me.ColStage_SortOrder.Name = "ColStage_SortOrder"
        Me.ColStage_SortOrder.FieldName = "SortOrder"
        Me.ColStage_SortOrder.Caption = "الترتيب"
        Me.ColStage_SortOrder.AppearanceCell.Options.UseTextOptions = True
        Me.ColStage_SortOrder.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStage_SortOrder.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStage_SortOrder.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStage_SortOrder.Visible = True
        Me.ColStage_SortOrder.VisibleIndex = 1
        Me.ColStage_SortOrder.Width = 90
        Me.ColStage_SortOrder.MinWidth = 70
        '
        'ColStage_ColorKey
        '
        Me.ColStage_ColorKey.Name = "ColStage_ColorKey"
        Me.ColStage_ColorKey.FieldName = "ColorKey"
        Me.ColStage_ColorKey.Caption = "اللون"
        Me.ColStage_ColorKey.AppearanceCell.Options.UseTextOptions = True
        Me.ColStage_ColorKey.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStage_ColorKey.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStage_ColorKey.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStage_ColorKey.Visible = True
        Me.ColStage_ColorKey.VisibleIndex = 2
        Me.ColStage_ColorKey.Width = 90
        Me.ColStage_ColorKey.MinWidth = 80
        '
        'ColStage_Archived
        '
        Me.ColStage_Archived.Name = "ColStage_Archived"
        Me.ColStage_Archived.FieldName = "Archived"
        Me.ColStage_Archived.Caption = "مؤرشف"
        Me.ColStage_Archived.Visible = False
        Me.StagesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColStage_Id, Me.ColStage_Name, Me.ColStage_SortOrder, Me.ColStage_ColorKey, Me.ColStage_Archived})
        Me.StagesPage.Controls.Add(Me.StagesGrid)
        '
        'SourcesPage
        '
        Me.SourcesPage.Name = "SourcesPage"
        Me.SourcesPage.Text = "المصادر"
        Me.SourcesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabSourcesSvg"))))
        Me.SourcesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'SourcesGrid
        '
        Me.SourcesGrid.Name = "SourcesGrid"
        Me.SourcesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SourcesGrid.MainView = Me.SourcesView
        Me.SourcesGrid.ViewCollection.Add(Me.SourcesView)
        '
        'SourcesView
        '
        Me.SourcesView.Name = "SourcesView"
        Me.SourcesView.GridControl = Me.SourcesGrid
        Me.SourcesView.OptionsBehavior.AutoPopulateColumns = False
        Me.SourcesView.OptionsBehavior.Editable = False
        Me.SourcesView.OptionsView.ShowGroupPanel = False
        Me.SourcesView.OptionsView.ShowIndicator = False
        Me.SourcesView.OptionsView.ColumnAutoWidth = True
        Me.SourcesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.SourcesView.OptionsCustomization.AllowGroup = False
        '
        'ColSrc_Id
        '
        Me.ColSrc_Id.Name = "ColSrc_Id"
        Me.ColSrc_Id.FieldName = "ID"
        Me.ColSrc_Id.Visible = False
        '
        'ColSrc_Name
        '
        Me.ColSrc_Name.Name = "ColSrc_Name"
        Me.ColSrc_Name.FieldName = "Name"
        Me.ColSrc_Name.Caption = "المصدر"
        Me.ColSrc_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColSrc_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSrc_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSrc_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSrc_Name.Visible = True
        Me.ColSrc_Name.VisibleIndex = 0
        Me.ColSrc_Name.Width = 300
        Me.ColSrc_Name.MinWidth = 180
        '
        'ColSrc_Archived
        '
        Me.ColSrc_Archived.Name = "ColSrc_Archived"
        Me.ColSrc_Archived.FieldName = "Archived"
        Me.ColSrc_Archived.Caption = "مؤرشف"
        Me.ColSrc_Archived.Visible = False
        Me.SourcesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColSrc_Id, Me.ColSrc_Name, Me.ColSrc_Archived})
        Me.SourcesPage.Controls.Add(Me.SourcesGrid)
        '
        'ActivitiesPage
        '
        Me.ActivitiesPage.Name = "ActivitiesPage"
        Me.ActivitiesPage.Text = "أنواع المتابعة"
        Me.ActivitiesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabActivityTypesSvg"))))
        Me.ActivitiesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'ActivityTypesGrid
        '
        Me.ActivityTypesGrid.Name = "ActivityTypesGrid"
        Me.ActivityTypesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ActivityTypesGrid.MainView = Me.ActivityTypesView
        Me.ActivityTypesGrid.ViewCollection.Add(Me.ActivityTypesView)
        '
        'ActivityTypesView
        '
        Me.ActivityTypesView.Name = "ActivityTypesView"
        Me.ActivityTypesView.GridControl = Me.ActivityTypesGrid
        Me.ActivityTypesView.OptionsBehavior.AutoPopulateColumns = False
        Me.ActivityTypesView.OptionsBehavior.Editable = False
        Me.ActivityTypesView.OptionsView.ShowGroupPanel = False
        Me.ActivityTypesView.OptionsView.ShowIndicator = False
        Me.ActivityTypesView.OptionsView.ColumnAutoWidth = True
        Me.ActivityTypesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ActivityTypesView.OptionsCustomization.AllowGroup = False
        '
        'ColAct_Id
        '
        Me.ColAct_Id.Name = "ColAct_Id"
        Me.ColAct_Id.FieldName = "ID"
        Me.ColAct_Id.Visible = False
        '
        'ColAct_Name
        '
        Me.ColAct_Name.Name = "ColAct_Name"
        Me.ColAct_Name.FieldName = "Name"
        Me.ColAct_Name.Caption = "نوع المتابعة"
        Me.ColAct_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColAct_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAct_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColAct_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColAct_Name.Visible = True
        Me.ColAct_Name.VisibleIndex = 0
        Me.ColAct_Name.Width = 300
        Me.ColAct_Name.MinWidth = 180
        '
        'ColAct_Archived
        '
        Me.ColAct_Archived.Name = "ColAct_Archived"
        Me.ColAct_Archived.FieldName = "Archived"
        Me.ColAct_Archived.Caption = "مؤرشف"
        Me.ColAct_Archived.Visible = False
        Me.ActivityTypesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColAct_Id, Me.ColAct_Name, Me.ColAct_Archived})
        Me.ActivitiesPage.Controls.Add(Me.ActivityTypesGrid)
        '
        'LostReasonsPage
        '
        Me.LostReasonsPage.Name = "LostReasonsPage"
        Me.LostReasonsPage.Text = "أسباب الخسارة"
        Me.LostReasonsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabLostReasonsSvg"))))
        Me.LostReasonsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'LostReasonsGrid
        '
        Me.LostReasonsGrid.Name = "LostReasonsGrid"
        Me.LostReasonsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LostReasonsGrid.MainView = Me.LostReasonsView
        Me.LostReasonsGrid.ViewCollection.Add(Me.LostReasonsView)
        '
        'LostReasonsView
        '
        Me.LostReasonsView.Name = "LostReasonsView"
        Me.LostReasonsView.GridControl = Me.LostReasonsGrid
        Me.LostReasonsView.OptionsBehavior.AutoPopulateColumns = False
        Me.LostReasonsView.OptionsBehavior.Editable = False
        Me.LostReasonsView.OptionsView.ShowGroupPanel = False
        Me.LostReasonsView.OptionsView.ShowIndicator = False
        Me.LostReasonsView.OptionsView.ColumnAutoWidth = True
        Me.LostReasonsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.LostReasonsView.OptionsCustomization.AllowGroup = False
        '
        'ColLost_Id
        '
        Me.ColLost_Id.Name = "ColLost_Id"
        Me.ColLost_Id.FieldName = "ID"
        Me.ColLost_Id.Visible = False
        '
        'ColLost_Name
        '
        Me.ColLost_Name.Name = "ColLost_Name"
        Me.ColLost_Name.FieldName = "Name"
        Me.ColLost_Name.Caption = "السبب"
        Me.ColLost_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColLost_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColLost_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColLost_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColLost_Name.Visible = True
        Me.ColLost_Name.VisibleIndex = 0
        Me.ColLost_Name.Width = 300
        Me.ColLost_Name.MinWidth = 180
        '
        'ColLost_Archived
        '
        Me.ColLost_Archived.Name = "ColLost_Archived"
        Me.ColLost_Archived.FieldName = "Archived"
        Me.ColLost_Archived.Caption = "مؤرشف"
        Me.ColLost_Archived.Visible = False
        Me.LostReasonsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColLost_Id, Me.ColLost_Name, Me.ColLost_Archived})
        Me.LostReasonsPage.Controls.Add(Me.LostReasonsGrid)
        '
        'CategoriesPage
        '
        Me.CategoriesPage.Name = "CategoriesPage"
        Me.CategoriesPage.Text = "تصنيفات الخدمة"
        Me.CategoriesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabCategoriesSvg"))))
        Me.CategoriesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'CategoriesGrid
        '
        Me.CategoriesGrid.Name = "CategoriesGrid"
        Me.CategoriesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CategoriesGrid.MainView = Me.CategoriesView
        Me.CategoriesGrid.ViewCollection.Add(Me.CategoriesView)
        '
        'CategoriesView
        '
        Me.CategoriesView.Name = "CategoriesView"
        Me.CategoriesView.GridControl = Me.CategoriesGrid
        Me.CategoriesView.OptionsBehavior.AutoPopulateColumns = False
        Me.CategoriesView.OptionsBehavior.Editable = False
        Me.CategoriesView.OptionsView.ShowGroupPanel = False
        Me.CategoriesView.OptionsView.ShowIndicator = False
        Me.CategoriesView.OptionsView.ColumnAutoWidth = True
        Me.CategoriesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.CategoriesView.OptionsCustomization.AllowGroup = False
        '
        'ColCat_Id
        '
        Me.ColCat_Id.Name = "ColCat_Id"
        Me.ColCat_Id.FieldName = "ID"
        Me.ColCat_Id.Visible = False
        '
        'ColCat_Name
        '
        Me.ColCat_Name.Name = "ColCat_Name"
        Me.ColCat_Name.FieldName = "Name"
        Me.ColCat_Name.Caption = "التصنيف"
        Me.ColCat_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColCat_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCat_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCat_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCat_Name.Visible = True
        Me.ColCat_Name.VisibleIndex = 0
        Me.ColCat_Name.Width = 300
        Me.ColCat_Name.MinWidth = 180
        '
        'ColCat_Archived
        '
        Me.ColCat_Archived.Name = "ColCat_Archived"
        Me.ColCat_Archived.FieldName = "Archived"
        Me.ColCat_Archived.Caption = "مؤرشف"
        Me.ColCat_Archived.Visible = False
        Me.CategoriesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColCat_Id, Me.ColCat_Name, Me.ColCat_Archived})
        Me.CategoriesPage.Controls.Add(Me.CategoriesGrid)
        '
        'TagsPage
        '
        Me.TagsPage.Name = "TagsPage"
        Me.TagsPage.Text = "الوسوم"
        Me.TagsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabTagsSvg"))))
        Me.TagsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'TagsGrid
        '
        Me.TagsGrid.Name = "TagsGrid"
        Me.TagsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TagsGrid.MainView = Me.TagsView
        Me.TagsGrid.ViewCollection.Add(Me.TagsView)
        '
        'TagsView
        '
        Me.TagsView.Name = "TagsView"
        Me.TagsView.GridControl = Me.TagsGrid
        Me.TagsView.OptionsBehavior.AutoPopulateColumns = False
        Me.TagsView.OptionsBehavior.Editable = False
        Me.TagsView.OptionsView.ShowGroupPanel = False
        Me.TagsView.OptionsView.ShowIndicator = False
        Me.TagsView.OptionsView.ColumnAutoWidth = True
        Me.TagsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TagsView.OptionsCustomization.AllowGroup = False
        '
        'ColTag_Id
        '
        Me.ColTag_Id.Name = "ColTag_Id"
        Me.ColTag_Id.FieldName = "ID"
        Me.ColTag_Id.Visible = False
        '
        'ColTag_Name
        '
        Me.ColTag_Name.Name = "ColTag_Name"
        Me.ColTag_Name.FieldName = "Name"
        Me.ColTag_Name.Caption = "الوسم"
        Me.ColTag_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColTag_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColTag_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColTag_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColTag_Name.Visible = True
        Me.ColTag_Name.VisibleIndex = 0
        Me.ColTag_Name.Width = 300
        Me.ColTag_Name.MinWidth = 180
        '
        'ColTag_Archived
        '
        Me.ColTag_Archived.Name = "ColTag_Archived"
        Me.ColTag_Archived.FieldName = "Archived"
        Me.ColTag_Archived.Caption = "مؤرشف"
        Me.ColTag_Archived.Visible = False
        Me.TagsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColTag_Id, Me.ColTag_Name, Me.ColTag_Archived})
        Me.TagsPage.Controls.Add(Me.TagsGrid)
        '
        'TemplatesPage
        '
        Me.TemplatesPage.Name = "TemplatesPage"
        Me.TemplatesPage.Text = "القوالب"
        Me.TemplatesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabTemplatesSvg"))))
        Me.TemplatesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'TemplatesHint
        '
        Me.TemplatesHint.Name = "TemplatesHint"
        Me.TemplatesHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.TemplatesHint.Height = 30
        Me.TemplatesHint.Padding = New System.Windows.Forms.Padding(10, 4, 10, 2)
        Me.TemplatesHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TemplatesHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TemplatesHint.Appearance.Options.UseTextOptions = True
        Me.TemplatesHint.Text = "رموز يُستبدل نصها تلقائيًا عند الإرسال: {الاسم} {الموظف} {المنشأة} {الموضوع} {الموعد}"
        '
        'TemplatesGrid
        '
        Me.TemplatesGrid.Name = "TemplatesGrid"
        Me.TemplatesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TemplatesGrid.MainView = Me.TemplatesView
        Me.TemplatesGrid.ViewCollection.Add(Me.TemplatesView)
        '
        'TemplatesView
        '
        Me.TemplatesView.Name = "TemplatesView"
        Me.TemplatesView.GridControl = Me.TemplatesGrid
        Me.TemplatesView.OptionsBehavior.AutoPopulateColumns = False
        Me.TemplatesView.OptionsBehavior.Editable = False
        Me.TemplatesView.OptionsView.ShowGroupPanel = False
        Me.TemplatesView.OptionsView.ShowIndicator = False
        Me.TemplatesView.OptionsView.ColumnAutoWidth = True
        Me.TemplatesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TemplatesView.OptionsCustomization.AllowGroup = False
        '
        'ColTpl_Id
        '
        Me.ColTpl_Id.Name = "ColTpl_Id"
        Me.ColTpl_Id.FieldName = "ID"
        Me.ColTpl_Id.Visible = False
        '
        'ColTpl_Name
        '
        Me.ColTpl_Name.Name = "ColTpl_Name"
        Me.ColTpl_Name.FieldName = "Name"
        Me.ColTpl_Name.Caption = "اسم القالب"
        Me.ColTpl_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColTpl_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColTpl_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColTpl_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColTpl_Name.Visible = True
        Me.ColTpl_Name.VisibleIndex = 0
        Me.ColTpl_Name.Width = 220
        Me.ColTpl_Name.MinWidth = 140
        '
        'ColTpl_Body
        '
        Me.ColTpl_Body.Name = "ColTpl_Body"
        Me.ColTpl_Body.FieldName = "Body"
        Me.ColTpl_Body.Caption = "نص القالب"
        Me.ColTpl_Body.AppearanceCell.Options.UseTextOptions = True
        Me.ColTpl_Body.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColTpl_Body.AppearanceHeader.Options.UseTextOptions = True
        Me.ColTpl_Body.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColTpl_Body.Visible = True
        Me.ColTpl_Body.VisibleIndex = 1
        Me.ColTpl_Body.Width = 480
        Me.ColTpl_Body.MinWidth = 260
        '
        'ColTpl_Archived
        '
        Me.ColTpl_Archived.Name = "ColTpl_Archived"
        Me.ColTpl_Archived.FieldName = "Archived"
        Me.ColTpl_Archived.Caption = "مؤرشف"
        Me.ColTpl_Archived.Visible = False
        Me.TemplatesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColTpl_Id, Me.ColTpl_Name, Me.ColTpl_Body, Me.ColTpl_Archived})
        Me.TemplatesPage.Controls.Add(Me.TemplatesGrid)
        Me.TemplatesPage.Controls.Add(Me.TemplatesHint)
        '
        'FieldsPage
        '
        Me.FieldsPage.Name = "FieldsPage"
        Me.FieldsPage.Text = "الحقول الإضافية"
        Me.FieldsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabFieldsSvg"))))
        Me.FieldsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'FieldsGrid
        '
        Me.FieldsGrid.Name = "FieldsGrid"
        Me.FieldsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FieldsGrid.MainView = Me.FieldsView
        Me.FieldsGrid.ViewCollection.Add(Me.FieldsView)
        '
        'FieldsView
        '
        Me.FieldsView.Name = "FieldsView"
        Me.FieldsView.GridControl = Me.FieldsGrid
        Me.FieldsView.OptionsBehavior.AutoPopulateColumns = False
        Me.FieldsView.OptionsBehavior.Editable = False
        Me.FieldsView.OptionsView.ShowGroupPanel = False
        Me.FieldsView.OptionsView.ShowIndicator = False
        Me.FieldsView.OptionsView.ColumnAutoWidth = True
        Me.FieldsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.FieldsView.OptionsCustomization.AllowGroup = False
        '
        'ColFld_Id
        '
        Me.ColFld_Id.Name = "ColFld_Id"
        Me.ColFld_Id.FieldName = "ID"
        Me.ColFld_Id.Visible = False
        '
        'ColFld_EntityKind
        '
        Me.ColFld_EntityKind.Name = "ColFld_EntityKind"
        Me.ColFld_EntityKind.FieldName = "EntityKind"
        Me.ColFld_EntityKind.Caption = "نوع السجل"
        Me.ColFld_EntityKind.AppearanceCell.Options.UseTextOptions = True
        Me.ColFld_EntityKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_EntityKind.AppearanceHeader.Options.UseTextOptions = True
        Me.ColFld_EntityKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_EntityKind.Visible = True
        Me.ColFld_EntityKind.VisibleIndex = 0
        Me.ColFld_EntityKind.Width = 110
        Me.ColFld_EntityKind.MinWidth = 90
        '
        'ColFld_Name
        '
        Me.ColFld_Name.Name = "ColFld_Name"
        Me.ColFld_Name.FieldName = "Name"
        Me.ColFld_Name.Caption = "الاسم"
        Me.ColFld_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColFld_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColFld_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_Name.Visible = True
        Me.ColFld_Name.VisibleIndex = 1
        Me.ColFld_Name.Width = 220
        Me.ColFld_Name.MinWidth = 140
        '
        'ColFld_FieldType
        '
        Me.ColFld_FieldType.Name = "ColFld_FieldType"
        Me.ColFld_FieldType.FieldName = "FieldType"
        Me.ColFld_FieldType.Caption = "نوع الحقل"
        Me.ColFld_FieldType.AppearanceCell.Options.UseTextOptions = True
        Me.ColFld_FieldType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_FieldType.AppearanceHeader.Options.UseTextOptions = True
        Me.ColFld_FieldType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_FieldType.Visible = True
        Me.ColFld_FieldType.VisibleIndex = 2
        Me.ColFld_FieldType.Width = 110
        Me.ColFld_FieldType.MinWidth = 90
        '
        'ColFld_Choices
        '
        Me.ColFld_Choices.Name = "ColFld_Choices"
        Me.ColFld_Choices.FieldName = "Choices"
        Me.ColFld_Choices.Caption = "الاختيارات"
        Me.ColFld_Choices.AppearanceCell.Options.UseTextOptions = True
        Me.ColFld_Choices.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_Choices.AppearanceHeader.Options.UseTextOptions = True
        Me.ColFld_Choices.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFld_Choices.Visible = True
        Me.ColFld_Choices.VisibleIndex = 3
        Me.ColFld_Choices.Width = 320
        Me.ColFld_Choices.MinWidth = 180
        '
        'ColFld_Archived
        '
        Me.ColFld_Archived.Name = "ColFld_Archived"
        Me.ColFld_Archived.FieldName = "Archived"
        Me.ColFld_Archived.Caption = "مؤرشف"
        Me.ColFld_Archived.Visible = False
        Me.FieldsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColFld_Id, Me.ColFld_EntityKind, Me.ColFld_Name, Me.ColFld_FieldType, Me.ColFld_Choices, Me.ColFld_Archived})
        Me.FieldsPage.Controls.Add(Me.FieldsGrid)
        '
        'TeamPage
        '
        Me.TeamPage.Name = "TeamPage"
        Me.TeamPage.Text = "الفريق والصلاحيات"
        Me.TeamPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabTeamSvg"))))
        Me.TeamPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'UsersGrid
        '
        Me.UsersGrid.Name = "UsersGrid"
        Me.UsersGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UsersGrid.MainView = Me.UsersView
        Me.UsersGrid.ViewCollection.Add(Me.UsersView)
        '
        'UsersView
        '
        Me.UsersView.Name = "UsersView"
        Me.UsersView.GridControl = Me.UsersGrid
        Me.UsersView.OptionsBehavior.AutoPopulateColumns = False
        Me.UsersView.OptionsBehavior.Editable = False
        Me.UsersView.OptionsView.ShowGroupPanel = False
        Me.UsersView.OptionsView.ShowIndicator = False
        Me.UsersView.OptionsView.ColumnAutoWidth = True
        Me.UsersView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.UsersView.OptionsCustomization.AllowGroup = False
        '
        'ColUsr_UserNo
        '
        Me.ColUsr_UserNo.Name = "ColUsr_UserNo"
        Me.ColUsr_UserNo.FieldName = "UserNo"
        Me.ColUsr_UserNo.Visible = False
        '
        'ColUsr_UserName
        '
        Me.ColUsr_UserName.Name = "ColUsr_UserName"
        Me.ColUsr_UserName.FieldName = "UserName"
        Me.ColUsr_UserName.Caption = "المستخدم"
        Me.ColUsr_UserName.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_UserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_UserName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_UserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_UserName.Visible = True
        Me.ColUsr_UserName.VisibleIndex = 0
        Me.ColUsr_UserName.Width = 180
        Me.ColUsr_UserName.MinWidth = 120
        '
        'ColUsr_TeamId
        '
        Me.ColUsr_TeamId.Name = "ColUsr_TeamId"
        Me.ColUsr_TeamId.FieldName = "TeamId"
        Me.ColUsr_TeamId.Caption = "الفريق"
        Me.ColUsr_TeamId.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_TeamId.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_TeamId.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_TeamId.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_TeamId.Visible = True
        Me.ColUsr_TeamId.VisibleIndex = 1
        Me.ColUsr_TeamId.Width = 150
        Me.ColUsr_TeamId.MinWidth = 110
        '
        'ColUsr_RoleCode
        '
        Me.ColUsr_RoleCode.Name = "ColUsr_RoleCode"
        Me.ColUsr_RoleCode.FieldName = "RoleCode"
        Me.ColUsr_RoleCode.Caption = "الدور"
        Me.ColUsr_RoleCode.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_RoleCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_RoleCode.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_RoleCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_RoleCode.Visible = True
        Me.ColUsr_RoleCode.VisibleIndex = 2
        Me.ColUsr_RoleCode.Width = 100
        Me.ColUsr_RoleCode.MinWidth = 90
        '
        'ColUsr_CanAmounts
        '
        Me.ColUsr_CanAmounts.Name = "ColUsr_CanAmounts"
        Me.ColUsr_CanAmounts.FieldName = "CanAmounts"
        Me.ColUsr_CanAmounts.Caption = "يرى المبالغ"
        Me.ColUsr_CanAmounts.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_CanAmounts.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanAmounts.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_CanAmounts.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanAmounts.Visible = True
        Me.ColUsr_CanAmounts.VisibleIndex = 3
        Me.ColUsr_CanAmounts.Width = 90
        Me.ColUsr_CanAmounts.MinWidth = 80
        '
        'ColUsr_CanExport
        '
        Me.ColUsr_CanExport.Name = "ColUsr_CanExport"
        Me.ColUsr_CanExport.FieldName = "CanExport"
        Me.ColUsr_CanExport.Caption = "يصدّر"
        Me.ColUsr_CanExport.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_CanExport.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanExport.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_CanExport.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanExport.Visible = True
        Me.ColUsr_CanExport.VisibleIndex = 4
        Me.ColUsr_CanExport.Width = 70
        Me.ColUsr_CanExport.MinWidth = 60
        '
        'ColUsr_CanSend
        '
        Me.ColUsr_CanSend.Name = "ColUsr_CanSend"
        Me.ColUsr_CanSend.FieldName = "CanSend"
        Me.ColUsr_CanSend.Caption = "يرسل واتساب"
        Me.ColUsr_CanSend.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_CanSend.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanSend.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_CanSend.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanSend.Visible = True
        Me.ColUsr_CanSend.VisibleIndex = 5
        Me.ColUsr_CanSend.Width = 90
        Me.ColUsr_CanSend.MinWidth = 80
        '
        'ColUsr_CanArchive
        '
        Me.ColUsr_CanArchive.Name = "ColUsr_CanArchive"
        Me.ColUsr_CanArchive.FieldName = "CanArchive"
        Me.ColUsr_CanArchive.Caption = "يؤرشف"
        Me.ColUsr_CanArchive.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_CanArchive.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanArchive.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_CanArchive.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanArchive.Visible = True
        Me.ColUsr_CanArchive.VisibleIndex = 6
        Me.ColUsr_CanArchive.Width = 70
        Me.ColUsr_CanArchive.MinWidth = 60
        '
        'ColUsr_CanAssign
        '
        Me.ColUsr_CanAssign.Name = "ColUsr_CanAssign"
        Me.ColUsr_CanAssign.FieldName = "CanAssign"
        Me.ColUsr_CanAssign.Caption = "يعيد التوزيع"
        Me.ColUsr_CanAssign.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_CanAssign.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanAssign.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_CanAssign.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_CanAssign.Visible = True
        Me.ColUsr_CanAssign.VisibleIndex = 7
        Me.ColUsr_CanAssign.Width = 90
        Me.ColUsr_CanAssign.MinWidth = 80
        '
        'ColUsr_Enabled
        '
        Me.ColUsr_Enabled.Name = "ColUsr_Enabled"
        Me.ColUsr_Enabled.FieldName = "Enabled"
        Me.ColUsr_Enabled.Caption = "مفعّل"
        Me.ColUsr_Enabled.AppearanceCell.Options.UseTextOptions = True
        Me.ColUsr_Enabled.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_Enabled.AppearanceHeader.Options.UseTextOptions = True
        Me.ColUsr_Enabled.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColUsr_Enabled.Visible = True
        Me.ColUsr_Enabled.VisibleIndex = 8
        Me.ColUsr_Enabled.Width = 70
        Me.ColUsr_Enabled.MinWidth = 60
        Me.UsersView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColUsr_UserNo, Me.ColUsr_UserName, Me.ColUsr_TeamId, Me.ColUsr_RoleCode, Me.ColUsr_CanAmounts, Me.ColUsr_CanExport, Me.ColUsr_CanSend, Me.ColUsr_CanArchive, Me.ColUsr_CanAssign, Me.ColUsr_Enabled})
        Me.TeamPage.Controls.Add(Me.UsersGrid)
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.GeneralPage, Me.StagesPage, Me.SourcesPage, Me.ActivitiesPage, Me.LostReasonsPage, Me.CategoriesPage, Me.TagsPage, Me.TemplatesPage, Me.FieldsPage, Me.TeamPage})
        Me.Tabs.SelectedTabPage = Me.GeneralPage
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.Tabs)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnSaveGeneral
        '
        Me.BtnSaveGeneral.Name = "BtnSaveGeneral"
        Me.BtnSaveGeneral.AccessibleName = "حفظ"
        Me.BtnSaveGeneral.Text = "حفظ"
        Me.BtnSaveGeneral.ToolTip = "حفظ الإعدادات العامة لعلاقات العملاء — تظهر في تبويب «عام» فقط"
        Me.BtnSaveGeneral.Size = New System.Drawing.Size(116, 41)
        Me.BtnSaveGeneral.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSaveGeneral.Visible = False
        Me.BtnSaveGeneral.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSaveGeneral.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F, System.Drawing.FontStyle.Bold)
        Me.BtnSaveGeneral.Appearance.Options.UseFont = True
        Me.BtnSaveGeneral.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSaveGeneralSvg"))))
        Me.BtnSaveGeneral.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSaveGeneral.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnAdd
        '
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.AccessibleName = "إضافة"
        Me.BtnAdd.Text = "إضافة"
        Me.BtnAdd.ToolTip = "إضافة سجل جديد إلى القائمة المعروضة"
        Me.BtnAdd.Size = New System.Drawing.Size(116, 41)
        Me.BtnAdd.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAdd.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAdd.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        Me.BtnAdd.Appearance.Options.UseFont = True
        Me.BtnAdd.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnAddSvg"))))
        Me.BtnAdd.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAdd.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnEdit
        '
        Me.BtnEdit.Name = "BtnEdit"
        Me.BtnEdit.AccessibleName = "تعديل"
        Me.BtnEdit.Text = "تعديل"
        Me.BtnEdit.ToolTip = "فتح السجل المحدد للتعديل (أو نقرة مزدوجة)"
        Me.BtnEdit.Size = New System.Drawing.Size(116, 41)
        Me.BtnEdit.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnEdit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEdit.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        Me.BtnEdit.Appearance.Options.UseFont = True
        Me.BtnEdit.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnEditSvg"))))
        Me.BtnEdit.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnEdit.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnArchive
        '
        Me.BtnArchive.Name = "BtnArchive"
        Me.BtnArchive.AccessibleName = "أرشفة"
        Me.BtnArchive.Text = "أرشفة"
        Me.BtnArchive.ToolTip = "أرشفة السجل المحدد بدل حذفه؛ يُستعاد بفتحه من «عرض المؤرشف»"
        Me.BtnArchive.Size = New System.Drawing.Size(116, 41)
        Me.BtnArchive.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnArchive.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArchive.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        Me.BtnArchive.Appearance.Options.UseFont = True
        Me.BtnArchive.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnArchiveSvg"))))
        Me.BtnArchive.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnArchive.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnUp
        '
        Me.BtnUp.Name = "BtnUp"
        Me.BtnUp.AccessibleName = "أعلى"
        Me.BtnUp.Text = "أعلى"
        Me.BtnUp.ToolTip = "تقديم المرحلة المحددة خطوة في ترتيب اللوح"
        Me.BtnUp.Size = New System.Drawing.Size(116, 41)
        Me.BtnUp.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnUp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnUp.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        Me.BtnUp.Appearance.Options.UseFont = True
        Me.BtnUp.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnUpSvg"))))
        Me.BtnUp.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnUp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnDown
        '
        Me.BtnDown.Name = "BtnDown"
        Me.BtnDown.AccessibleName = "أسفل"
        Me.BtnDown.Text = "أسفل"
        Me.BtnDown.ToolTip = "تأخير المرحلة المحددة خطوة في ترتيب اللوح"
        Me.BtnDown.Size = New System.Drawing.Size(116, 41)
        Me.BtnDown.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDown.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDown.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        Me.BtnDown.Appearance.Options.UseFont = True
        Me.BtnDown.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnDownSvg"))))
        Me.BtnDown.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDown.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.AccessibleName = "تحديث"
        Me.BtnRefresh.Text = "تحديث"
        Me.BtnRefresh.ToolTip = "إعادة تحميل القائمة (F5)"
        Me.BtnRefresh.Size = New System.Drawing.Size(116, 41)
        Me.BtnRefresh.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        Me.BtnRefresh.Appearance.Options.UseFont = True
        Me.BtnRefresh.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnRefreshSvg"))))
        Me.BtnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق الإعدادات (Esc)"
        Me.BtnClose.Size = New System.Drawing.Size(116, 41)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCloseSvg"))))
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        '
        'ShowArchivedCheck
        '
        Me.ShowArchivedCheck.Name = "ShowArchivedCheck"
        Me.ShowArchivedCheck.Text = "عرض المؤرشف"
        Me.ShowArchivedCheck.Size = New System.Drawing.Size(120, 24)
        Me.ShowArchivedCheck.Margin = New System.Windows.Forms.Padding(8, 12, 8, 0)
        Me.ShowArchivedCheck.ToolTip = "إظهار السجلات المؤرشفة في القائمة؛ افتح السجل لإلغاء أرشفته"
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSaveGeneral, Me.BtnAdd, Me.BtnEdit, Me.BtnArchive, Me.BtnUp, Me.BtnDown, Me.BtnRefresh, Me.BtnClose, Me.ShowArchivedCheck})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "تُجهّز الإعدادات..."
        '
        'FrmCrmSettings
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0F)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0F, 15.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1230, 700)
        Me.MinimumSize = New System.Drawing.Size(1020, 620)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmSettings"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "علاقات العملاء | الإعدادات"
        Me.Commands.ResumeLayout(False)
        CType(Me.UsersView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UsersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TeamPage.ResumeLayout(False)
        CType(Me.FieldsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FieldsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FieldsPage.ResumeLayout(False)
        CType(Me.TemplatesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemplatesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TemplatesPage.ResumeLayout(False)
        CType(Me.TagsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TagsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TagsPage.ResumeLayout(False)
        CType(Me.CategoriesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CategoriesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CategoriesPage.ResumeLayout(False)
        CType(Me.LostReasonsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LostReasonsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LostReasonsPage.ResumeLayout(False)
        CType(Me.ActivityTypesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActivityTypesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActivitiesPage.ResumeLayout(False)
        CType(Me.SourcesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourcesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SourcesPage.ResumeLayout(False)
        CType(Me.StagesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StagesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StagesPage.ResumeLayout(False)
        Me.Tabs.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GeneralTable.ResumeLayout(False)
        CType(Me.StaleDaysSpin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VisitProofCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MatchMetersSpin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CreditDaysSpin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GeneralPage.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GeneralPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GeneralHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GeneralTable As TableLayoutPanel
    Friend WithEvents LblStaleDays As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StaleDaysSpin As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LblVisitProof As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VisitProofCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LblMatchMeters As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MatchMetersSpin As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LblCreditDays As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CreditDaysSpin As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents Body As Panel
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents StagesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents StagesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents StagesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColStage_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStage_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStage_SortOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStage_ColorKey As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStage_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SourcesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SourcesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents SourcesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColSrc_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSrc_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSrc_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ActivitiesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ActivityTypesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ActivityTypesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColAct_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAct_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAct_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LostReasonsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LostReasonsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents LostReasonsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColLost_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColLost_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColLost_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CategoriesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CategoriesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CategoriesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColCat_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCat_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCat_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TagsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TagsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents TagsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColTag_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTag_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTag_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TemplatesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TemplatesHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TemplatesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents TemplatesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColTpl_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTpl_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTpl_Body As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTpl_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FieldsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents FieldsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents FieldsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColFld_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFld_EntityKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFld_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFld_FieldType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFld_Choices As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFld_Archived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TeamPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UsersGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents UsersView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColUsr_UserNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_UserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_TeamId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_RoleCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_CanAmounts As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_CanExport As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_CanSend As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_CanArchive As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_CanAssign As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUsr_Enabled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnSaveGeneral As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArchive As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnUp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDown As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ShowArchivedCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
