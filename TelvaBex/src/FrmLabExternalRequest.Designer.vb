<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLabExternalRequest
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabExternalRequest))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ViewSwitch = New System.Windows.Forms.FlowLayoutPanel()
        Me.ViewNewButton = New DevExpress.XtraEditors.CheckButton()
        Me.ViewCasesButton = New DevExpress.XtraEditors.CheckButton()
        Me.Body = New System.Windows.Forms.Panel()
        Me.NewCasePanel = New System.Windows.Forms.Panel()
        Me.CaseGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.SupplierLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SupplierEditor = New DevExpress.XtraEditors.ButtonEdit()
        Me.CaseLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CaseEditor = New DevExpress.XtraEditors.TextEdit()
        Me.SexLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SexEditor = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.BirthLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BirthHost = New System.Windows.Forms.TableLayoutPanel()
        Me.BirthEditor = New DevExpress.XtraEditors.DateEdit()
        Me.AgeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AgeEditor = New DevExpress.XtraEditors.TextEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.NoteEditor = New DevExpress.XtraEditors.TextEdit()
        Me.TestsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.QuickPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.QuickCaption = New DevExpress.XtraEditors.LabelControl()
        Me.QuickLookup = New DevExpress.XtraEditors.LookUpEdit()
        Me.QuickTip = New DevExpress.XtraEditors.LabelControl()
        Me.ChosenGrid = New DevExpress.XtraGrid.GridControl()
        Me.ChosenView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RemoveButtonEdit = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.CasesPanel = New System.Windows.Forms.Panel()
        Me.FilterGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Filters = New System.Windows.Forms.TableLayoutPanel()
        Me.FilterSupplierLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterSupplierEditor = New DevExpress.XtraEditors.ButtonEdit()
        Me.FilterSearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterSearchEditor = New DevExpress.XtraEditors.TextEdit()
        Me.FilterStateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterStateEditor = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.FilterFromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterFromEditor = New DevExpress.XtraEditors.DateEdit()
        Me.FilterToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterToEditor = New DevExpress.XtraEditors.DateEdit()
        Me.CasesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CasesGrid = New DevExpress.XtraGrid.GridControl()
        Me.CasesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSaveNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveLabel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveClose = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClear = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenResults = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintResult = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.SearchTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.CaseGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CaseGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        Me.BirthHost.SuspendLayout()
        CType(Me.SupplierEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CaseEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SexEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BirthEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AgeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TestsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TestsGroup.SuspendLayout()
        Me.QuickPanel.SuspendLayout()
        CType(Me.QuickLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChosenGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChosenView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RemoveButtonEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterGroup.SuspendLayout()
        Me.Filters.SuspendLayout()
        CType(Me.FilterSupplierEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterSearchEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterStateEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterFromEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterToEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CasesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CasesGroup.SuspendLayout()
        CType(Me.CasesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CasesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NewCasePanel.SuspendLayout()
        Me.CasesPanel.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.ViewSwitch.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "Lab to Lab")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "عينات واردة من مختبر أو مستشفى آخر: سجّل الحالة وتحاليلها، والنتيجة تُطبع باسم المصدر.")
        '
        'ViewSwitch
        '
        Me.ViewSwitch.Name = "ViewSwitch"
        Me.ViewSwitch.Dock = System.Windows.Forms.DockStyle.Top
        Me.ViewSwitch.Height = 40
        Me.ViewSwitch.Padding = New System.Windows.Forms.Padding(6, 4, 6, 2)
        Me.ViewSwitch.WrapContents = False
        '
        'ViewNewButton
        '
        FrmLabExternalRequest.ConfigureViewButton(Me.ViewNewButton, "ViewNewButton", "حالة جديدة", "تسجيل حالة جديدة وتحاليلها", "TabNewCaseSvg", resources)
        '
        'ViewCasesButton
        '
        FrmLabExternalRequest.ConfigureViewButton(Me.ViewCasesButton, "ViewCasesButton", "الحالات المسجلة", "البحث في الحالات المسجلة وفتح نتائجها وطباعتها", "TabCasesSvg", resources)
        Me.ViewNewButton.Checked = True
        '
        'ViewSwitch
        '
        Me.ViewSwitch.Controls.Add(Me.ViewNewButton)
        Me.ViewSwitch.Controls.Add(Me.ViewCasesButton)
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        '
        'NewCasePanel
        '
        Me.NewCasePanel.Name = "NewCasePanel"
        Me.NewCasePanel.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'CasesPanel
        '
        Me.CasesPanel.Name = "CasesPanel"
        Me.CasesPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CasesPanel.Visible = False
        '
        'CaseGroup
        '
        SilaLabChrome.ConfigureGroup(Me.CaseGroup, "CaseGroup", "بيانات الحالة")
        Me.CaseGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.CaseGroup.Height = 148
        Me.CaseGroup.TabIndex = 0
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 4
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SupplierLabel
        '
        SilaLabChrome.ConfigureLabel(Me.SupplierLabel, "SupplierLabel", "المصدر:")
        '
        'SupplierEditor
        '
        SilaLabChrome.ConfigureEditor(Me.SupplierEditor, "SupplierEditor", "المختبر أو المستشفى المرسل")
        Me.SupplierEditor.Properties.Buttons.Clear()
        Me.SupplierEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SupplierEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SupplierEditor.ToolTip = "المختبر أو المستشفى المرسل (حساب مورد)؛ Enter أو زر … يفتح البحث وزر × يمسحه. يبقى للحالة التالية"
        Me.SupplierEditor.TabIndex = 0
        '
        'CaseLabel
        '
        SilaLabChrome.ConfigureLabel(Me.CaseLabel, "CaseLabel", "اسم الحالة:")
        '
        'CaseEditor
        '
        SilaLabChrome.ConfigureEditor(Me.CaseEditor, "CaseEditor", "اسم الحالة كما ورد من المصدر")
        Me.CaseEditor.Properties.MaxLength = 200
        Me.CaseEditor.TabIndex = 1
        '
        'SexLabel
        '
        SilaLabChrome.ConfigureLabel(Me.SexLabel, "SexLabel", "الجنس:")
        '
        'SexEditor
        '
        SilaLabChrome.ConfigureEditor(Me.SexEditor, "SexEditor", "")
        Me.SexEditor.Properties.Buttons.Clear()
        Me.SexEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.SexEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SexEditor.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("", ""), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("ذكر", "M"), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("أنثى", "F")})
        Me.SexEditor.ToolTip = "جنس الحالة؛ يحدد المعدل الطبيعي للنتائج"
        Me.SexEditor.TabIndex = 2
        '
        'BirthLabel
        '
        SilaLabChrome.ConfigureLabel(Me.BirthLabel, "BirthLabel", "تاريخ الميلاد:")
        '
        'BirthHost
        '
        Me.BirthHost.Name = "BirthHost"
        Me.BirthHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BirthHost.Margin = New System.Windows.Forms.Padding(0)
        Me.BirthHost.ColumnCount = 3
        Me.BirthHost.RowCount = 1
        Me.BirthHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BirthHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.BirthHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.BirthHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BirthHost.TabIndex = 3
        '
        'BirthEditor
        '
        SilaLabChrome.ConfigureDate(Me.BirthEditor, "BirthEditor", "تاريخ الميلاد (اختياري)")
        Me.BirthEditor.TabIndex = 0
        '
        'AgeLabel
        '
        SilaLabChrome.ConfigureLabel(Me.AgeLabel, "AgeLabel", "العمر:")
        '
        'AgeEditor
        '
        SilaLabChrome.ConfigureEditor(Me.AgeEditor, "AgeEditor", "سنة")
        Me.AgeEditor.Properties.MaxLength = 3
        Me.AgeEditor.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.AgeEditor.Properties.Mask.EditMask = "\d{0,3}"
        Me.AgeEditor.ToolTip = "العمر بالسنوات؛ إن لم يُكتب تاريخ الميلاد يُحسب أول يناير من سنة الميلاد"
        Me.AgeEditor.TabIndex = 1
        '
        'BirthHost children
        '
        Me.BirthHost.Controls.Add(Me.BirthEditor, 0, 0)
        Me.BirthHost.Controls.Add(Me.AgeLabel, 1, 0)
        Me.BirthHost.Controls.Add(Me.AgeEditor, 2, 0)
        '
        'NoteLabel
        '
        SilaLabChrome.ConfigureLabel(Me.NoteLabel, "NoteLabel", "ملاحظة:")
        '
        'NoteEditor
        '
        SilaLabChrome.ConfigureEditor(Me.NoteEditor, "NoteEditor", "ملاحظة ترفق بالحالة (اختيارية)")
        Me.NoteEditor.Properties.MaxLength = 500
        Me.NoteEditor.TabIndex = 4
        '
        'Editors children
        '
        Me.Editors.Controls.Add(Me.SupplierLabel, 0, 0)
        Me.Editors.Controls.Add(Me.SupplierEditor, 1, 0)
        Me.Editors.Controls.Add(Me.CaseLabel, 2, 0)
        Me.Editors.Controls.Add(Me.CaseEditor, 3, 0)
        Me.Editors.Controls.Add(Me.SexLabel, 0, 1)
        Me.Editors.Controls.Add(Me.SexEditor, 1, 1)
        Me.Editors.Controls.Add(Me.BirthLabel, 2, 1)
        Me.Editors.Controls.Add(Me.BirthHost, 3, 1)
        Me.Editors.Controls.Add(Me.NoteLabel, 0, 2)
        Me.Editors.Controls.Add(Me.NoteEditor, 1, 2)
        Me.Editors.SetColumnSpan(Me.NoteEditor, 3)
        '
        'CaseGroup children
        '
        Me.CaseGroup.Controls.Add(Me.Editors)
        '
        'TestsGroup
        '
        SilaLabChrome.ConfigureGroup(Me.TestsGroup, "TestsGroup", "التحاليل")
        Me.TestsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestsGroup.TabIndex = 1
        '
        'QuickPanel
        '
        Me.QuickPanel.Name = "QuickPanel"
        Me.QuickPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.QuickPanel.Height = 42
        Me.QuickPanel.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.QuickPanel.ColumnCount = 3
        Me.QuickPanel.RowCount = 1
        Me.QuickPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.QuickPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.QuickPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 250.0!))
        Me.QuickPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.QuickPanel.TabIndex = 0
        '
        'QuickCaption
        '
        SilaLabChrome.ConfigureLabel(Me.QuickCaption, "QuickCaption", "إضافة تحليل:")
        '
        'QuickLookup
        '
        SilaLabChrome.ConfigureEditor(Me.QuickLookup, "QuickLookup", "")
        Me.QuickLookup.Properties.Buttons.Clear()
        Me.QuickLookup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.QuickLookup.Properties.NullText = ""
        Me.QuickLookup.Properties.NullValuePrompt = "اكتب جزءًا من اسم التحليل أو رقمه ثم Enter"
        Me.QuickLookup.Properties.NullValuePromptShowForEmptyValue = True
        Me.QuickLookup.Properties.DisplayMember = "DisplayName"
        Me.QuickLookup.Properties.ValueMember = "ItemID"
        Me.QuickLookup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.QuickLookup.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        Me.QuickLookup.Properties.DropDownRows = 12
        Me.QuickLookup.Properties.ShowFooter = False
        Me.QuickLookup.Properties.PopupWidth = 620
        Me.QuickLookup.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("DisplayName", "التحليل", 300), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("OtherName", "الاسم الآخر", 220), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ExamNo", "الرقم", 70)})
        Me.QuickLookup.ToolTip = "اكتب جزءًا من اسم التحليل (عربي أو إنجليزي) أو رقمه؛ Enter يضيفه، وEnter على الفراغ يفتح قائمة تحاليل القسم"
        Me.QuickLookup.TabIndex = 0
        '
        'QuickTip
        '
        Me.QuickTip.Name = "QuickTip"
        Me.QuickTip.Text = "Enter للإضافة • Delete لحذف السطر المحدد"
        Me.QuickTip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QuickTip.Margin = New System.Windows.Forms.Padding(4)
        Me.QuickTip.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.QuickTip.Appearance.Options.UseTextOptions = True
        Me.QuickTip.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QuickTip.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'QuickPanel children
        '
        Me.QuickPanel.Controls.Add(Me.QuickCaption, 0, 0)
        Me.QuickPanel.Controls.Add(Me.QuickLookup, 1, 0)
        Me.QuickPanel.Controls.Add(Me.QuickTip, 2, 0)
        '
        'ChosenGrid and ChosenView
        '
        SilaLabChrome.ConfigureGrid(Me.ChosenGrid, Me.ChosenView, "ChosenGrid", "ChosenView", True)
        Me.ChosenGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChosenGrid.TabIndex = 1
        Me.ChosenGrid.RepositoryItems.Add(Me.RemoveButtonEdit)
        Me.ChosenView.RowHeight = 30
        Me.ChosenView.OptionsBehavior.Editable = True
        Me.ChosenView.OptionsCustomization.AllowSort = False
        Me.ChosenView.OptionsCustomization.AllowFilter = False
        Me.ChosenView.OptionsMenu.EnableColumnMenu = False
        '
        'RemoveButtonEdit
        '
        Me.RemoveButtonEdit.Name = "RemoveButtonEdit"
        Me.RemoveButtonEdit.Buttons.Clear()
        Me.RemoveButtonEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.RemoveButtonEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'Chosen columns
        '
        Me.ColChosenExamNo = SilaLabChrome.AddColumn(Me.ChosenView, "ExamNo", "الرقم", 90, 80, True)
        Me.ColChosenExamNo.OptionsColumn.AllowEdit = False
        Me.ColChosenName = SilaLabChrome.AddColumn(Me.ChosenView, "DisplayName", "التحليل", 620, 260, True)
        Me.ColChosenName.OptionsColumn.AllowEdit = False
        Me.ColChosenRemove = SilaLabChrome.AddColumn(Me.ChosenView, "Remove", "حذف", 64, 58, True)
        Me.ColChosenRemove.ColumnEdit = Me.RemoveButtonEdit
        Me.ColChosenRemove.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.ColChosenRemove.OptionsColumn.FixedWidth = True
        Me.ColChosenRemove.ToolTip = "حذف التحليل من الحالة (أو مفتاح Delete على السطر)"
        Me.ColChosenExamNo.VisibleIndex = 0
        Me.ColChosenName.VisibleIndex = 1
        Me.ColChosenRemove.VisibleIndex = 2
        '
        'TestsGroup children
        '
        Me.TestsGroup.Controls.Add(Me.ChosenGrid)
        Me.TestsGroup.Controls.Add(Me.QuickPanel)
        '
        'NewCasePanel children
        '
        Me.NewCasePanel.Controls.Add(Me.TestsGroup)
        Me.NewCasePanel.Controls.Add(Me.CaseGroup)
        '
        'FilterGroup
        '
        SilaLabChrome.ConfigureGroup(Me.FilterGroup, "FilterGroup", "بحث الحالات")
        Me.FilterGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterGroup.Height = 114
        Me.FilterGroup.TabIndex = 0
        '
        'Filters
        '
        Me.Filters.Name = "Filters"
        Me.Filters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Filters.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.Filters.ColumnCount = 6
        Me.Filters.RowCount = 3
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.34!))
        Me.Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'FilterSupplierLabel
        '
        SilaLabChrome.ConfigureLabel(Me.FilterSupplierLabel, "FilterSupplierLabel", "المصدر:")
        '
        'FilterSupplierEditor
        '
        SilaLabChrome.ConfigureEditor(Me.FilterSupplierEditor, "FilterSupplierEditor", "كل المصادر")
        Me.FilterSupplierEditor.Properties.Buttons.Clear()
        Me.FilterSupplierEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.FilterSupplierEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FilterSupplierEditor.ToolTip = "حالات مصدر واحد؛ Enter أو زر … يفتح البحث وزر × يعرض كل المصادر"
        Me.FilterSupplierEditor.TabIndex = 0
        '
        'FilterSearchLabel
        '
        SilaLabChrome.ConfigureLabel(Me.FilterSearchLabel, "FilterSearchLabel", "بحث:")
        '
        'FilterSearchEditor
        '
        SilaLabChrome.ConfigureEditor(Me.FilterSearchEditor, "FilterSearchEditor", "اسم الحالة أو رقم الطلب")
        Me.FilterSearchEditor.Properties.MaxLength = 200
        Me.FilterSearchEditor.TabIndex = 1
        '
        'FilterStateLabel
        '
        SilaLabChrome.ConfigureLabel(Me.FilterStateLabel, "FilterStateLabel", "الحالة:")
        '
        'FilterStateEditor
        '
        SilaLabChrome.ConfigureEditor(Me.FilterStateEditor, "FilterStateEditor", "")
        Me.FilterStateEditor.Properties.Buttons.Clear()
        Me.FilterStateEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.FilterStateEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FilterStateEditor.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("الكل", "All"), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تحت الإجراء", "InProgress"), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مصادق", "Approved")})
        Me.FilterStateEditor.SelectedIndex = 0
        Me.FilterStateEditor.TabIndex = 2
        '
        'FilterFromLabel
        '
        SilaLabChrome.ConfigureLabel(Me.FilterFromLabel, "FilterFromLabel", "من:")
        '
        'FilterFromEditor
        '
        SilaLabChrome.ConfigureDate(Me.FilterFromEditor, "FilterFromEditor", "من أول حالة")
        Me.FilterFromEditor.TabIndex = 3
        '
        'FilterToLabel
        '
        SilaLabChrome.ConfigureLabel(Me.FilterToLabel, "FilterToLabel", "إلى:")
        '
        'FilterToEditor
        '
        SilaLabChrome.ConfigureDate(Me.FilterToEditor, "FilterToEditor", "حتى اليوم")
        Me.FilterToEditor.TabIndex = 4
        '
        'Filters children
        '
        Me.Filters.Controls.Add(Me.FilterSupplierLabel, 0, 0)
        Me.Filters.Controls.Add(Me.FilterSupplierEditor, 1, 0)
        Me.Filters.Controls.Add(Me.FilterSearchLabel, 2, 0)
        Me.Filters.Controls.Add(Me.FilterSearchEditor, 3, 0)
        Me.Filters.Controls.Add(Me.FilterStateLabel, 4, 0)
        Me.Filters.Controls.Add(Me.FilterStateEditor, 5, 0)
        Me.Filters.Controls.Add(Me.FilterFromLabel, 0, 1)
        Me.Filters.Controls.Add(Me.FilterFromEditor, 1, 1)
        Me.Filters.Controls.Add(Me.FilterToLabel, 2, 1)
        Me.Filters.Controls.Add(Me.FilterToEditor, 3, 1)
        '
        'FilterGroup children
        '
        Me.FilterGroup.Controls.Add(Me.Filters)
        '
        'CasesGroup
        '
        SilaLabChrome.ConfigureGroup(Me.CasesGroup, "CasesGroup", "الحالات")
        Me.CasesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CasesGroup.TabIndex = 1
        '
        'CasesGrid and CasesView
        '
        SilaLabChrome.ConfigureGrid(Me.CasesGrid, Me.CasesView, "CasesGrid", "CasesView", True)
        Me.CasesView.RowHeight = 30
        '
        'CasesView columns
        '
        Me.ColCaseRequest = SilaLabChrome.AddColumn(Me.CasesView, "RequestID", "رقم الطلب", 120, 105, True)
        Me.ColCaseDate = SilaLabChrome.AddColumn(Me.CasesView, "RequestDate", "التاريخ", 135, 120, True)
        Me.ColCaseDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColCaseDate.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.ColCaseName = SilaLabChrome.AddColumn(Me.CasesView, "CaseName", "اسم الحالة", 260, 170, True)
        Me.ColCaseSource = SilaLabChrome.AddColumn(Me.CasesView, "SourceName", "المصدر", 220, 150, True)
        Me.ColCaseTests = SilaLabChrome.AddColumn(Me.CasesView, "TestsText", "التحاليل", 95, 85, True)
        Me.ColCaseTests.ToolTip = "ما حُفظت نتيجته من تحاليل الحالة"
        Me.ColCaseState = SilaLabChrome.AddColumn(Me.CasesView, "CaseState", "الحالة", 110, 95, True)
        Me.ColCaseRequest.VisibleIndex = 0
        Me.ColCaseDate.VisibleIndex = 1
        Me.ColCaseName.VisibleIndex = 2
        Me.ColCaseSource.VisibleIndex = 3
        Me.ColCaseTests.VisibleIndex = 4
        Me.ColCaseState.VisibleIndex = 5
        '
        'CasesGroup children
        '
        Me.CasesGroup.Controls.Add(Me.CasesGrid)
        '
        'CasesPanel children
        '
        Me.CasesPanel.Controls.Add(Me.CasesGroup)
        Me.CasesPanel.Controls.Add(Me.FilterGroup)
        '
        'Body children
        '
        Me.Body.Controls.Add(Me.NewCasePanel)
        Me.Body.Controls.Add(Me.CasesPanel)
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        '
        'BtnSaveNew
        '
        SilaLabChrome.ConfigureCommand(Me.BtnSaveNew, "BtnSaveNew", "حفظ وجديد", "حفظ الحالة ثم تجهيز النموذج للحالة التالية من المصدر نفسه", "SaveNewSvg", resources, 128)
        '
        'BtnSaveLabel
        '
        SilaLabChrome.ConfigureCommand(Me.BtnSaveLabel, "BtnSaveLabel", "حفظ وملصق", "حفظ الحالة وتسجيل عينتها وطباعة ملصقها، ثم تجهيز النموذج للحالة التالية", "SpecimenSvg", resources, 128)
        '
        'BtnSaveClose
        '
        SilaLabChrome.ConfigureCommand(Me.BtnSaveClose, "BtnSaveClose", "حفظ وإغلاق", "حفظ الحالة وإغلاق النافذة", "SaveCloseSvg", resources, 128)
        '
        'BtnClear
        '
        SilaLabChrome.ConfigureCommand(Me.BtnClear, "BtnClear", "مسح", "مسح النموذج كله (مع المصدر) لحالة جديدة", "ClearSvg", resources, 128)
        '
        'BtnOpenResults
        '
        SilaLabChrome.ConfigureCommand(Me.BtnOpenResults, "BtnOpenResults", "فتح النتائج", "فتح نتائج الحالة المحددة لإدخالها أو مراجعتها", "ResultsSvg", resources, 128)
        '
        'BtnPrintResult
        '
        SilaLabChrome.ConfigureCommand(Me.BtnPrintResult, "BtnPrintResult", "طباعة النتيجة", "معاينة وطباعة نتيجة الحالة المحددة باسم مصدرها (بعد المصادقة)", "PrintSvg", resources, 128)
        '
        'BtnRefresh
        '
        SilaLabChrome.ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث قائمة الحالات (F5)", "RefreshSvg", resources, 128)
        Me.BtnOpenResults.Visible = False
        Me.BtnPrintResult.Visible = False
        Me.BtnRefresh.Visible = False
        Me.BtnOpenResults.Enabled = False
        Me.BtnPrintResult.Enabled = False
        '
        'Commands children
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSaveNew, Me.BtnSaveLabel, Me.BtnSaveClose, Me.BtnClear, Me.BtnOpenResults, Me.BtnPrintResult, Me.BtnRefresh})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "اختر المصدر، ثم اكتب اسم الحالة وأضف تحاليلها.")
        '
        'SearchTimer
        '
        Me.SearchTimer.Interval = 300
        '
        'Form
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabExternalRequest", "المختبر | Lab to Lab", New System.Drawing.Size(1100, 680), New System.Drawing.Size(900, 560))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.ViewSwitch)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.SupplierEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CaseEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SexEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BirthEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AgeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RemoveButtonEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChosenGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChosenView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterSupplierEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterSearchEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterStateEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterFromEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterToEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CasesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CasesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TestsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TestsGroup.ResumeLayout(False)
        Me.QuickPanel.ResumeLayout(False)
        CType(Me.CaseGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CaseGroup.ResumeLayout(False)
        Me.BirthHost.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterGroup.ResumeLayout(False)
        Me.Filters.ResumeLayout(False)
        CType(Me.CasesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CasesGroup.ResumeLayout(False)
        Me.NewCasePanel.ResumeLayout(False)
        Me.CasesPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ViewSwitch.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ViewSwitch As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ViewNewButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ViewCasesButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents NewCasePanel As System.Windows.Forms.Panel
    Friend WithEvents CaseGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SupplierLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SupplierEditor As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents CaseLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CaseEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SexLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SexEditor As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents BirthLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BirthHost As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BirthEditor As DevExpress.XtraEditors.DateEdit
    Friend WithEvents AgeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AgeEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoteEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TestsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents QuickPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents QuickCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickLookup As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents QuickTip As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChosenGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ChosenView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColChosenExamNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColChosenName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColChosenRemove As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RemoveButtonEdit As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents CasesPanel As System.Windows.Forms.Panel
    Friend WithEvents FilterGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Filters As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FilterSupplierLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterSupplierEditor As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents FilterSearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterSearchEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FilterStateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterStateEditor As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents FilterFromLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterFromEditor As DevExpress.XtraEditors.DateEdit
    Friend WithEvents FilterToLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterToEditor As DevExpress.XtraEditors.DateEdit
    Friend WithEvents CasesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CasesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CasesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColCaseRequest As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCaseDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCaseName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCaseSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCaseTests As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCaseState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSaveNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSaveLabel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSaveClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenResults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintResult As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SearchTimer As System.Windows.Forms.Timer
End Class
