Partial Class FrmLabTemplateMap
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabTemplateMap))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TemplateGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Header = New System.Windows.Forms.TableLayoutPanel()
        Me.TemplateSelector = New DevExpress.XtraEditors.SearchLookUpEdit()
        Me.ServiceSelector = New DevExpress.XtraEditors.SearchLookUpEdit()
        Me.TemplateSearchView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ServiceSearchView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TemplateSearchTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ServiceSearchName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ServiceSearchNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ServiceSearchClinic = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ServiceSearchTube = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NameEditor = New DevExpress.XtraEditors.TextEdit()
        Me.TitleEditor = New DevExpress.XtraEditors.TextEdit()
        Me.PrintNoteEditor = New DevExpress.XtraEditors.TextEdit()
        Me.KindSelector = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.FieldGrid = New DevExpress.XtraGrid.GridControl()
        Me.FieldView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Body = New System.Windows.Forms.SplitContainer()
        Me.DirectoryGrid = New DevExpress.XtraGrid.GridControl()
        Me.DirectoryView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DirectoryName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DirectoryNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DirectoryTemplate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DirectoryTube = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DirectorySearch = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TemplateSearchItems = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TemplateSearchState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.QuickAddBar = New System.Windows.Forms.TableLayoutPanel()
        Me.QuickLabel = New DevExpress.XtraEditors.TextEdit()
        Me.QuickKind = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.QuickUnit = New DevExpress.XtraEditors.TextEdit()
        Me.QuickExpected = New DevExpress.XtraEditors.TextEdit()
        Me.BtnQuickAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteField = New DevExpress.XtraEditors.SimpleButton()
        Me.DirectoryOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColLabel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColRequired = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColOptions = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColExpected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColReferenceCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.KindRepository = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.TextRepository = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEdit = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRestore = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAdvanced = New DevExpress.XtraEditors.SimpleButton()
        Me.AdvancedMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuMap = New System.Windows.Forms.ToolStripMenuItem("ربط قالب آخر")
        Me.MenuCopy = New System.Windows.Forms.ToolStripMenuItem("نسخ القالب المختار")
        Me.MenuReference = New System.Windows.Forms.ToolStripMenuItem("المجالات المرجعية")
        Me.MenuSuggestions = New System.Windows.Forms.ToolStripMenuItem("مصادر ومقترحات")
        Me.MenuDevices = New System.Windows.Forms.ToolStripMenuItem("أجهزة التحاليل")
        Me.MenuReportGroups = New System.Windows.Forms.ToolStripMenuItem("مجموعات التقارير")
        Me.MenuTubeTypes = New System.Windows.Forms.ToolStripMenuItem("أنواع الأنابيب")
        Me.MenuLabelSettings = New System.Windows.Forms.ToolStripMenuItem("إعدادات الملصقات")
        Me.MenuExternalSettings = New System.Windows.Forms.ToolStripMenuItem("إعدادات Lab to Lab")
        Me.TubeTypeSelector = New DevExpress.XtraEditors.LookUpEdit()
        Me.MenuUnmap = New System.Windows.Forms.ToolStripMenuItem("فك الربط")
        Me.BtnMap = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnApproveReference = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSuggestions = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDesign = New DevExpress.XtraEditors.SimpleButton()
        Me.DesignMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuDesignSingle = New System.Windows.Forms.ToolStripMenuItem("نتيجة مفردة")
        Me.MenuDesignGrouped = New System.Windows.Forms.ToolStripMenuItem("نتائج مجمعة")
        Me.MenuRestoreSingle = New System.Windows.Forms.ToolStripMenuItem("استرجاع تصميم المفرد قبل الإصلاح")
        Me.MenuRestoreGrouped = New System.Windows.Forms.ToolStripMenuItem("استرجاع تصميم المجمع قبل الإصلاح")
        Me.MenuRepairSingle = New System.Windows.Forms.ToolStripMenuItem("معاينة إصلاح تصميم المفرد")
        Me.MenuRepairGrouped = New System.Windows.Forms.ToolStripMenuItem("معاينة إصلاح تصميم المجمع")
        Me.BtnMethodSettings = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnUnmap = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.OrderEditor = New DevExpress.XtraEditors.SpinEdit()
        Me.ServiceCaption = New DevExpress.XtraEditors.LabelControl()
        Me.TemplateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.OrderCaption = New DevExpress.XtraEditors.LabelControl()
        Me.NameCaption = New DevExpress.XtraEditors.LabelControl()
        Me.TitleCaption = New DevExpress.XtraEditors.LabelControl()
        Me.KindCaption = New DevExpress.XtraEditors.LabelControl()
        Me.TubeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.PrintNoteCaption = New DevExpress.XtraEditors.LabelControl()
        Me.QuickLabelCaption = New DevExpress.XtraEditors.LabelControl()
        Me.QuickKindCaption = New DevExpress.XtraEditors.LabelControl()
        Me.QuickUnitCaption = New DevExpress.XtraEditors.LabelControl()
        Me.QuickExpectedCaption = New DevExpress.XtraEditors.LabelControl()
        Me.MenuDesign = New System.Windows.Forms.ToolStripMenuItem("تصميم التقرير")
        Me.MenuRestore = New System.Windows.Forms.ToolStripMenuItem("استعادة الافتراضي")
        Me.MenuRefresh = New System.Windows.Forms.ToolStripMenuItem("تحديث")
        CType(Me.TemplateGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TemplateGroup.SuspendLayout()
        Me.Header.SuspendLayout()
        CType(Me.TemplateSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemplateSearchView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceSearchView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NameEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TitleEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrintNoteEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KindSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TubeTypeSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OrderEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FieldView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KindRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickLabel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickKind.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickExpected.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QuickAddBar.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "إعداد قوالب المختبر")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "اختر الخدمة من الدليل، عدّل حقول قالبها ثم احفظ؛ الحفظ ينشئ نسخة جديدة ولا يغيّر النتائج السابقة.")
        '
        'TemplateGroup
        '
        SilaLabChrome.ConfigureGroup(Me.TemplateGroup, "TemplateGroup", "القالب")
        Me.TemplateGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TemplateGroup.Height = SilaLabChrome.PairGroupHeight(4)
        Me.TemplateGroup.Controls.Add(Me.Header)
        '
        'Header
        '
        SilaLabChrome.ConfigurePairGrid(Me.Header, "Header", 3, 4)
        '
        'ServiceSelector
        '
        SilaLabChrome.ConfigureEditor(Me.ServiceSelector, "ServiceSelector", "")
        Me.ServiceSelector.Properties.NullText = "اختر خدمة المختبر"
        Me.ServiceSelector.Properties.DisplayMember = "ItemName"
        Me.ServiceSelector.Properties.ValueMember = "ItemID"
        Me.ServiceSelector.Properties.PopupFormSize = New System.Drawing.Size(720, 420)
        Me.ServiceSelector.Properties.PopupView = Me.ServiceSearchView
        Me.ServiceSelector.Properties.Buttons.Clear()
        Me.ServiceSelector.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ServiceSelector.ToolTip = "خدمة المختبر التي يُعرض قالبها؛ أو اخترها من الدليل"
        '
        'ServiceSearchView
        '
        Me.ServiceSearchView.Name = "ServiceSearchView"
        Me.ServiceSearchView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ServiceSearchName, Me.ServiceSearchNumber, Me.ServiceSearchTube, Me.ServiceSearchClinic})
        '
        'ServiceSearchName
        '
        Me.ServiceSearchName.Name = "ServiceSearchName"
        Me.ServiceSearchName.FieldName = "ItemName"
        Me.ServiceSearchName.Caption = "الخدمة"
        Me.ServiceSearchName.AppearanceCell.Options.UseTextOptions = True
        Me.ServiceSearchName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchName.AppearanceHeader.Options.UseTextOptions = True
        Me.ServiceSearchName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchName.Visible = True
        Me.ServiceSearchName.VisibleIndex = 0
        Me.ServiceSearchName.Width = 390
        Me.ServiceSearchName.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Count
        Me.ServiceSearchName.SummaryItem.DisplayFormat = "النتائج: {0}"
        '
        'ServiceSearchNumber
        '
        Me.ServiceSearchNumber.Name = "ServiceSearchNumber"
        Me.ServiceSearchNumber.FieldName = "ExamNo"
        Me.ServiceSearchNumber.Caption = "رقم التحليل"
        Me.ServiceSearchNumber.AppearanceCell.Options.UseTextOptions = True
        Me.ServiceSearchNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.ServiceSearchNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchNumber.Visible = True
        Me.ServiceSearchNumber.VisibleIndex = 1
        Me.ServiceSearchNumber.Width = 90
        '
        'ServiceSearchTube
        '
        Me.ServiceSearchTube.Name = "ServiceSearchTube"
        Me.ServiceSearchTube.FieldName = "TubeName"
        Me.ServiceSearchTube.Caption = "الأنبوب"
        Me.ServiceSearchTube.AppearanceCell.Options.UseTextOptions = True
        Me.ServiceSearchTube.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchTube.AppearanceHeader.Options.UseTextOptions = True
        Me.ServiceSearchTube.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchTube.Visible = True
        Me.ServiceSearchTube.VisibleIndex = 2
        Me.ServiceSearchTube.Width = 120
        '
        'ServiceSearchClinic
        '
        Me.ServiceSearchClinic.Name = "ServiceSearchClinic"
        Me.ServiceSearchClinic.FieldName = "EiadaName"
        Me.ServiceSearchClinic.Caption = "القسم"
        Me.ServiceSearchClinic.AppearanceCell.Options.UseTextOptions = True
        Me.ServiceSearchClinic.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchClinic.AppearanceHeader.Options.UseTextOptions = True
        Me.ServiceSearchClinic.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ServiceSearchClinic.Visible = True
        Me.ServiceSearchClinic.VisibleIndex = 3
        Me.ServiceSearchClinic.Width = 140
        '
        'ServiceSearchView options
        '
        Me.ServiceSearchView.OptionsFind.AlwaysVisible = True
        Me.ServiceSearchView.OptionsFind.FindFilterColumns = "ItemName;ExamNo;TubeName;EiadaName"
        Me.ServiceSearchView.OptionsView.ShowFooter = True
        Me.ServiceSearchView.OptionsView.ShowGroupPanel = False
        Me.ServiceSearchView.OptionsView.ShowIndicator = False
        '
        'TemplateSelector
        '
        SilaLabChrome.ConfigureEditor(Me.TemplateSelector, "TemplateSelector", "")
        Me.TemplateSelector.Properties.NullText = "اختر قالب النتيجة"
        Me.TemplateSelector.Properties.DisplayMember = "TemplateTitle"
        Me.TemplateSelector.Properties.ValueMember = "IDNumber"
        Me.TemplateSelector.Properties.PopupFormSize = New System.Drawing.Size(720, 400)
        Me.TemplateSelector.Properties.PopupView = Me.TemplateSearchView
        Me.TemplateSelector.Properties.Buttons.Clear()
        Me.TemplateSelector.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.TemplateSelector.ToolTip = "قالب النتيجة؛ يبحث بعنوان القالب أو الخدمات المربوطة به"
        '
        'TemplateSearchView
        '
        Me.TemplateSearchView.Name = "TemplateSearchView"
        Me.TemplateSearchView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.TemplateSearchTitle, Me.TemplateSearchItems, Me.TemplateSearchState})
        '
        'TemplateSearchTitle
        '
        Me.TemplateSearchTitle.Name = "TemplateSearchTitle"
        Me.TemplateSearchTitle.FieldName = "TemplateTitle"
        Me.TemplateSearchTitle.Caption = "القالب"
        Me.TemplateSearchTitle.AppearanceCell.Options.UseTextOptions = True
        Me.TemplateSearchTitle.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TemplateSearchTitle.AppearanceHeader.Options.UseTextOptions = True
        Me.TemplateSearchTitle.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TemplateSearchTitle.Visible = True
        Me.TemplateSearchTitle.VisibleIndex = 0
        Me.TemplateSearchTitle.Width = 260
        Me.TemplateSearchTitle.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Count
        Me.TemplateSearchTitle.SummaryItem.DisplayFormat = "النتائج: {0}"
        '
        'TemplateSearchItems
        '
        Me.TemplateSearchItems.Name = "TemplateSearchItems"
        Me.TemplateSearchItems.FieldName = "Items"
        Me.TemplateSearchItems.Caption = "الخدمات المربوطة"
        Me.TemplateSearchItems.AppearanceCell.Options.UseTextOptions = True
        Me.TemplateSearchItems.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TemplateSearchItems.AppearanceHeader.Options.UseTextOptions = True
        Me.TemplateSearchItems.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TemplateSearchItems.Visible = True
        Me.TemplateSearchItems.VisibleIndex = 1
        Me.TemplateSearchItems.Width = 320
        '
        'TemplateSearchState
        '
        Me.TemplateSearchState.Name = "TemplateSearchState"
        Me.TemplateSearchState.FieldName = "UsageText"
        Me.TemplateSearchState.Caption = "الحالة"
        Me.TemplateSearchState.AppearanceCell.Options.UseTextOptions = True
        Me.TemplateSearchState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TemplateSearchState.AppearanceHeader.Options.UseTextOptions = True
        Me.TemplateSearchState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TemplateSearchState.Visible = True
        Me.TemplateSearchState.VisibleIndex = 2
        Me.TemplateSearchState.Width = 110
        '
        'TemplateSearchView options
        '
        Me.TemplateSearchView.OptionsFind.AlwaysVisible = True
        Me.TemplateSearchView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.TemplateSearchView.OptionsFind.FindFilterColumns = "TemplateTitle;TemplateName;IDNumber;Items"
        Me.TemplateSearchView.OptionsView.ShowFooter = True
        Me.TemplateSearchView.OptionsView.ShowGroupPanel = False
        Me.TemplateSearchView.OptionsView.ShowIndicator = False
        '
        'OrderEditor
        '
        SilaLabChrome.ConfigureEditor(Me.OrderEditor, "OrderEditor", "بلا رقم")
        Me.OrderEditor.Properties.IsFloatValue = False
        Me.OrderEditor.Properties.MinValue = 0D
        Me.OrderEditor.Properties.MaxValue = 99999D
        Me.OrderEditor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.OrderEditor.EditValue = Nothing
        Me.OrderEditor.ToolTip = "رقم ترتيب هذا التحليل في إدخال النتائج والملصق والورقة المطبوعة (مثل CBC = 10 والسكر = 20). اكتب الرقم فيُحفظ فورًا عند Enter أو عند الخروج من الخانة؛ فارغ = بلا رقم"
        '
        'NameEditor
        '
        SilaLabChrome.ConfigureEditor(Me.NameEditor, "NameEditor", "مثل CBC")
        Me.NameEditor.Properties.MaxLength = 200
        Me.NameEditor.ToolTip = "اسم القالب"
        '
        'TitleEditor
        '
        SilaLabChrome.ConfigureEditor(Me.TitleEditor, "TitleEditor", "عنوان التقرير المطبوع")
        Me.TitleEditor.Properties.MaxLength = 200
        Me.TitleEditor.ToolTip = "عنوان التقرير المطبوع"
        '
        'KindSelector
        '
        SilaLabChrome.ConfigureEditor(Me.KindSelector, "KindSelector", "نوع النتيجة")
        Me.KindSelector.Properties.Buttons.Clear()
        Me.KindSelector.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.KindSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.KindSelector.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("حقل واحد", "SingleField", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("لوحة تحاليل", "Panel", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("بول وبراز", "UrineStool", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("كيمياء ومصليات", "ChemistrySerology", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("نص سردي", "Narrative", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("شهادة صحية", "HealthCertificate", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("نقل دم", "BloodTransfusion", -1)})
        Me.KindSelector.ToolTip = "نوع النتيجة"
        '
        'TubeTypeSelector
        '
        SilaLabChrome.ConfigureEditor(Me.TubeTypeSelector, "TubeTypeSelector", "")
        Me.TubeTypeSelector.Properties.NullText = "اختياري، مثل EDTA"
        Me.TubeTypeSelector.Properties.DisplayMember = "LabelText"
        Me.TubeTypeSelector.Properties.ValueMember = "IDNumber"
        Me.TubeTypeSelector.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.TubeTypeSelector.Properties.ShowFooter = False
        Me.TubeTypeSelector.Properties.Buttons.Clear()
        Me.TubeTypeSelector.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TubeTypeSelector.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TubeName", "الأنبوب", 160), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TubeKind", "النوع", 120), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ColorName", "اللون", 100)})
        Me.TubeTypeSelector.ToolTip = "نوع الأنبوب الذي تُسحب فيه تحاليل هذا القالب؛ يُطبع على ملصق العينة ويُنشأ أنبوب لكل نوع في الطلب"
        '
        'PrintNoteEditor
        '
        SilaLabChrome.ConfigureEditor(Me.PrintNoteEditor, "PrintNoteEditor", "اختياري، مثل: By Electro Chemiluminescence Immuno Assay")
        Me.PrintNoteEditor.Properties.MaxLength = 300
        Me.PrintNoteEditor.ToolTip = "سطر يُطبع مائلًا تحت اسم التحليل في التقرير، مثل طريقة القياس. فارغ = لا يُطبع شيء"
        '
        'Header pairs
        '
        SilaLabChrome.PlacePair(Me.Header, Me.ServiceCaption, "ServiceCaption", "الخدمة:", Me.ServiceSelector, 0, 0, False)
        SilaLabChrome.PlacePair(Me.Header, Me.TemplateCaption, "TemplateCaption", "القالب:", Me.TemplateSelector, 1, 0, False)
        SilaLabChrome.PlacePair(Me.Header, Me.OrderCaption, "OrderCaption", "رقم الترتيب:", Me.OrderEditor, 2, 0, False)
        SilaLabChrome.PlacePair(Me.Header, Me.NameCaption, "NameCaption", "اسم القالب:", Me.NameEditor, 0, 1, False)
        SilaLabChrome.PlacePair(Me.Header, Me.TitleCaption, "TitleCaption", "عنوان الطباعة:", Me.TitleEditor, 1, 1, False)
        SilaLabChrome.PlacePair(Me.Header, Me.KindCaption, "KindCaption", "نوع النتيجة:", Me.KindSelector, 2, 1, False)
        SilaLabChrome.PlacePair(Me.Header, Me.TubeCaption, "TubeCaption", "الأنبوب:", Me.TubeTypeSelector, 0, 2, False)
        SilaLabChrome.PlacePair(Me.Header, Me.PrintNoteCaption, "PrintNoteCaption", "ملاحظة تُطبع:", Me.PrintNoteEditor, 0, 3, True)
        '
        'FieldGrid
        '
        Me.FieldGrid.Name = "FieldGrid"
        Me.FieldGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FieldGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'FieldGrid.MainView
        '
        Me.FieldGrid.MainView = Me.FieldView
        Me.FieldGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FieldView})
        Me.FieldGrid.RepositoryItems.Add(Me.KindRepository)
        Me.FieldGrid.RepositoryItems.Add(Me.TextRepository)
        '
        'FieldView
        '
        Me.FieldView.Name = "FieldView"
        Me.FieldView.GridControl = Me.FieldGrid
        Me.FieldView.OptionsView.ShowGroupPanel = False
        Me.FieldView.OptionsView.ShowIndicator = False
        Me.FieldView.OptionsView.ColumnAutoWidth = True
        Me.FieldView.OptionsView.RowAutoHeight = True
        Me.FieldView.OptionsCustomization.AllowGroup = False
        Me.FieldView.OptionsSelection.EnableAppearanceFocusedCell = True
        Me.FieldView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FieldView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FieldView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FieldView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.FieldView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColKey, Me.ColLabel, Me.ColKind, Me.ColUnit, Me.ColGroup, Me.ColOrder, Me.ColRequired, Me.ColOptions, Me.ColExpected, Me.ColReferenceCount})
        ConfigureColumn(Me.ColKey, "FieldKey", "المفتاح", 115, 0)
        ConfigureColumn(Me.ColLabel, "FieldLabel", "اسم التحليل", 210, 1)
        ConfigureColumn(Me.ColKind, "FieldKind", "النوع", 115, 2)
        ConfigureColumn(Me.ColUnit, "UnitLabel", "الوحدة", 100, 3)
        ConfigureColumn(Me.ColGroup, "GroupName", "المجموعة", 135, 4)
        ConfigureColumn(Me.ColOrder, "DisplayOrder", "الترتيب", 60, 5)
        ConfigureColumn(Me.ColRequired, "IsRequired", "إلزامي", 75, 6)
        ConfigureColumn(Me.ColOptions, "ConfigOptions", "الخيارات", 160, 7)
        ConfigureColumn(Me.ColExpected, "ExpectedText", "المعدل الطبيعي", 210, 8)
        ConfigureColumn(Me.ColReferenceCount, "ReferenceCount", "المراجع", 70, 9)
        Me.ColOptions.ToolTip = "للحقل الرقمي: وحدات بديلة مفصولة بـ | مثل mg/dL|mmol/L — للاختيار من قائمة: الخيارات مثل Negative|Positive"
        Me.ColReferenceCount.ToolTip = "عدد المعدلات الطبيعية المحفوظة لهذا التحليل حسب العمر والجنس؛ تُعرض وتُضاف من «المزيد» ← «المجالات المرجعية»"
        Me.ColReferenceCount.OptionsColumn.AllowEdit = False
        Me.ColReferenceCount.OptionsColumn.FixedWidth = True
        Me.FieldView.OptionsCustomization.AllowSort = False
        Me.ColOrder.SortMode = DevExpress.XtraGrid.ColumnSortMode.Value
        Me.ColOrder.SortIndex = 0
        Me.ColOrder.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        '
        'hide technical columns
        '
        Me.ColKey.Visible = False
        Me.ColGroup.Visible = False
        Me.ColOrder.Visible = False
        Me.ColRequired.Visible = False
        Me.ColOptions.Visible = False
        '
        'set display order
        '
        Me.ColLabel.VisibleIndex = 0
        Me.ColKind.VisibleIndex = 1
        Me.ColUnit.VisibleIndex = 2
        Me.ColExpected.VisibleIndex = 3
        Me.ColReferenceCount.VisibleIndex = 4
        '
        'set MinWidth
        '
        Me.ColKey.MinWidth = 105
        Me.ColLabel.MinWidth = 170
        Me.ColKind.MinWidth = 100
        Me.ColUnit.MinWidth = 80
        Me.ColGroup.MinWidth = 115
        Me.ColOrder.MinWidth = 55
        Me.ColRequired.MinWidth = 70
        Me.ColOptions.MinWidth = 140
        Me.ColExpected.MinWidth = 180
        Me.ColReferenceCount.MinWidth = 60
        '
        'KindRepository
        '
        Me.KindRepository.Name = "KindRepository"
        Me.KindRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.KindRepository.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("رقم", "Numeric", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("اختيار من قائمة", "Qualitative", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("نص طويل", "Narrative", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تاريخ", "DateText", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("نص قصير", "LabelText", -1)})
        '
        'TextRepository
        '
        Me.TextRepository.Name = "TextRepository"
        '
        'tie items to repositories
        '
        Me.ColKind.ColumnEdit = Me.KindRepository
        Me.ColLabel.ColumnEdit = Me.TextRepository
        Me.ColExpected.ColumnEdit = Me.TextRepository
        '
        'align repositories header text and cell content
        '
        For Each item As DevExpress.XtraEditors.Repository.RepositoryItem In Me.FieldGrid.RepositoryItems
            item.Appearance.Options.UseTextOptions = True
            item.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            item.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        SilaLabChrome.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ القالب (Ctrl+S)", "SaveSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnNew, "BtnNew", "قالب جديد", "إنشاء قالب نتيجة جديد (لا يُنشئ خدمة جديدة)", "NewSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnDeleteField, "BtnDeleteField", "حذف السطر", "حذف السطر المحدد من حقول القالب (أو مفتاح Delete أثناء التعديل)؛ يُحذف من النسخة الجديدة عند الحفظ ولا تتغير نتائج المرضى السابقة", "DeleteSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnAdvanced, "BtnAdvanced", "المزيد", "تصميم التقرير، استعادة الافتراضي، التحديث، ربط ونسخ القوالب، المجالات المرجعية، الأجهزة، الأنابيب والملصقات", "MoreSvg", resources, 112)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnNew, Me.BtnDeleteField, Me.BtnAdvanced})
        SilaLabChrome.ConfigureCommand(Me.BtnEdit, "BtnEdit", "تعديل", "تعديل حقول القالب المختار؛ الحفظ ينشئ نسخة جديدة", "EditSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnRestore, "BtnRestore", "استعادة الافتراضي", "استعادة القالب الافتراضي لهذه الخدمة", "RestoreSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnDesign, "BtnDesign", "تصميم التقرير", "تصميم تقرير النتيجة المفردة أو المجمعة", "DesignerSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث الدليل والقوالب", "RefreshSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnMap, "BtnMap", "ربط الخدمة", "ربط الخدمة بقالب آخر", "LinkSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnApproveReference, "BtnApproveReference", "اعتماد مرجع", "اعتماد المجال المرجعي للحقل المختار", "ReferenceSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnSuggestions, "BtnSuggestions", "مقترحات", "مصادر ومقترحات الوحدات والمجالات", "SuggestionsSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnMethodSettings, "BtnMethodSettings", "أجهزة التحاليل", "أجهزة التحاليل وربط الأكواد", "DevicesSvg", resources, 112)
        SilaLabChrome.ConfigureCommand(Me.BtnUnmap, "BtnUnmap", "فك الربط", "فك ربط الخدمة بالقالب", "UnlinkSvg", resources, 112)
        For Each nativeButton In New DevExpress.XtraEditors.SimpleButton() {Me.BtnEdit, Me.BtnRestore, Me.BtnDesign, Me.BtnRefresh, Me.BtnMap, Me.BtnApproveReference, Me.BtnSuggestions, Me.BtnMethodSettings, Me.BtnUnmap}
            nativeButton.Visible = False
            Me.components.Add(nativeButton)
        Next
        '
        'AdvancedMenu
        '
        Me.AdvancedMenu.Name = "AdvancedMenu"
        Me.AdvancedMenu.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AdvancedMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuReportGroups, Me.MenuCopy, Me.MenuMap, Me.MenuReference, Me.MenuSuggestions, Me.MenuDevices, Me.MenuUnmap, Me.MenuTubeTypes, Me.MenuLabelSettings, Me.MenuExternalSettings, New System.Windows.Forms.ToolStripSeparator(), Me.MenuDesign, Me.MenuRestore, Me.MenuRefresh})
        '
        'DesignMenu
        '
        Me.DesignMenu.Name = "DesignMenu"
        Me.DesignMenu.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DesignMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuDesignSingle, Me.MenuDesignGrouped, Me.MenuRestoreSingle, Me.MenuRestoreGrouped, Me.MenuRepairSingle, Me.MenuRepairGrouped})
        '
        'MenuDesign
        '
        Me.MenuDesign.Name = "MenuDesign"
        Me.MenuDesign.DropDown = Me.DesignMenu
        '
        'MenuRestore
        '
        Me.MenuRestore.Name = "MenuRestore"
        Me.MenuRestore.ToolTipText = "استعادة القالب الافتراضي لهذه الخدمة"
        '
        'MenuRefresh
        '
        Me.MenuRefresh.Name = "MenuRefresh"
        Me.MenuRefresh.ToolTipText = "تحديث الدليل والقوالب"
        Dim menuImages As New System.Collections.Generic.Dictionary(Of System.Windows.Forms.ToolStripMenuItem, String) From {
            {Me.MenuReportGroups, "ReportGroupsSvg"},
            {Me.MenuCopy, "CopySvg"},
            {Me.MenuMap, "LinkSvg"},
            {Me.MenuReference, "ReferenceSvg"},
            {Me.MenuSuggestions, "SuggestionsSvg"},
            {Me.MenuDevices, "DevicesSvg"},
            {Me.MenuUnmap, "UnlinkSvg"},
            {Me.MenuTubeTypes, "TubesSvg"},
            {Me.MenuLabelSettings, "LabelSvg"},
            {Me.MenuExternalSettings, "ExternalSettingsSvg"},
            {Me.MenuDesign, "DesignerSvg"},
            {Me.MenuRestore, "RestoreSvg"},
            {Me.MenuRefresh, "RefreshSvg"},
            {Me.MenuDesignSingle, "DesignerSvg"},
            {Me.MenuDesignGrouped, "DesignerSvg"},
            {Me.MenuRestoreSingle, "RestoreSvg"},
            {Me.MenuRestoreGrouped, "RestoreSvg"},
            {Me.MenuRepairSingle, "PreviewSvg"},
            {Me.MenuRepairGrouped, "PreviewSvg"}}
        For Each menuImage In menuImages
            menuImage.Key.Image = New DevExpress.Utils.Svg.SvgBitmap(SilaLabChrome.LoadSvg(resources, menuImage.Value)).Render(New System.Drawing.Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.False, DevExpress.Utils.DefaultBoolean.False)
        Next
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Size = New System.Drawing.Size(1200, 500)
        Me.Body.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.Body.Panel1MinSize = 250
        Me.Body.Panel2MinSize = 550
        Me.Body.SplitterDistance = 380
        Me.Body.Panel1.Padding = New System.Windows.Forms.Padding(4)
        Me.Body.Panel2.Padding = New System.Windows.Forms.Padding(4)
        '
        'DirectoryGrid
        '
        Me.DirectoryGrid.Name = "DirectoryGrid"
        Me.DirectoryGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DirectoryGrid.MainView = Me.DirectoryView
        Me.DirectoryGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DirectoryView})
        '
        'DirectoryView
        '
        Me.DirectoryView.Name = "DirectoryView"
        Me.DirectoryView.GridControl = Me.DirectoryGrid
        Me.DirectoryView.OptionsBehavior.Editable = False
        Me.DirectoryView.OptionsView.ShowGroupPanel = False
        Me.DirectoryView.OptionsView.ShowIndicator = False
        Me.DirectoryView.OptionsView.ShowFooter = True
        Me.DirectoryView.OptionsCustomization.AllowGroup = False
        Me.DirectoryView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DirectoryView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.DirectoryView.OptionsFind.AlwaysVisible = True
        Me.DirectoryView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.DirectoryView.OptionsFind.FindFilterColumns = "ItemName;OldName;ItemCode;ExamNo;SearchText"
        Me.DirectoryView.OptionsFind.FindNullPrompt = "ابحث باسم التحليل أو رقمه أو القالب أو الأنبوب أو أحد حقوله..."
        Me.DirectoryView.OptionsFind.ShowFindButton = False
        Me.DirectoryView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DirectoryOrder, Me.DirectoryName, Me.DirectoryNumber, Me.DirectoryTube, Me.DirectoryTemplate, Me.DirectorySearch})
        '
        'alignment
        '
        For Each view In New DevExpress.XtraGrid.Views.Grid.GridView() {Me.DirectoryView, Me.FieldView, Me.TemplateSearchView, Me.ServiceSearchView}
            For Each dataColumn As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
                For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {dataColumn.AppearanceHeader, dataColumn.AppearanceCell}
                    appearance.Options.UseTextOptions = True
                    appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                Next
            Next
        Next
        '
        'DirectoryOrder
        '
        Me.DirectoryOrder.Name = "DirectoryOrder"
        Me.DirectoryOrder.FieldName = "DisplayOrder"
        Me.DirectoryOrder.Caption = "الترتيب"
        Me.DirectoryOrder.AppearanceCell.Options.UseTextOptions = True
        Me.DirectoryOrder.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryOrder.AppearanceHeader.Options.UseTextOptions = True
        Me.DirectoryOrder.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryOrder.Visible = True
        Me.DirectoryOrder.VisibleIndex = 0
        Me.DirectoryOrder.Width = 62
        Me.DirectoryOrder.MinWidth = 55
        Me.DirectoryOrder.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DirectoryOrder.ToolTip = "رقم ترتيب التحليل في إدخال النتائج والطباعة والملصق؛ اكتبه في خانة «رقم الترتيب» فيُحفظ فورًا، أو اسحب السطر (Ctrl+↑/↓) فيُعاد الترقيم بعشرات"
        '
        'DirectoryName
        '
        Me.DirectoryName.Name = "DirectoryName"
        Me.DirectoryName.FieldName = "ItemName"
        Me.DirectoryName.Caption = "التحليل"
        Me.DirectoryName.AppearanceCell.Options.UseTextOptions = True
        Me.DirectoryName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryName.AppearanceHeader.Options.UseTextOptions = True
        Me.DirectoryName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryName.Visible = True
        Me.DirectoryName.VisibleIndex = 1
        Me.DirectoryName.Width = 190
        Me.DirectoryName.MinWidth = 120
        Me.DirectoryName.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Count
        Me.DirectoryName.SummaryItem.DisplayFormat = "النتائج: {0}"
        '
        'DirectoryNumber
        '
        Me.DirectoryNumber.Name = "DirectoryNumber"
        Me.DirectoryNumber.FieldName = "ExamNo"
        Me.DirectoryNumber.Caption = "الرقم"
        Me.DirectoryNumber.AppearanceCell.Options.UseTextOptions = True
        Me.DirectoryNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.DirectoryNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryNumber.Visible = True
        Me.DirectoryNumber.VisibleIndex = 2
        Me.DirectoryNumber.Width = 60
        Me.DirectoryNumber.MinWidth = 50
        '
        'DirectoryTube
        '
        Me.DirectoryTube.Name = "DirectoryTube"
        Me.DirectoryTube.FieldName = "TubeName"
        Me.DirectoryTube.Caption = "الأنبوب"
        Me.DirectoryTube.AppearanceCell.Options.UseTextOptions = True
        Me.DirectoryTube.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryTube.AppearanceHeader.Options.UseTextOptions = True
        Me.DirectoryTube.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryTube.Visible = True
        Me.DirectoryTube.VisibleIndex = 3
        Me.DirectoryTube.Width = 135
        Me.DirectoryTube.MinWidth = 80
        '
        'DirectoryTemplate
        '
        Me.DirectoryTemplate.Name = "DirectoryTemplate"
        Me.DirectoryTemplate.FieldName = "TemplateTitle"
        Me.DirectoryTemplate.Caption = "القالب"
        Me.DirectoryTemplate.AppearanceCell.Options.UseTextOptions = True
        Me.DirectoryTemplate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryTemplate.AppearanceHeader.Options.UseTextOptions = True
        Me.DirectoryTemplate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DirectoryTemplate.Visible = True
        Me.DirectoryTemplate.VisibleIndex = 4
        Me.DirectoryTemplate.Width = 110
        Me.DirectoryTemplate.MinWidth = 80
        '
        'DirectorySearch
        '
        Me.DirectorySearch.Name = "DirectorySearch"
        Me.DirectorySearch.FieldName = "SearchText"
        Me.DirectorySearch.Visible = False
        Me.DirectorySearch.OptionsColumn.ShowInCustomizationForm = False
        Me.DirectorySearch.OptionsColumn.AllowShowHide = False
        Me.DirectorySearch.OptionsFilter.AllowFilter = False
        '
        'QuickAddBar
        '
        Me.QuickAddBar.Name = "QuickAddBar"
        Me.QuickAddBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.QuickAddBar.Height = 58
        Me.QuickAddBar.Padding = New System.Windows.Forms.Padding(0, 2, 0, 4)
        Me.QuickAddBar.ColumnCount = 5
        Me.QuickAddBar.RowCount = 2
        '
        'QuickAddBar columns
        '
        Me.QuickAddBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.0!))
        Me.QuickAddBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 17.0!))
        Me.QuickAddBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.QuickAddBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.QuickAddBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 116.0!))
        Me.QuickAddBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.QuickAddBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        '
        'QuickAddBar captions
        '
        SilaLabChrome.ConfigureTopCaption(Me.QuickLabelCaption, "QuickLabelCaption", "الاسم")
        SilaLabChrome.ConfigureTopCaption(Me.QuickKindCaption, "QuickKindCaption", "النوع")
        SilaLabChrome.ConfigureTopCaption(Me.QuickUnitCaption, "QuickUnitCaption", "الوحدة")
        SilaLabChrome.ConfigureTopCaption(Me.QuickExpectedCaption, "QuickExpectedCaption", "المعدل الطبيعي")
        '
        'QuickAddBar inputs
        '
        SilaLabChrome.ConfigureEditor(Me.QuickLabel, "QuickLabel", "تحليل جديد، مثل Ferritin")
        Me.QuickLabel.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.QuickLabel.Properties.MaxLength = 200
        Me.QuickLabel.ToolTip = "اسم التحليل الجديد في هذا القالب؛ Enter ينتقل إلى الخانة التالية"
        SilaLabChrome.ConfigureEditor(Me.QuickKind, "QuickKind", "")
        Me.QuickKind.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.QuickKind.ToolTip = "نوع القيمة: رقم، اختيار من قائمة، نص طويل أو تاريخ"
        Me.QuickKind.Properties.Buttons.Clear()
        Me.QuickKind.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.QuickKind.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.QuickKind.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("رقم", "Numeric", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("اختيار من قائمة", "Qualitative", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("نص طويل", "Narrative", -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تاريخ", "DateText", -1)})
        Me.QuickKind.EditValue = "Numeric"
        SilaLabChrome.ConfigureEditor(Me.QuickUnit, "QuickUnit", "mg/dL")
        Me.QuickUnit.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.QuickUnit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QuickUnit.Properties.MaxLength = 500
        Me.QuickUnit.ToolTip = "وحدة التحليل (فارغ = 1)، أو عدة وحدات مثل mg/dL|mmol/L. لحقل «اختيار من قائمة»: الخيارات مثل Negative|Positive"
        SilaLabChrome.ConfigureEditor(Me.QuickExpected, "QuickExpected", "30 - 400")
        Me.QuickExpected.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.QuickExpected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QuickExpected.Properties.MaxLength = 500
        Me.QuickExpected.ToolTip = "المعدل الطبيعي (اختياري)، مثل 30 - 400؛ Enter يضيف الحقل"
        SilaLabChrome.ConfigureCommand(Me.BtnQuickAdd, "BtnQuickAdd", "إضافة", "إضافة الحقل إلى القالب المختار (مباشرة، بلا نسخة جديدة) أو إلى القالب الذي تعدّله", "AddSvg", resources, 112)
        Me.BtnQuickAdd.Margin = New System.Windows.Forms.Padding(2, 0, 2, 4)
        Me.BtnQuickAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        '
        'QuickAddBar assemble
        '
        Me.QuickAddBar.Controls.Add(Me.QuickLabelCaption, 0, 0)
        Me.QuickAddBar.Controls.Add(Me.QuickKindCaption, 1, 0)
        Me.QuickAddBar.Controls.Add(Me.QuickUnitCaption, 2, 0)
        Me.QuickAddBar.Controls.Add(Me.QuickExpectedCaption, 3, 0)
        Me.QuickAddBar.Controls.Add(Me.QuickLabel, 0, 1)
        Me.QuickAddBar.Controls.Add(Me.QuickKind, 1, 1)
        Me.QuickAddBar.Controls.Add(Me.QuickUnit, 2, 1)
        Me.QuickAddBar.Controls.Add(Me.QuickExpected, 3, 1)
        Me.QuickAddBar.Controls.Add(Me.BtnQuickAdd, 4, 0)
        Me.QuickAddBar.SetRowSpan(Me.BtnQuickAdd, 2)
        '
        'FieldView behavior
        '
        Me.FieldView.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseUp
        '
        'drag-drop
        '
        Me.FieldGrid.AllowDrop = True
        Me.DirectoryGrid.AllowDrop = True
        '
        'Body.Panel1 / Body.Panel2
        '
        Me.Body.Panel1.Controls.Add(Me.DirectoryGrid)
        Me.Body.Panel2.Controls.Add(Me.FieldGrid)
        Me.Body.Panel2.Controls.Add(Me.QuickAddBar)
        '
        'FrmLabTemplateMap form
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabTemplateMap", "المختبر | إعداد القوالب", New System.Drawing.Size(1200, 700), New System.Drawing.Size(1050, 600))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.TemplateGroup)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.TemplateGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TemplateGroup.ResumeLayout(False)
        Me.Header.ResumeLayout(False)
        CType(Me.TemplateSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemplateSearchView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceSearchView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NameEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TitleEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrintNoteEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KindSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TubeTypeSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OrderEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FieldView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KindRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickLabel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickKind.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickExpected.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.QuickAddBar.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
