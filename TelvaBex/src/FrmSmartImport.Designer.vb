Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

Partial Class FrmSmartImport
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmSmartImport))
        PanelHeader = New DevExpress.XtraEditors.PanelControl()
        LblSummary = New DevExpress.XtraEditors.LabelControl()
        HeaderCommands = New FlowLayoutPanel()
        BtnErrorsOnly = New DevExpress.XtraEditors.CheckButton()
        BtnAcceptVisible = New DevExpress.XtraEditors.SimpleButton()
        BtnOptionalGroup = New DevExpress.XtraEditors.CheckButton()
        BtnEmptyColumns = New DevExpress.XtraEditors.CheckButton()
        ChkBackupBefore = New DevExpress.XtraEditors.CheckEdit()
        ChkSaveValidOnly = New DevExpress.XtraEditors.CheckEdit()
        CmbSheet = New DevExpress.XtraEditors.ComboBoxEdit()
        LblSheet = New DevExpress.XtraEditors.LabelControl()
        LblSource = New DevExpress.XtraEditors.LabelControl()
        SplitMain = New DevExpress.XtraEditors.SplitContainerControl()
        GroupNewValues = New DevExpress.XtraEditors.GroupControl()
        TreeNewValues = New DevExpress.XtraTreeList.TreeList()
        RepNewValueMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        colNewValue = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        colNewKind = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        colNewRows = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        LblNewValuesHint = New DevExpress.XtraEditors.LabelControl()
        GridControl1 = New DevExpress.XtraGrid.GridControl()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        colRowNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        colError = New DevExpress.XtraGrid.Columns.GridColumn()
        colAccept = New DevExpress.XtraGrid.Columns.GridColumn()
        RepTextEdit = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        RepAccept = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        RepAccepted = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        PanelCommands = New DevExpress.XtraEditors.PanelControl()
        LblProgress = New LabelControl()
        BtnClear = New DevExpress.XtraEditors.SimpleButton()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnTemplate = New DevExpress.XtraEditors.SimpleButton()
        BtnExportDocument = New DevExpress.XtraEditors.SimpleButton()
        BtnMapping = New DevExpress.XtraEditors.SimpleButton()
        BtnDeleteRows = New DevExpress.XtraEditors.SimpleButton()
        BtnAddRow = New DevExpress.XtraEditors.SimpleButton()
        BtnOpenFile = New DevExpress.XtraEditors.SimpleButton()
        BtnPaste = New DevExpress.XtraEditors.SimpleButton()
        BtnValidate = New DevExpress.XtraEditors.SimpleButton()
        BtnSave = New DevExpress.XtraEditors.SimpleButton()
        ToolTipController1 = New DevExpress.Utils.ToolTipController(components)
        XtraOpenFileDialog1 = New DevExpress.XtraEditors.XtraOpenFileDialog(components)
        XtraSaveFileDialog1 = New DevExpress.XtraEditors.XtraSaveFileDialog(components)
        PopupMenuGrid = New DevExpress.XtraBars.PopupMenu(components)
        MnuPasteCells = New DevExpress.XtraBars.BarButtonItem()
        MnuPasteRows = New DevExpress.XtraBars.BarButtonItem()
        MnuFillDown = New DevExpress.XtraBars.BarButtonItem()
        MnuClearCells = New DevExpress.XtraBars.BarButtonItem()
        MnuDeleteRows = New DevExpress.XtraBars.BarButtonItem()
        MnuUndo = New DevExpress.XtraBars.BarButtonItem()
        MnuRedo = New DevExpress.XtraBars.BarButtonItem()
        MnuApplySuggestion = New DevExpress.XtraBars.BarButtonItem()
        BarManager1 = New DevExpress.XtraBars.BarManager(components)
        barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        CType(PanelHeader, ComponentModel.ISupportInitialize).BeginInit()
        PanelHeader.SuspendLayout()
        HeaderCommands.SuspendLayout()
        CType(ChkBackupBefore.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ChkSaveValidOnly.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(CmbSheet.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SplitMain, ComponentModel.ISupportInitialize).BeginInit()
        CType(SplitMain.Panel1, ComponentModel.ISupportInitialize).BeginInit()
        SplitMain.Panel1.SuspendLayout()
        CType(SplitMain.Panel2, ComponentModel.ISupportInitialize).BeginInit()
        SplitMain.Panel2.SuspendLayout()
        SplitMain.SuspendLayout()
        CType(GroupNewValues, ComponentModel.ISupportInitialize).BeginInit()
        GroupNewValues.SuspendLayout()
        CType(TreeNewValues, ComponentModel.ISupportInitialize).BeginInit()
        CType(RepNewValueMemo, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridControl1, ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, ComponentModel.ISupportInitialize).BeginInit()
        CType(RepTextEdit, ComponentModel.ISupportInitialize).BeginInit()
        CType(RepAccept, ComponentModel.ISupportInitialize).BeginInit()
        CType(RepAccepted, ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelCommands, ComponentModel.ISupportInitialize).BeginInit()
        PanelCommands.SuspendLayout()
        CType(PopupMenuGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(BarManager1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' PanelHeader
        ' 
        PanelHeader.Controls.Add(LblSummary)
        PanelHeader.Controls.Add(HeaderCommands)
        PanelHeader.Dock = DockStyle.Top
        PanelHeader.Location = New Point(0, 0)
        PanelHeader.Name = "PanelHeader"
        PanelHeader.Padding = New Padding(4)
        PanelHeader.Size = New Size(1280, 45)
        PanelHeader.TabIndex = 0
        ' 
        ' HeaderCommands
        ' 
        HeaderCommands.AutoSize = True
        HeaderCommands.AutoSizeMode = AutoSizeMode.GrowAndShrink
        HeaderCommands.Controls.Add(LblSource)
        HeaderCommands.Controls.Add(LblSheet)
        HeaderCommands.Controls.Add(CmbSheet)
        HeaderCommands.Controls.Add(ChkSaveValidOnly)
        HeaderCommands.Controls.Add(BtnErrorsOnly)
        HeaderCommands.Controls.Add(BtnAcceptVisible)
        HeaderCommands.Controls.Add(ChkBackupBefore)
        HeaderCommands.Controls.Add(BtnEmptyColumns)
        HeaderCommands.Controls.Add(BtnOptionalGroup)
        HeaderCommands.Dock = DockStyle.Right
        HeaderCommands.Location = New Point(300, 4)
        HeaderCommands.Margin = New Padding(0)
        HeaderCommands.Name = "HeaderCommands"
        HeaderCommands.Padding = New Padding(0, 2, 0, 0)
        HeaderCommands.Size = New Size(976, 37)
        HeaderCommands.TabIndex = 0
        HeaderCommands.WrapContents = False
        ' 
        ' LblSummary
        ' 
        LblSummary.Appearance.Options.UseTextOptions = True
        LblSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LblSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblSummary.AutoSizeMode = LabelAutoSizeMode.Horizontal
        LblSummary.Dock = DockStyle.Fill
        LblSummary.Location = New Point(6, 6)
        LblSummary.Name = "LblSummary"
        LblSummary.Size = New Size(272, 33)
        LblSummary.TabIndex = 6
        LblSummary.Text = "الأسطر : 0   |   صحيح : 0   |   تحذير : 0   |   خطأ : 0"
        ' 
        ' BtnErrorsOnly
        ' 
        BtnErrorsOnly.Margin = New Padding(2, 0, 2, 0)
        BtnErrorsOnly.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        BtnErrorsOnly.ImageOptions.SvgImage = CType(resources.GetObject("BtnErrorsOnly.ImageOptions.SvgImage"), SvgImage)
        BtnErrorsOnly.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnErrorsOnly.Location = New Point(398, 6)
        BtnErrorsOnly.Name = "BtnErrorsOnly"
        BtnErrorsOnly.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnErrorsOnly.Size = New Size(130, 33)
        BtnErrorsOnly.TabIndex = 5
        BtnErrorsOnly.TabStop = False
        BtnErrorsOnly.Text = "الأخطاء فقط"
        BtnErrorsOnly.ToolTip = "عرض الأسطر التي فيها أخطاء فقط"
        ' 
        ' BtnAcceptVisible
        ' 
        BtnAcceptVisible.Margin = New Padding(2, 0, 2, 0)
        BtnAcceptVisible.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        BtnAcceptVisible.ImageOptions.SvgImage = CType(resources.GetObject("BtnAcceptVisible.ImageOptions.SvgImage"), SvgImage)
        BtnAcceptVisible.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnAcceptVisible.Location = New Point(278, 6)
        BtnAcceptVisible.Name = "BtnAcceptVisible"
        BtnAcceptVisible.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAcceptVisible.Size = New Size(175, 33)
        BtnAcceptVisible.TabIndex = 6
        BtnAcceptVisible.TabStop = False
        BtnAcceptVisible.Text = "تجاوز الظاهر"
        BtnAcceptVisible.ToolTip = "تجاوز أخطاء كل الأسطر الظاهرة الآن (فلتر «الأخطاء فقط» أو فلتر عمود)؛ اضغط مرة ثانية لإلغاء التجاوز عنها"
        BtnAcceptVisible.Visible = False
        ' 
        ' BtnOptionalGroup
        ' 
        BtnOptionalGroup.Margin = New Padding(2, 0, 2, 0)
        BtnOptionalGroup.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        BtnOptionalGroup.ImageOptions.SvgImage = CType(resources.GetObject("BtnOptionalGroup.ImageOptions.SvgImage"), SvgImage)
        BtnOptionalGroup.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnOptionalGroup.Location = New Point(278, 6)
        BtnOptionalGroup.Name = "BtnOptionalGroup"
        BtnOptionalGroup.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnOptionalGroup.Size = New Size(150, 33)
        BtnOptionalGroup.TabIndex = 7
        BtnOptionalGroup.TabStop = False
        BtnOptionalGroup.Text = "أعمدة إضافية"
        BtnOptionalGroup.ToolTip = "إظهار أعمدة البيانات الإضافية أو إخفاؤها في آخر الشبكة؛ يُحفظ اختيارك لك وحدك"
        BtnOptionalGroup.Visible = False
        ' 
        ' BtnEmptyColumns
        ' 
        BtnEmptyColumns.Margin = New Padding(2, 0, 2, 0)
        BtnEmptyColumns.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        BtnEmptyColumns.ImageOptions.SvgImage = CType(resources.GetObject("BtnEmptyColumns.ImageOptions.SvgImage"), SvgImage)
        BtnEmptyColumns.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnEmptyColumns.Location = New Point(158, 6)
        BtnEmptyColumns.Name = "BtnEmptyColumns"
        BtnEmptyColumns.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnEmptyColumns.Size = New Size(160, 33)
        BtnEmptyColumns.TabIndex = 8
        BtnEmptyColumns.TabStop = False
        BtnEmptyColumns.Text = "الأعمدة الفارغة"
        BtnEmptyColumns.ToolTip = "إظهار الأعمدة التي لا قيمة فيها في هذا الملف (مدموجة أو فارغة) أو إخفاؤها"
        BtnEmptyColumns.Visible = False
        ' 
        ' ChkBackupBefore
        ' 
        ChkBackupBefore.Margin = New Padding(2, 0, 2, 0)
        ChkBackupBefore.Location = New Point(518, 6)
        ChkBackupBefore.Name = "ChkBackupBefore"
        ChkBackupBefore.Properties.AutoHeight = False
        ChkBackupBefore.Properties.Caption = "نسخة احتياطية قبل الحفظ"
        ChkBackupBefore.Size = New Size(185, 33)
        ChkBackupBefore.TabIndex = 4
        ChkBackupBefore.TabStop = False
        ' 
        ' ChkSaveValidOnly
        ' 
        ChkSaveValidOnly.Margin = New Padding(2, 0, 2, 0)
        ChkSaveValidOnly.Location = New Point(698, 6)
        ChkSaveValidOnly.Name = "ChkSaveValidOnly"
        ChkSaveValidOnly.Properties.AutoHeight = False
        ChkSaveValidOnly.Properties.Caption = "حفظ الصحيح فقط"
        ChkSaveValidOnly.Size = New Size(135, 33)
        ChkSaveValidOnly.TabIndex = 3
        ChkSaveValidOnly.TabStop = False
        ChkSaveValidOnly.ToolTip = "تجاهل الأسطر الخاطئة وحفظ الأسطر الصحيحة"
        ' 
        ' CmbSheet
        ' 
        CmbSheet.Margin = New Padding(2, 0, 2, 0)
        CmbSheet.Location = New Point(838, 6)
        CmbSheet.Name = "CmbSheet"
        CmbSheet.Properties.Appearance.Options.UseTextOptions = True
        CmbSheet.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CmbSheet.Properties.AutoHeight = False
        CmbSheet.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        CmbSheet.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CmbSheet.Size = New Size(160, 33)
        CmbSheet.TabIndex = 2
        CmbSheet.Visible = False
        ' 
        ' LblSheet
        ' 
        LblSheet.Appearance.Options.UseTextOptions = True
        LblSheet.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        LblSheet.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblSheet.AutoSizeMode = LabelAutoSizeMode.Horizontal
        LblSheet.Margin = New Padding(2, 0, 2, 0)
        LblSheet.Location = New Point(998, 6)
        LblSheet.Name = "LblSheet"
        LblSheet.Size = New Size(56, 33)
        LblSheet.TabIndex = 1
        LblSheet.Text = "الورقة :"
        LblSheet.Visible = False
        ' 
        ' LblSource
        ' 
        LblSource.Appearance.Options.UseTextOptions = True
        LblSource.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        LblSource.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        LblSource.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblSource.AutoSizeMode = LabelAutoSizeMode.Horizontal
        LblSource.Margin = New Padding(2, 0, 2, 0)
        LblSource.Location = New Point(1054, 6)
        LblSource.Name = "LblSource"
        LblSource.Size = New Size(200, 33)
        LblSource.TabIndex = 0
        LblSource.Text = "الصق من إكسل (Ctrl+V) أو افتح ملفاً"
        ' 
        ' SplitMain
        ' 
        SplitMain.Dock = DockStyle.Fill
        SplitMain.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        SplitMain.Location = New Point(0, 45)
        SplitMain.Name = "SplitMain"
        ' 
        ' SplitMain.Panel1
        ' 
        SplitMain.Panel1.Controls.Add(GroupNewValues)
        SplitMain.Panel1.Text = "Panel1"
        ' 
        ' SplitMain.Panel2
        ' 
        SplitMain.Panel2.Controls.Add(GridControl1)
        SplitMain.Panel2.Text = "Panel2"
        SplitMain.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel2
        SplitMain.Size = New Size(1280, 630)
        SplitMain.SplitterPosition = 320
        SplitMain.TabIndex = 1
        ' 
        ' GroupNewValues
        ' 
        GroupNewValues.AppearanceCaption.Options.UseTextOptions = True
        GroupNewValues.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GroupNewValues.Controls.Add(TreeNewValues)
        GroupNewValues.Controls.Add(LblNewValuesHint)
        GroupNewValues.Dock = DockStyle.Fill
        GroupNewValues.Location = New Point(0, 0)
        GroupNewValues.Name = "GroupNewValues"
        GroupNewValues.Size = New Size(320, 630)
        GroupNewValues.TabIndex = 0
        GroupNewValues.Text = "قيم جديدة سيتم إنشاؤها عند الحفظ"
        ' 
        ' TreeNewValues
        ' 
        TreeNewValues.Appearance.HeaderPanel.Options.UseTextOptions = True
        TreeNewValues.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeNewValues.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeNewValues.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {colNewValue, colNewKind, colNewRows})
        TreeNewValues.Dock = DockStyle.Fill
        TreeNewValues.Location = New Point(2, 23)
        TreeNewValues.Name = "TreeNewValues"
        TreeNewValues.OptionsBehavior.Editable = False
        TreeNewValues.OptionsSelection.EnableAppearanceFocusedCell = False
        TreeNewValues.OptionsView.ShowIndicator = False
        TreeNewValues.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {RepNewValueMemo})
        TreeNewValues.Size = New Size(316, 569)
        TreeNewValues.TabIndex = 0
        TreeNewValues.TabStop = False
        ' 
        ' colNewValue
        ' 
        colNewValue.AppearanceCell.Options.UseTextOptions = True
        colNewValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colNewValue.AppearanceHeader.Options.UseTextOptions = True
        colNewValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colNewValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colNewValue.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        colNewValue.Caption = "القيمة"
        colNewValue.ColumnEdit = RepNewValueMemo
        colNewValue.FieldName = "NewValue"
        colNewValue.MinWidth = 120
        colNewValue.Name = "colNewValue"
        colNewValue.UnboundDataType = GetType(String)
        colNewValue.Visible = True
        colNewValue.VisibleIndex = 0
        colNewValue.Width = 196
        ' 
        ' colNewKind
        ' 
        colNewKind.AppearanceCell.Options.UseTextOptions = True
        colNewKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colNewKind.AppearanceHeader.Options.UseTextOptions = True
        colNewKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colNewKind.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colNewKind.Caption = "النوع"
        colNewKind.FieldName = "NewKind"
        colNewKind.Name = "colNewKind"
        colNewKind.UnboundDataType = GetType(String)
        colNewKind.Visible = True
        colNewKind.VisibleIndex = 1
        colNewKind.Width = 56
        ' 
        ' colNewRows
        ' 
        colNewRows.AppearanceCell.Options.UseTextOptions = True
        colNewRows.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colNewRows.AppearanceHeader.Options.UseTextOptions = True
        colNewRows.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colNewRows.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colNewRows.Caption = "الأسطر"
        colNewRows.FieldName = "NewRows"
        colNewRows.Name = "colNewRows"
        colNewRows.UnboundDataType = GetType(Integer)
        colNewRows.Visible = True
        colNewRows.VisibleIndex = 2
        colNewRows.Width = 48
        ' 
        ' LblNewValuesHint
        ' 
        LblNewValuesHint.Appearance.Options.UseTextOptions = True
        LblNewValuesHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LblNewValuesHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblNewValuesHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblNewValuesHint.AutoSizeMode = LabelAutoSizeMode.Horizontal
        LblNewValuesHint.Dock = DockStyle.Bottom
        LblNewValuesHint.Location = New Point(2, 592)
        LblNewValuesHint.Name = "LblNewValuesHint"
        LblNewValuesHint.Size = New Size(316, 36)
        LblNewValuesHint.TabIndex = 1
        LblNewValuesHint.Text = "لا يتم إنشاء أي قيمة قبل تأكيد الحفظ"
        ' 
        ' GridControl1
        ' 
        GridControl1.AllowDrop = True
        GridControl1.Dock = DockStyle.Fill
        GridControl1.Location = New Point(0, 0)
        GridControl1.MainView = GridView1
        GridControl1.Name = "GridControl1"
        GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {RepTextEdit, RepAccept, RepAccepted})
        GridControl1.Size = New Size(1280, 630)
        GridControl1.TabIndex = 0
        GridControl1.ToolTipController = ToolTipController1
        GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {GridView1})
        ' 
        ' GridView1
        ' 
        GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Row.Options.UseTextOptions = True
        GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colRowNo, colStatus, colAccept, colError})
        GridView1.GridControl = GridControl1
        GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        GridView1.Name = "GridView1"
        GridView1.OptionsBehavior.Editable = True
        GridView1.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDownFocused
        GridView1.OptionsClipboard.AllowCopy = DevExpress.Utils.DefaultBoolean.True
        GridView1.OptionsClipboard.PasteMode = DevExpress.Export.PasteMode.Update
        GridView1.OptionsCustomization.AllowGroup = False
        GridView1.OptionsSelection.MultiSelect = True
        GridView1.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CellSelect
        GridView1.OptionsView.ColumnAutoWidth = False
        GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
        GridView1.OptionsView.ShowAutoFilterRow = True
        GridView1.OptionsView.ShowFooter = True
        GridView1.OptionsView.ShowGroupPanel = False
        ' 
        ' colRowNo
        ' 
        colRowNo.Caption = "#"
        colRowNo.AppearanceCell.Options.UseTextOptions = True
        colRowNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colRowNo.AppearanceHeader.Options.UseTextOptions = True
        colRowNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colRowNo.FieldName = "RowNo"
        colRowNo.MinWidth = 45
        colRowNo.Name = "colRowNo"
        colRowNo.OptionsColumn.AllowEdit = False
        colRowNo.OptionsColumn.TabStop = False
        colRowNo.Visible = True
        colRowNo.VisibleIndex = 0
        colRowNo.Width = 50
        ' 
        ' colStatus
        ' 
        colStatus.Caption = "الحالة"
        colStatus.AppearanceCell.Options.UseTextOptions = True
        colStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colStatus.AppearanceHeader.Options.UseTextOptions = True
        colStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colStatus.FieldName = "StatusText"
        colStatus.MinWidth = 80
        colStatus.Name = "colStatus"
        colStatus.OptionsColumn.AllowEdit = False
        colStatus.OptionsColumn.TabStop = False
        colStatus.Visible = True
        colStatus.VisibleIndex = 1
        colStatus.Width = 90
        ' 
        ' colError
        ' 
        colError.AppearanceCell.Options.UseTextOptions = True
        colError.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colError.AppearanceHeader.Options.UseTextOptions = True
        colError.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colError.AppearanceCell.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        colError.Caption = "ملاحظات التحقق"
        colError.FieldName = "ErrorText"
        colError.MinWidth = 220
        colError.Name = "colError"
        colError.OptionsColumn.AllowEdit = False
        colError.OptionsColumn.TabStop = False
        colError.Visible = True
        colError.VisibleIndex = 3
        colError.Width = 320
        ' 
        ' colAccept
        ' 
        colAccept.Caption = "تجاوز"
        colAccept.AppearanceCell.Options.UseTextOptions = True
        colAccept.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAccept.AppearanceHeader.Options.UseTextOptions = True
        colAccept.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colAccept.ColumnEdit = RepAccept
        colAccept.FieldName = "AcceptCaption"
        colAccept.MinWidth = 110
        colAccept.Name = "colAccept"
        colAccept.OptionsColumn.AllowEdit = False
        colAccept.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        colAccept.OptionsColumn.FixedWidth = True
        colAccept.OptionsColumn.TabStop = False
        colAccept.OptionsFilter.AllowFilter = False
        colAccept.ToolTip = "تجاوز أخطاء السطر والاستمرار به؛ اضغط مرة ثانية لإلغاء التجاوز"
        colAccept.Visible = True
        colAccept.VisibleIndex = 2
        colAccept.Width = 120
        ' 
        ' RepAccept
        ' 
        RepAccept.AutoHeight = False
        RepAccept.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        RepAccept.Buttons(0).Caption = "✓ تجاوز"
        RepAccept.Buttons(0).Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph
        RepAccept.Buttons(0).ToolTip = "تجاوز أخطاء هذا السطر والاستمرار به"
        RepAccept.Name = "RepAccept"
        RepAccept.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        ' 
        ' RepAccepted
        ' 
        RepAccepted.AutoHeight = False
        RepAccepted.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        RepAccepted.Buttons(0).Caption = "↶ إلغاء التجاوز"
        RepAccepted.Buttons(0).Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph
        RepAccepted.Buttons(0).ToolTip = "إرجاع أخطاء هذا السطر كما كانت"
        RepAccepted.Name = "RepAccepted"
        RepAccepted.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        ' 
        ' RepTextEdit
        ' 
        RepTextEdit.Appearance.Options.UseTextOptions = True
        RepTextEdit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        RepTextEdit.AutoHeight = False
        RepTextEdit.Name = "RepTextEdit"
        ' 
        ' PanelCommands
        ' 
        PanelCommands.Controls.Add(LblProgress)
        PanelCommands.Controls.Add(BtnClear)
        PanelCommands.Controls.Add(BtnPrint)
        PanelCommands.Controls.Add(BtnExportDocument)
        PanelCommands.Controls.Add(BtnTemplate)
        PanelCommands.Controls.Add(BtnMapping)
        PanelCommands.Controls.Add(BtnDeleteRows)
        PanelCommands.Controls.Add(BtnAddRow)
        PanelCommands.Controls.Add(BtnOpenFile)
        PanelCommands.Controls.Add(BtnPaste)
        PanelCommands.Controls.Add(BtnValidate)
        PanelCommands.Controls.Add(BtnSave)
        PanelCommands.Dock = DockStyle.Bottom
        PanelCommands.Location = New Point(0, 675)
        PanelCommands.Name = "PanelCommands"
        PanelCommands.Size = New Size(1280, 45)
        PanelCommands.TabIndex = 2
        ' 
        ' LblProgress
        ' 
        LblProgress.Appearance.Options.UseTextOptions = True
        LblProgress.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LblProgress.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblProgress.AutoSizeMode = LabelAutoSizeMode.Horizontal
        LblProgress.Dock = DockStyle.Fill
        LblProgress.Location = New Point(53, 2)
        LblProgress.Name = "LblProgress"
        LblProgress.Size = New Size(664, 41)
        LblProgress.TabIndex = 11
        ' 
        ' BtnClear
        ' 
        BtnClear.Dock = DockStyle.Right
        BtnClear.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnClear.ImageOptions.SvgImage = CType(resources.GetObject("BtnClear.ImageOptions.SvgImage"), SvgImage)
        BtnClear.Location = New Point(717, 2)
        BtnClear.Name = "BtnClear"
        BtnClear.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnClear.Size = New Size(51, 41)
        BtnClear.TabIndex = 9
        BtnClear.TabStop = False
        BtnClear.ToolTip = "جديد - تفريغ الأسطر (F1)"
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Dock = DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), SvgImage)
        BtnPrint.Location = New Point(768, 2)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New Size(51, 41)
        BtnPrint.TabIndex = 8
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F12)"
        ' 
        ' BtnTemplate
        ' 
        BtnTemplate.Dock = DockStyle.Right
        BtnTemplate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnTemplate.ImageOptions.SvgImage = CType(resources.GetObject("BtnTemplate.ImageOptions.SvgImage"), SvgImage)
        BtnTemplate.Location = New Point(819, 2)
        BtnTemplate.Name = "BtnTemplate"
        BtnTemplate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnTemplate.Size = New Size(51, 41)
        BtnTemplate.TabIndex = 7
        BtnTemplate.TabStop = False
        BtnTemplate.ToolTip = "تنزيل ملف إكسل بعناوين الأعمدة (اختياري)"
        ' 
        ' BtnExportDocument
        ' 
        BtnExportDocument.Dock = DockStyle.Left
        BtnExportDocument.ImageOptions.SvgImage = CType(resources.GetObject("BtnExportDocument.ImageOptions.SvgImage"), SvgImage)
        BtnExportDocument.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnExportDocument.Name = "BtnExportDocument"
        BtnExportDocument.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnExportDocument.Size = New Size(142, 41)
        BtnExportDocument.Text = "تصدير المستند"
        BtnExportDocument.ToolTip = "تصدير النسخة المحفوظة من المستند الحالي إلى ملف إكسل"
        BtnExportDocument.Visible = False
        ' 
        ' BtnMapping
        ' 
        BtnMapping.Dock = DockStyle.Right
        BtnMapping.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnMapping.ImageOptions.SvgImage = CType(resources.GetObject("BtnMapping.ImageOptions.SvgImage"), SvgImage)
        BtnMapping.Location = New Point(870, 2)
        BtnMapping.Name = "BtnMapping"
        BtnMapping.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnMapping.Size = New Size(51, 41)
        BtnMapping.TabIndex = 6
        BtnMapping.TabStop = False
        BtnMapping.ToolTip = "ربط أعمدة آخر ملف أو لصق"
        ' 
        ' BtnDeleteRows
        ' 
        BtnDeleteRows.Dock = DockStyle.Right
        BtnDeleteRows.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnDeleteRows.ImageOptions.SvgImage = CType(resources.GetObject("BtnDeleteRows.ImageOptions.SvgImage"), SvgImage)
        BtnDeleteRows.Location = New Point(921, 2)
        BtnDeleteRows.Name = "BtnDeleteRows"
        BtnDeleteRows.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnDeleteRows.Size = New Size(51, 41)
        BtnDeleteRows.TabIndex = 5
        BtnDeleteRows.TabStop = False
        BtnDeleteRows.ToolTip = "حذف الأسطر المحددة (Ctrl+Delete)"
        ' 
        ' BtnAddRow
        ' 
        BtnAddRow.Dock = DockStyle.Right
        BtnAddRow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnAddRow.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddRow.ImageOptions.SvgImage"), SvgImage)
        BtnAddRow.Location = New Point(972, 2)
        BtnAddRow.Name = "BtnAddRow"
        BtnAddRow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAddRow.Size = New Size(51, 41)
        BtnAddRow.TabIndex = 4
        BtnAddRow.TabStop = False
        BtnAddRow.ToolTip = "إضافة سطر: الكتابة في السطر الفارغ أسفل الشبكة، وEnter ينقل للخلية التالية"
        ' 
        ' BtnOpenFile
        ' 
        BtnOpenFile.Dock = DockStyle.Right
        BtnOpenFile.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnOpenFile.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpenFile.ImageOptions.SvgImage"), SvgImage)
        BtnOpenFile.Location = New Point(1023, 2)
        BtnOpenFile.Name = "BtnOpenFile"
        BtnOpenFile.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnOpenFile.Size = New Size(51, 41)
        BtnOpenFile.TabIndex = 3
        BtnOpenFile.TabStop = False
        BtnOpenFile.ToolTip = "فتح ملف إكسل أو CSV (أي شكل)"
        ' 
        ' BtnPaste
        ' 
        BtnPaste.Dock = DockStyle.Right
        BtnPaste.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnPaste.ImageOptions.SvgImage = CType(resources.GetObject("BtnPaste.ImageOptions.SvgImage"), SvgImage)
        BtnPaste.Location = New Point(1074, 2)
        BtnPaste.Name = "BtnPaste"
        BtnPaste.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPaste.Size = New Size(51, 41)
        BtnPaste.TabIndex = 2
        BtnPaste.TabStop = False
        BtnPaste.ToolTip = "لصق كأسطر جديدة من الحافظة (Ctrl+V داخل الشبكة يلصق فوق الخلايا)"
        ' 
        ' BtnValidate
        ' 
        BtnValidate.Dock = DockStyle.Right
        BtnValidate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnValidate.ImageOptions.SvgImage = CType(resources.GetObject("BtnValidate.ImageOptions.SvgImage"), SvgImage)
        BtnValidate.Location = New Point(1125, 2)
        BtnValidate.Name = "BtnValidate"
        BtnValidate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnValidate.Size = New Size(51, 41)
        BtnValidate.TabIndex = 1
        BtnValidate.TabStop = False
        BtnValidate.ToolTip = "التحقق من البيانات (F5)"
        ' 
        ' BtnSave
        ' 
        BtnSave.Dock = DockStyle.Right
        BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), SvgImage)
        BtnSave.Location = New Point(1176, 2)
        BtnSave.Name = "BtnSave"
        BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSave.Size = New Size(51, 41)
        BtnSave.TabIndex = 0
        BtnSave.TabStop = False
        BtnSave.ToolTip = "تخزين (F10)"
        ' 
        ' XtraOpenFileDialog1
        ' 
        XtraOpenFileDialog1.Filter = "ملفات إكسل|*.xlsx;*.xls;*.xlsm;*.xlsb|ملفات CSV|*.csv;*.tsv;*.txt|كل الملفات|*.*"
        XtraOpenFileDialog1.Title = "فتح ملف للاستيراد"
        ' 
        ' XtraSaveFileDialog1
        ' 
        XtraSaveFileDialog1.DefaultExt = "xlsx"
        XtraSaveFileDialog1.Filter = "ملف إكسل|*.xlsx"
        XtraSaveFileDialog1.Title = "الرجاء إختيار مكان حفظ ملف الإكسيل"
        ' 
        ' PopupMenuGrid
        ' 
        PopupMenuGrid.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(MnuApplySuggestion), New DevExpress.XtraBars.LinkPersistInfo(MnuPasteCells, True), New DevExpress.XtraBars.LinkPersistInfo(MnuPasteRows), New DevExpress.XtraBars.LinkPersistInfo(MnuFillDown, True), New DevExpress.XtraBars.LinkPersistInfo(MnuClearCells), New DevExpress.XtraBars.LinkPersistInfo(MnuDeleteRows), New DevExpress.XtraBars.LinkPersistInfo(MnuUndo, True), New DevExpress.XtraBars.LinkPersistInfo(MnuRedo)})
        PopupMenuGrid.Manager = BarManager1
        PopupMenuGrid.Name = "PopupMenuGrid"
        ' 
        ' MnuPasteCells
        ' 
        MnuPasteCells.Caption = "لصق فوق الخلايا"
        MnuPasteCells.Id = 0
        MnuPasteCells.ImageOptions.SvgImage = CType(resources.GetObject("MnuPasteCells.ImageOptions.SvgImage"), SvgImage)
        MnuPasteCells.Name = "MnuPasteCells"
        MnuPasteCells.ShortcutKeyDisplayString = "Ctrl+V"
        ' 
        ' MnuPasteRows
        ' 
        MnuPasteRows.Caption = "لصق كأسطر جديدة"
        MnuPasteRows.Id = 1
        MnuPasteRows.ImageOptions.SvgImage = CType(resources.GetObject("MnuPasteRows.ImageOptions.SvgImage"), SvgImage)
        MnuPasteRows.Name = "MnuPasteRows"
        ' 
        ' MnuFillDown
        ' 
        MnuFillDown.Caption = "تعبئة للأسفل"
        MnuFillDown.Id = 2
        MnuFillDown.ImageOptions.SvgImage = CType(resources.GetObject("MnuFillDown.ImageOptions.SvgImage"), SvgImage)
        MnuFillDown.Name = "MnuFillDown"
        MnuFillDown.ShortcutKeyDisplayString = "Ctrl+D"
        ' 
        ' MnuClearCells
        ' 
        MnuClearCells.Caption = "مسح الخلايا"
        MnuClearCells.Id = 3
        MnuClearCells.ImageOptions.SvgImage = CType(resources.GetObject("MnuClearCells.ImageOptions.SvgImage"), SvgImage)
        MnuClearCells.Name = "MnuClearCells"
        MnuClearCells.ShortcutKeyDisplayString = "Delete"
        ' 
        ' MnuDeleteRows
        ' 
        MnuDeleteRows.Caption = "حذف الأسطر"
        MnuDeleteRows.Id = 4
        MnuDeleteRows.ImageOptions.SvgImage = CType(resources.GetObject("MnuDeleteRows.ImageOptions.SvgImage"), SvgImage)
        MnuDeleteRows.Name = "MnuDeleteRows"
        MnuDeleteRows.ShortcutKeyDisplayString = "Ctrl+Delete"
        ' 
        ' MnuUndo
        ' 
        MnuUndo.Caption = "تراجع"
        MnuUndo.Id = 5
        MnuUndo.ImageOptions.SvgImage = CType(resources.GetObject("MnuUndo.ImageOptions.SvgImage"), SvgImage)
        MnuUndo.Name = "MnuUndo"
        MnuUndo.ShortcutKeyDisplayString = "Ctrl+Z"
        ' 
        ' MnuRedo
        ' 
        MnuRedo.Caption = "إعادة"
        MnuRedo.Id = 6
        MnuRedo.ImageOptions.SvgImage = CType(resources.GetObject("MnuRedo.ImageOptions.SvgImage"), SvgImage)
        MnuRedo.Name = "MnuRedo"
        MnuRedo.ShortcutKeyDisplayString = "Ctrl+Y"
        ' 
        ' MnuApplySuggestion
        ' 
        MnuApplySuggestion.Caption = "استبدل بالمقترح"
        MnuApplySuggestion.Id = 7
        MnuApplySuggestion.ImageOptions.SvgImage = CType(resources.GetObject("MnuApplySuggestion.ImageOptions.SvgImage"), SvgImage)
        MnuApplySuggestion.Name = "MnuApplySuggestion"
        ' 
        ' BarManager1
        ' 
        BarManager1.DockControls.Add(barDockControlTop)
        BarManager1.DockControls.Add(barDockControlBottom)
        BarManager1.DockControls.Add(barDockControlLeft)
        BarManager1.DockControls.Add(barDockControlRight)
        BarManager1.Form = Me
        BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {MnuPasteCells, MnuPasteRows, MnuFillDown, MnuClearCells, MnuDeleteRows, MnuUndo, MnuRedo, MnuApplySuggestion})
        BarManager1.MaxItemId = 8
        ' 
        ' barDockControlTop
        ' 
        barDockControlTop.CausesValidation = False
        barDockControlTop.Dock = DockStyle.Top
        barDockControlTop.Location = New Point(0, 0)
        barDockControlTop.Manager = BarManager1
        barDockControlTop.Size = New Size(1280, 0)
        ' 
        ' barDockControlBottom
        ' 
        barDockControlBottom.CausesValidation = False
        barDockControlBottom.Dock = DockStyle.Bottom
        barDockControlBottom.Location = New Point(0, 720)
        barDockControlBottom.Manager = BarManager1
        barDockControlBottom.Size = New Size(1280, 0)
        ' 
        ' barDockControlLeft
        ' 
        barDockControlLeft.CausesValidation = False
        barDockControlLeft.Dock = DockStyle.Left
        barDockControlLeft.Location = New Point(0, 0)
        barDockControlLeft.Manager = BarManager1
        barDockControlLeft.Size = New Size(0, 720)
        ' 
        ' barDockControlRight
        ' 
        barDockControlRight.CausesValidation = False
        barDockControlRight.Dock = DockStyle.Right
        barDockControlRight.Location = New Point(1280, 0)
        barDockControlRight.Manager = BarManager1
        barDockControlRight.Size = New Size(0, 720)
        ' 
        ' FrmSmartImport
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1280, 720)
        Controls.Add(SplitMain)
        Controls.Add(PanelHeader)
        Controls.Add(PanelCommands)
        Controls.Add(barDockControlLeft)
        Controls.Add(barDockControlRight)
        Controls.Add(barDockControlBottom)
        Controls.Add(barDockControlTop)
        Font = New Font("Segoe UI", 9F)
        IconOptions.Image = My.Resources.OS_png
        KeyPreview = True
        MinimumSize = New Size(1024, 600)
        Name = OptionScreenKey
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Tag = "ملفات الإكسيل"
        Text = "الاستيراد الذكي"
        WindowState = FormWindowState.Maximized
        CType(PanelHeader, ComponentModel.ISupportInitialize).EndInit()
        PanelHeader.ResumeLayout(False)
        PanelHeader.PerformLayout()
        HeaderCommands.ResumeLayout(False)
        CType(ChkBackupBefore.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ChkSaveValidOnly.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(CmbSheet.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SplitMain.Panel1, ComponentModel.ISupportInitialize).EndInit()
        SplitMain.Panel1.ResumeLayout(False)
        CType(SplitMain.Panel2, ComponentModel.ISupportInitialize).EndInit()
        SplitMain.Panel2.ResumeLayout(False)
        CType(SplitMain, ComponentModel.ISupportInitialize).EndInit()
        SplitMain.ResumeLayout(False)
        CType(GroupNewValues, ComponentModel.ISupportInitialize).EndInit()
        GroupNewValues.ResumeLayout(False)
        CType(RepNewValueMemo, ComponentModel.ISupportInitialize).EndInit()
        CType(TreeNewValues, ComponentModel.ISupportInitialize).EndInit()
        CType(GridControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, ComponentModel.ISupportInitialize).EndInit()
        CType(RepTextEdit, ComponentModel.ISupportInitialize).EndInit()
        CType(RepAccept, ComponentModel.ISupportInitialize).EndInit()
        CType(RepAccepted, ComponentModel.ISupportInitialize).EndInit()
        CType(PanelCommands, ComponentModel.ISupportInitialize).EndInit()
        PanelCommands.ResumeLayout(False)
        CType(PopupMenuGrid, ComponentModel.ISupportInitialize).EndInit()
        CType(BarManager1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub
End Class
