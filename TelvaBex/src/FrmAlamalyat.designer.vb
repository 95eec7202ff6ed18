Partial Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAlamalyat))
        Me.ClassificationEditor = New VelratoDocumentClassificationEditor()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.TabOperation = New DevExpress.XtraTab.XtraTabPage()
        Me.TabRegister = New DevExpress.XtraTab.XtraTabPage()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.AdmissionCell = New System.Windows.Forms.TableLayoutPanel()
        Me.EnterNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EnterNo = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSearchSick = New DevExpress.XtraEditors.SimpleButton()
        Me.SickNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickName = New DevExpress.XtraEditors.TextEdit()
        Me.SickNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickNo = New DevExpress.XtraEditors.TextEdit()
        Me.AmalyaNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AmalyaNo = New DevExpress.XtraEditors.TextEdit()
        Me.SheetLabel = New DevExpress.XtraEditors.LabelControl()
        Me.OperationSheetName = New DevExpress.XtraEditors.TextEdit()
        Me.SaveDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.DateEdit()
        Me.EiadaTypeNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EiadaNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AlqemaLabel = New DevExpress.XtraEditors.LabelControl()
        Me.alqema = New DevExpress.XtraEditors.TextEdit()
        Me.EnterTimeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.txt_enter_time = New DevExpress.XtraEditors.TimeEdit()
        Me.ExitTimeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.txt_exit_time = New DevExpress.XtraEditors.TimeEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.note = New DevExpress.XtraEditors.MemoEdit()
        Me.DoctorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_IDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_doc_type = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_doc_alqema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_TxtEdit_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.G_TxtEdit_cost_nam = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.TotalsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RegisterFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.RegisterFromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RegisterFromDate = New DevExpress.XtraEditors.DateEdit()
        Me.RegisterToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RegisterToDate = New DevExpress.XtraEditors.DateEdit()
        Me.RegisterCount = New DevExpress.XtraEditors.LabelControl()
        Me.RegisterGrid = New DevExpress.XtraGrid.GridControl()
        Me.RegisterView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.R_AmalyaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_SaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_SickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_EnterNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_EiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_ItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_Alqema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_QaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_Note = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.almadfo = New DevExpress.XtraEditors.TextEdit()
        Me.QaidID = New DevExpress.XtraEditors.TextEdit()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.exit_time = New DevExpress.XtraEditors.LabelControl()
        Me.ComNo = New DevExpress.XtraEditors.LabelControl()
        Me.del = New System.Windows.Forms.Label()
        Me.EditTime = New System.Windows.Forms.Label()
        Me.EditDate = New System.Windows.Forms.Label()
        Me.SaveTime = New System.Windows.Forms.Label()
        Me.EditUser = New System.Windows.Forms.Label()
        Me.SaveUser = New System.Windows.Forms.Label()
        Me.TreeID = New DevExpress.XtraEditors.LabelControl()
        Me.enter_time = New DevExpress.XtraEditors.LabelControl()
        Me.btn_prev = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_next = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_search_amalya = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_add_doc = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.TabOperation.SuspendLayout()
        Me.TabRegister.SuspendLayout()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        Me.AdmissionCell.SuspendLayout()
        CType(Me.EnterNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmalyaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OperationSheetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alqema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_enter_time.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_exit_time.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.note.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DoctorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DoctorsGroup.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_TxtEdit_nam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.G_TxtEdit_cost_nam, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RegisterFilter.SuspendLayout()
        CType(Me.RegisterFromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegisterFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegisterToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegisterToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegisterGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegisterView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HiddenFields.SuspendLayout()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.almadfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        'HeaderLabel
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "العمليات الجراحية"
        'ClassificationEditor
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = DockStyle.Left
        Me.ClassificationEditor.Size = New Size(30, 28)
        Me.ClassificationEditor.Visible = False
        Me.HeaderLabel.Controls.Add(Me.ClassificationEditor)
        'DescriptionLabel
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر ملف الدخول، ثم القسم والعملية وقيمتها، ثم الأطباء المشاركين وقيمهم، ثم «تخزين»؛ القيد يُبنى تلقائيًا. العمليات السابقة في «سجل العمليات»."
        'Body
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        'Tabs
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = DockStyle.Fill
        Me.Tabs.AppearancePage.Header.Font = New Font("Segoe UI", 9.5!)
        Me.Tabs.AppearancePage.Header.Options.UseFont = True
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabOperation, Me.TabRegister})
        Me.Tabs.SelectedTabPage = Me.TabOperation
        ConfigureTab(TabOperation, "TabOperation", "العملية", "TabOperationSvg", resources)
        ConfigureTab(TabRegister, "TabRegister", "سجل العمليات", "TabRegisterSvg", resources)
        'EditorsGroup
        ConfigureGroup(EditorsGroup, "EditorsGroup", "بيانات العملية")
        Me.EditorsGroup.Dock = DockStyle.Top
        Me.EditorsGroup.Height = 214
        'Editors
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = DockStyle.Fill
        Me.Editors.Padding = New Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 6
        Me.Editors.RowCount = 6
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40.0!))
        For rowIndex As Integer = 0 To 4
            Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        Next
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        ConfigureLabel(EnterNoLabel, "EnterNoLabel", "ملف الدخول :")
        Me.AdmissionCell.Name = "AdmissionCell"
        Me.AdmissionCell.Dock = DockStyle.Fill
        Me.AdmissionCell.Margin = New Padding(0)
        Me.AdmissionCell.ColumnCount = 2
        Me.AdmissionCell.RowCount = 1
        Me.AdmissionCell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.AdmissionCell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40.0!))
        Me.AdmissionCell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        ConfigureEditor(EnterNo, "EnterNo")
        Me.EnterNo.Properties.ReadOnly = True
        Me.EnterNo.Properties.NullValuePrompt = "اختر ملف الدخول المفتوح"
        Me.EnterNo.TabStop = False
        Me.EnterNo.Tag = ""
        Me.EnterNo.ToolTip = "نقرتان: البحث برقم ملف الدخول"
        'BtnSearchSick
        Me.BtnSearchSick.Name = "BtnSearchSick"
        Me.BtnSearchSick.Dock = DockStyle.Fill
        Me.BtnSearchSick.Margin = New Padding(2, 4, 3, 4)
        Me.BtnSearchSick.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchSick.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchSick.ImageOptions.SvgImage = LoadSvg(resources, "SearchSvg")
        Me.BtnSearchSick.ImageOptions.SvgImageSize = New Size(18, 18)
        Me.BtnSearchSick.AccessibleName = "اختيار ملف الدخول"
        Me.BtnSearchSick.ToolTip = "اختيار ملف دخول مفتوح (المرضى المقيمون الآن)"
        Me.AdmissionCell.Controls.Add(Me.EnterNo, 0, 0)
        Me.AdmissionCell.Controls.Add(Me.BtnSearchSick, 1, 0)
        ConfigureLabel(SickNameLabel, "SickNameLabel", "المريض :")
        ConfigureEditor(SickName, "SickName")
        Me.SickName.Properties.ReadOnly = True
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.TabStop = False
        Me.SickName.Tag = ""
        ConfigureLabel(SickNoLabel, "SickNoLabel", "رقم الحالة :")
        ConfigureEditor(SickNo, "SickNo")
        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.TabStop = False
        Me.SickNo.Tag = ""
        Me.SickNo.ToolTip = "نقرتان: البحث برقم ملف المريض"
        ConfigureLabel(AmalyaNoLabel, "AmalyaNoLabel", "رقم العملية :")
        ConfigureEditor(AmalyaNo, "AmalyaNo")
        Me.AmalyaNo.Properties.ReadOnly = True
        Me.AmalyaNo.Properties.NullValuePrompt = "يُعطى عند التخزين"
        Me.AmalyaNo.TabStop = False
        Me.AmalyaNo.ToolTip = "نقرتان: البحث برقم العملية"
        ConfigureLabel(SheetLabel, "SheetLabel", "الدفتر :")
        ConfigureEditor(OperationSheetName, "OperationSheetName")
        Me.OperationSheetName.Properties.ReadOnly = True
        Me.OperationSheetName.TabStop = False
        Me.OperationSheetName.Tag = "CLEAR"
        Me.OperationSheetName.ToolTip = "دفتر قيود العمليات المختار عند فتح الشاشة"
        ConfigureLabel(SaveDateLabel, "SaveDateLabel", "تاريخ التسجيل :")
        ConfigureEditor(SaveDate, "SaveDate")
        Me.SaveDate.EditValue = Nothing
        Me.SaveDate.Properties.Buttons.Clear()
        Me.SaveDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.SaveDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SaveDate.ToolTip = "تاريخ القيد؛ يُثبت بتاريخ اليوم عند التخزين الأول"
        ConfigureLabel(EiadaTypeNameLabel, "EiadaTypeNameLabel", "نوع القسم :")
        ConfigurePicker(EiadaTypeName, "EiadaTypeName", "اختر نوع القسم")
        ConfigureLabel(EiadaNameLabel, "EiadaNameLabel", "القسم :")
        ConfigurePicker(EiadaName, "EiadaName", "اختر القسم")
        Me.EiadaName.Properties.MaxLength = 50
        ConfigureLabel(ItemNameLabel, "ItemNameLabel", "العملية :")
        ConfigurePicker(ItemName, "ItemName", "اختر العملية من خدمات القسم")
        Me.ItemName.Properties.MaxLength = 50
        ConfigureLabel(AlqemaLabel, "AlqemaLabel", "قيمة العملية :")
        ConfigureEditor(alqema, "Alqema")
        Me.alqema.Tag = ""
        Me.alqema.Properties.NullValuePrompt = "0.000"
        Me.alqema.ToolTip = "قيمة العمل الجراحي؛ تُملأ من سعر العملية ويمكن تعديلها"
        ConfigureLabel(EnterTimeLabel, "EnterTimeLabel", "من الساعة :")
        ConfigureTime(txt_enter_time, "txt_enter_time")
        Me.txt_enter_time.ToolTip = "بداية العملية"
        ConfigureLabel(ExitTimeLabel, "ExitTimeLabel", "إلى الساعة :")
        ConfigureTime(txt_exit_time, "txt_exit_time")
        Me.txt_exit_time.ToolTip = "نهاية العملية"
        ConfigureLabel(NoteLabel, "NoteLabel", "ملاحظات :")
        Me.NoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.NoteLabel.Padding = New Padding(0, 8, 0, 0)
        Me.note.Name = "Note"
        Me.note.Dock = DockStyle.Fill
        Me.note.Margin = New Padding(3, 4, 3, 4)
        Me.Editors.Controls.Add(Me.EnterNoLabel, 0, 0)
        Me.Editors.Controls.Add(Me.AdmissionCell, 1, 0)
        Me.Editors.Controls.Add(Me.SickNameLabel, 2, 0)
        Me.Editors.Controls.Add(Me.SickName, 3, 0)
        Me.Editors.Controls.Add(Me.SickNoLabel, 4, 0)
        Me.Editors.Controls.Add(Me.SickNo, 5, 0)
        Me.Editors.Controls.Add(Me.AmalyaNoLabel, 0, 1)
        Me.Editors.Controls.Add(Me.AmalyaNo, 1, 1)
        Me.Editors.Controls.Add(Me.SheetLabel, 2, 1)
        Me.Editors.Controls.Add(Me.OperationSheetName, 3, 1)
        Me.Editors.Controls.Add(Me.SaveDateLabel, 4, 1)
        Me.Editors.Controls.Add(Me.SaveDate, 5, 1)
        Me.Editors.Controls.Add(Me.EiadaTypeNameLabel, 0, 2)
        Me.Editors.Controls.Add(Me.EiadaTypeName, 1, 2)
        Me.Editors.Controls.Add(Me.EiadaNameLabel, 2, 2)
        Me.Editors.Controls.Add(Me.EiadaName, 3, 2)
        Me.Editors.Controls.Add(Me.ItemNameLabel, 4, 2)
        Me.Editors.Controls.Add(Me.ItemName, 5, 2)
        Me.Editors.Controls.Add(Me.AlqemaLabel, 0, 3)
        Me.Editors.Controls.Add(Me.alqema, 1, 3)
        Me.Editors.Controls.Add(Me.EnterTimeLabel, 2, 3)
        Me.Editors.Controls.Add(Me.txt_enter_time, 3, 3)
        Me.Editors.Controls.Add(Me.ExitTimeLabel, 4, 3)
        Me.Editors.Controls.Add(Me.txt_exit_time, 5, 3)
        Me.Editors.Controls.Add(Me.NoteLabel, 0, 4)
        Me.Editors.Controls.Add(Me.note, 1, 4)
        Me.Editors.SetColumnSpan(Me.note, 5)
        Me.Editors.SetRowSpan(Me.note, 2)
        Me.EditorsGroup.Controls.Add(Me.Editors)
        'DoctorsGroup
        ConfigureGroup(DoctorsGroup, "DoctorsGroup", "الأطباء المشاركون")
        Me.DoctorsGroup.Dock = DockStyle.Fill
        'GridControl1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Dock = DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.Add(Me.GridView1)
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.G_TxtEdit_nam, Me.G_TxtEdit_cost_nam})
        Me.GridControl1.TabStop = False
        'G_TxtEdit_nam
        Me.G_TxtEdit_nam.AutoHeight = False
        Me.G_TxtEdit_nam.Name = "G_TxtEdit_nam"
        'G_TxtEdit_cost_nam
        Me.G_TxtEdit_cost_nam.AutoHeight = False
        Me.G_TxtEdit_cost_nam.Name = "G_TxtEdit_cost_nam"
        'GridView1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsLayout.Columns.RemoveOldColumns = False
        Me.GridView1.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.RowHeight = 28
        Me.GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
        For Each bandedAppearance As DevExpress.Utils.AppearanceObject In {Me.GridView1.Appearance.HeaderPanel, Me.GridView1.Appearance.Row}
            bandedAppearance.Options.UseTextOptions = True
            bandedAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            bandedAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        ConfigureColumn(G_IDNumber, "G_IDNumber", "IDNumber", "م", 0, 45, False)
        ConfigureColumn(G_doc_type, "G_doc_type", "DocType", "الصفة (نقرتان)", 1, 170, False)
        ConfigureColumn(colDocName, "colDocName", "DocName", "الطبيب (نقرتان)", 2, 280, False)
        ConfigureColumn(G_doc_alqema, "G_doc_alqema", "DocAlqema", "القيمة", 3, 140, True)
        Me.colDocNo.Name = "colDocNo"
        Me.colDocNo.FieldName = "DocNo"
        Me.colDocNo.Caption = "DocNo"
        Me.colDocNo.Visible = False
        Me.colDocNo.OptionsColumn.AllowEdit = False
        Me.colDocNo.OptionsColumn.AllowFocus = False
        Me.colDocNo.OptionsColumn.ShowInCustomizationForm = False
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_IDNumber, Me.G_doc_type, Me.colDocNo, Me.colDocName, Me.G_doc_alqema})
        'TotalsLabel
        Me.TotalsLabel.Name = "TotalsLabel"
        Me.TotalsLabel.Dock = DockStyle.Bottom
        Me.TotalsLabel.Height = 30
        Me.TotalsLabel.Padding = New Padding(8, 0, 8, 0)
        Me.TotalsLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TotalsLabel.Appearance.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.TotalsLabel.Appearance.Options.UseFont = True
        Me.TotalsLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalsLabel.Appearance.Options.UseTextOptions = True
        Me.TotalsLabel.Text = "أضف الأطباء المشاركين بزر «إضافة طبيب» (Ins)."
        Me.DoctorsGroup.Controls.Add(Me.GridControl1)
        Me.DoctorsGroup.Controls.Add(Me.TotalsLabel)
        Me.TabOperation.Controls.Add(Me.DoctorsGroup)
        Me.TabOperation.Controls.Add(Me.EditorsGroup)
        'RegisterFilter
        Me.RegisterFilter.Name = "RegisterFilter"
        Me.RegisterFilter.Dock = DockStyle.Top
        Me.RegisterFilter.Height = 44
        Me.RegisterFilter.Padding = New Padding(8, 4, 8, 4)
        Me.RegisterFilter.ColumnCount = 5
        Me.RegisterFilter.RowCount = 1
        Me.RegisterFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60.0!))
        Me.RegisterFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150.0!))
        Me.RegisterFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 60.0!))
        Me.RegisterFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150.0!))
        Me.RegisterFilter.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.RegisterFilter.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        ConfigureLabel(RegisterFromLabel, "RegisterFromLabel", "من :")
        ConfigureDate(RegisterFromDate, "RegisterFromDate")
        ConfigureLabel(RegisterToLabel, "RegisterToLabel", "إلى :")
        ConfigureDate(RegisterToDate, "RegisterToDate")
        Me.RegisterCount.Name = "RegisterCount"
        Me.RegisterCount.Dock = DockStyle.Fill
        Me.RegisterCount.Margin = New Padding(12, 3, 3, 3)
        Me.RegisterCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RegisterCount.Appearance.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.RegisterCount.Appearance.Options.UseFont = True
        Me.RegisterCount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RegisterCount.Appearance.Options.UseTextOptions = True
        Me.RegisterCount.Text = ""
        Me.RegisterFilter.Controls.Add(Me.RegisterFromLabel, 0, 0)
        Me.RegisterFilter.Controls.Add(Me.RegisterFromDate, 1, 0)
        Me.RegisterFilter.Controls.Add(Me.RegisterToLabel, 2, 0)
        Me.RegisterFilter.Controls.Add(Me.RegisterToDate, 3, 0)
        Me.RegisterFilter.Controls.Add(Me.RegisterCount, 4, 0)
        'RegisterGrid
        Me.RegisterGrid.Name = "RegisterGrid"
        Me.RegisterGrid.Dock = DockStyle.Fill
        Me.RegisterGrid.MainView = Me.RegisterView
        Me.RegisterGrid.ViewCollection.Add(Me.RegisterView)
        'RegisterView
        Me.RegisterView.Name = "RegisterView"
        Me.RegisterView.GridControl = Me.RegisterGrid
        Me.RegisterView.OptionsBehavior.Editable = False
        Me.RegisterView.OptionsBehavior.ReadOnly = True
        Me.RegisterView.OptionsView.ShowGroupPanel = False
        Me.RegisterView.OptionsView.ShowIndicator = False
        Me.RegisterView.OptionsView.ColumnAutoWidth = True
        Me.RegisterView.OptionsCustomization.AllowGroup = False
        Me.RegisterView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RegisterView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.RegisterView.RowHeight = 28
        Me.RegisterView.OptionsFind.AlwaysVisible = True
        Me.RegisterView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.RegisterView.OptionsFind.FindNullPrompt = "بحث بالمريض أو القسم أو العملية أو الرقم"
        Me.RegisterView.OptionsFind.ShowClearButton = True
        Me.RegisterView.OptionsFind.ShowFindButton = False
        For Each bandedAppearance As DevExpress.Utils.AppearanceObject In {Me.RegisterView.Appearance.HeaderPanel, Me.RegisterView.Appearance.Row}
            bandedAppearance.Options.UseTextOptions = True
            bandedAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            bandedAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        ConfigureColumn(R_AmalyaNo, "R_AmalyaNo", "AmalyaNo", "رقم العملية", 0, 80, False)
        ConfigureColumn(R_SaveDate, "R_SaveDate", "SaveDate", "التاريخ", 1, 95, False)
        Me.R_SaveDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.R_SaveDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        ConfigureColumn(R_SickName, "R_SickName", "SickName", "المريض", 2, 180, False)
        ConfigureColumn(R_EnterNo, "R_EnterNo", "EnterNo", "ملف الدخول", 3, 80, False)
        ConfigureColumn(R_EiadaName, "R_EiadaName", "EiadaName", "القسم", 4, 120, False)
        ConfigureColumn(R_ItemName, "R_ItemName", "ItemName", "العملية", 5, 180, False)
        ConfigureColumn(R_Alqema, "R_Alqema", "Alqema", "القيمة", 6, 100, False)
        Me.R_Alqema.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.R_Alqema.DisplayFormat.FormatString = "n3"
        ConfigureColumn(R_QaidID, "R_QaidID", "QaidID", "القيد", 7, 70, False)
        ConfigureColumn(R_Note, "R_Note", "Note", "ملاحظات", 8, 150, False)
        Me.RegisterView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.R_AmalyaNo, Me.R_SaveDate, Me.R_SickName, Me.R_EnterNo, Me.R_EiadaName, Me.R_ItemName, Me.R_Alqema, Me.R_QaidID, Me.R_Note})
        'TabRegister
        Me.TabRegister.Controls.Add(Me.RegisterGrid)
        Me.TabRegister.Controls.Add(Me.RegisterFilter)
        'HiddenFields
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Dock = DockStyle.Bottom
        Me.HiddenFields.Height = 30
        ConfigureHiddenEdit(EiadaTypeNo, "EiadaTypeNo")
        ConfigureHiddenEdit(EiadaNo, "EiadaNo")
        ConfigureHiddenEdit(ItemID, "ItemID")
        ConfigureHiddenEdit(almadfo, "Almadfo")
        ConfigureHiddenEdit(QaidID, "QaidID")
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Text = "0"
        ConfigureHiddenLabel(exit_time, "ExitTime")
        ConfigureHiddenLabel(ComNo, "ComNo")
        ConfigureHiddenLabel(del, "Del")
        ConfigureHiddenLabel(EditTime, "EditTime")
        ConfigureHiddenLabel(EditDate, "EditDate")
        ConfigureHiddenLabel(SaveTime, "SaveTime")
        ConfigureHiddenLabel(EditUser, "EditUser")
        ConfigureHiddenLabel(SaveUser, "SaveUser")
        ConfigureHiddenLabel(TreeID, "TreeID")
        ConfigureHiddenLabel(enter_time, "EnterTime")
        Me.btn_prev.Name = "btn_prev"
        Me.btn_prev.TabStop = False
        Me.btn_next.Name = "btn_next"
        Me.btn_next.TabStop = False
        Me.btn_search_amalya.Name = "btn_search_amalya"
        Me.btn_search_amalya.TabStop = False
        Me.HiddenFields.Controls.AddRange(New Control() {Me.EiadaTypeNo, Me.EiadaNo, Me.ItemID, Me.almadfo, Me.QaidID, Me.ShiftID, Me.exit_time, Me.ComNo, Me.del, Me.EditTime, Me.EditDate, Me.SaveTime, Me.EditUser, Me.SaveUser, Me.TreeID, Me.enter_time, Me.btn_prev, Me.btn_next, Me.btn_search_amalya})
        Me.Body.Controls.Add(Me.Tabs)
        Me.Body.Controls.Add(Me.HiddenFields)
        'Commands
        ConfigureCommand(BtnSave, "BtnSave", "تخزين", "تخزين العملية وبناء قيدها (F10)", "SaveSvg", resources, 90)
        Me.BtnSave.TabStop = True
        ConfigureCommand(BtnNew, "BtnNew", "جديد", "عملية جديدة (F1)", "NewSvg", resources, 84)
        ConfigureCommand(BtnDelete, "BtnDelete", "حذف", "حذف العملية وقيدها (F11)", "DeleteSvg", resources, 84)
        ConfigureCommand(btn_add_doc, "btn_add_doc", "إضافة طبيب", "إضافة طبيب مشارك: الصفة ثم الطبيب ثم القيمة (Ins)", "AddDoctorSvg", resources, 116)
        ConfigureCommand(BtnPrint, "BtnPrint", "طباعة", "معاينة جدول الأطباء المشاركين وطباعته (F12)", "PrintSvg", resources, 90)
        ConfigureCommand(BtnSearch, "BtnSearch", "بحث", "سجل العمليات: البحث بالفترة أو الاسم (F3)", "SearchSvg", resources, 84)
        ConfigureRailTable(Commands, "Commands", New Control() {Me.BtnSave, Me.BtnNew, Me.BtnDelete, Me.btn_add_doc, Me.BtnPrint, Me.BtnSearch}, New Control(-1) {})
        'StatusLabel
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        'Form
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1100, 700)
        Me.MinimumSize = New Size(1040, 640)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmAlamalyat"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "المستشفى | العمليات الجراحية"
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.almadfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        CType(Me.RegisterView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegisterGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegisterToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegisterToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegisterFromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegisterFromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RegisterFilter.ResumeLayout(False)
        CType(Me.G_TxtEdit_cost_nam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.G_TxtEdit_nam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DoctorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DoctorsGroup.ResumeLayout(False)
        CType(Me.note.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_exit_time.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_enter_time.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alqema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OperationSheetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmalyaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdmissionCell.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.TabRegister.ResumeLayout(False)
        Me.TabOperation.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tabs.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
