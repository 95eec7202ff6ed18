Partial Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialVoucher))
        Dim resourcesReports As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEsal))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.PageVoucher = New DevExpress.XtraTab.XtraTabPage()
        Me.PageMovements = New DevExpress.XtraTab.XtraTabPage()
        Me.HeaderGroup = New DevExpress.XtraEditors.GroupControl()
        Me.HeaderTable = New System.Windows.Forms.TableLayoutPanel()
        Me.BookLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BookEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.DocumentNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentNoEditor = New DevExpress.XtraEditors.TextEdit()
        Me.DocumentNumbers = New System.Windows.Forms.TableLayoutPanel()
        Me.DocumentNumberField = New DevExpress.XtraEditors.PanelControl()
        Me.IdentityStrip = New System.Windows.Forms.TableLayoutPanel()
        Me.QaidNumberEditor = New DevExpress.XtraEditors.TextEdit()
        Me.QaidNumberLabel = New DevExpress.XtraEditors.LabelControl()
        Me.QaidLink = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Me.DateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateEditor = New DevExpress.XtraEditors.DateEdit()
        Me.MainAccountLabel = New DevExpress.XtraEditors.LabelControl()
        Me.MainAccountEditor = New DevExpress.XtraEditors.ButtonEdit()
        Me.CurrencyLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CurrencyEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.CostLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CostEditor = New DevExpress.XtraEditors.ButtonEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.NoteEditor = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelReminderDate = New DevExpress.XtraEditors.LabelControl()
        Me.ReminderCell = New System.Windows.Forms.TableLayoutPanel()
        Me.ReminderDate = New DevExpress.XtraEditors.DateEdit()
        Me.ReminderTime = New DevExpress.XtraEditors.TimeEdit()
        Me.LabelReminderNote = New DevExpress.XtraEditors.LabelControl()
        Me.ReminderNote = New DevExpress.XtraEditors.MemoExEdit()
        Me.HiddenFields = New System.Windows.Forms.Panel()
        Me.MainAccountIdEditor = New DevExpress.XtraEditors.TextEdit()
        Me.CostIdEditor = New DevExpress.XtraEditors.TextEdit()
        Me.FinancialTxnIdEditor = New DevExpress.XtraEditors.TextEdit()
        Me.TotalsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LinesGrid = New DevExpress.XtraGrid.GridControl()
        Me.LinesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RepoAccount = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RepoAmount = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.RepoCost = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RepoNote = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.PeriodGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PeriodTable = New System.Windows.Forms.TableLayoutPanel()
        Me.FromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.MovementsGrid = New DevExpress.XtraGrid.GridControl()
        Me.MovementsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Commands = New DevExpress.XtraEditors.PanelControl()
        Me.BtnVoucherPostingAction = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyVoucher = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.PrintOptions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PrintVoucherItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DesignReportItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BtnPrevious = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenDocument = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCreateBook = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.DonDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWaithigEsalMesg = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.PageVoucher.SuspendLayout()
        Me.PageMovements.SuspendLayout()
        CType(Me.HeaderGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeaderGroup.SuspendLayout()
        Me.HeaderTable.SuspendLayout()
        CType(Me.DocumentNumberField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DocumentNumberField.SuspendLayout()
        CType(Me.BookEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentNoEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateEditor.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainAccountEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrencyEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CostEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReminderCell.SuspendLayout()
        CType(Me.ReminderDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainAccountIdEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CostIdEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FinancialTxnIdEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoNote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PeriodGroup.SuspendLayout()
        Me.PeriodTable.SuspendLayout()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MovementsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MovementsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.HiddenFields.SuspendLayout()
        CType(Me.Commands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Height = 28
        Me.HeaderLabel.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.HeaderLabel.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(74, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(31, Byte), Integer))
        Me.HeaderLabel.Appearance.Options.UseBackColor = True
        Me.HeaderLabel.Appearance.Options.UseForeColor = True
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 2, 10, 2)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "سند مالي"
        Me.HeaderLabel.ToolTip = "انقر مرتين على العنوان لاختيار دفتر سندات مالية آخر."
        Me.BookLabel.ToolTip = "انقر مرتين لاختيار الدفتر؛ يبدأ سند جديد بعد موافقتك على ترك التعديلات."
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Height = 0
        Me.DescriptionLabel.Visible = False
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر «الحساب الرئيسي» (مصرف أو خزينة) واكتب بقية الحسابات سطورًا: اكتب المبلغ بالسالب ل" &
    "ما يخرج من الحساب الرئيسي وبالموجب لما يدخل إليه."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'HeaderGroup
        '
        Me.ConfigureGroup(HeaderGroup, "HeaderGroup", "بيانات السند")
        Me.HeaderGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderGroup.Height = 192
        '
        'HeaderTable
        '
        Me.HeaderTable.Name = "HeaderTable"
        Me.HeaderTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderTable.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.HeaderTable.ColumnCount = 6
        Me.HeaderTable.RowCount = 5
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.5!))
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.HeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.5!))
        Me.HeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.HeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.HeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.HeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.HeaderTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ConfigureLabel(BookLabel, "BookLabel", "الدفتر :")
        '
        'BookEditor
        '
        Me.BookEditor.Name = "BookEditor"
        Me.ConfigureEditor(BookEditor)
        Me.BookEditor.Properties.DisplayMember = "SheetName"
        Me.BookEditor.Properties.ValueMember = "SheetID"
        Me.BookEditor.Properties.NullText = ""
        Me.BookEditor.Properties.ShowHeader = False
        Me.BookEditor.Properties.ShowFooter = False
        Me.BookEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BookEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("SheetName", "الدفتر"))
        Me.BookEditor.Properties.Buttons.Clear()
        Me.BookEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.BookEditor.ToolTip = "دفتر السندات المالية: لكل دفتر ترقيمه ومن يراه؛ يُغيَّر للسند الجديد فقط."
        Me.ConfigureLabel(DocumentNoLabel, "DocumentNoLabel", "رقم السند :")
        '
        'DocumentNoEditor
        '
        Me.DocumentNoEditor.Name = "DocumentNoEditor"
        Me.ConfigureEditor(Me.DocumentNoEditor)
        Me.DocumentNoEditor.Properties.ReadOnly = True
        Me.DocumentNoEditor.Properties.NullValuePrompt = "يُعطى عند الحفظ"
        Me.DocumentNoEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.DocumentNoEditor.TabStop = False
        Me.ConfigureLabel(DateLabel, "DateLabel", "التاريخ :")
        Me.ConfigureDate(DateEditor, "DateEditor")
        Me.ConfigureLabel(MainAccountLabel, "MainAccountLabel", "الحساب الرئيسي :")
        '
        'MainAccountEditor
        '
        Me.MainAccountEditor.Name = "MainAccountEditor"
        Me.ConfigureEditor(MainAccountEditor)
        Me.MainAccountEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MainAccountEditor.Properties.Buttons.Clear()
        Me.MainAccountEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.MainAccountEditor.Properties.NullValuePrompt = "اختر المصرف أو الخزينة"
        Me.MainAccountEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.MainAccountEditor.ToolTip = "الحساب الذي تخرج منه الحركة أو تدخل إليه (مصرف أو خزينة أو غيرهما)؛ سطره يُحسب " &
    "تلقائيًا ولا يُكتب في الجدول."
        Me.ConfigureLabel(CurrencyLabel, "CurrencyLabel", "العملة :")
        '
        'CurrencyEditor
        '
        Me.CurrencyEditor.Name = "CurrencyEditor"
        Me.ConfigureEditor(Me.CurrencyEditor)
        Me.CurrencyEditor.Properties.DisplayMember = "CurrName"
        Me.CurrencyEditor.Properties.ValueMember = "CurrID"
        Me.CurrencyEditor.Properties.NullText = ""
        Me.CurrencyEditor.Properties.ShowHeader = False
        Me.CurrencyEditor.Properties.ShowFooter = False
        Me.CurrencyEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CurrencyEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("CurrName", "العملة"))
        Me.CurrencyEditor.Properties.Buttons.Clear()
        Me.CurrencyEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.CurrencyEditor.ToolTip = "عملة واحدة للسند كله؛ تظهر عند ترخيص تعدد العملات."
        Me.ConfigureLabel(CostLabel, "CostLabel", "مركز التكلفة :")
        '
        'CostEditor
        '
        Me.CostEditor.Name = "CostEditor"
        Me.ConfigureEditor(CostEditor)
        Me.CostEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CostEditor.Properties.Buttons.Clear()
        Me.CostEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.CostEditor.ToolTip = "مركز التكلفة الافتراضي: يُقترح للسطور التي لا مركز لها."
        Me.ConfigureLabel(NoteLabel, "NoteLabel", "شرح السند :")
        '
        'NoteEditor
        '
        Me.NoteEditor.Name = "NoteEditor"
        Me.ConfigureEditor(NoteEditor)
        Me.NoteEditor.Properties.MaxLength = 500
        Me.NoteEditor.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.NoteEditor.Properties.WordWrap = True
        Me.NoteEditor.Properties.AcceptsReturn = False
        Me.NoteEditor.Properties.AcceptsTab = False
        Me.NoteEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.NoteEditor.Properties.NullValuePrompt = "شرح السند: يُكتب تلقائيًا في بيان كل سطر لا بيان له"
        Me.NoteEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.NoteEditor.ToolTip = "شرح السند العام (سطران)؛ يُنسخ إلى «البيان» في كل سطر جديد وفي السطور التي بقيت" &
    " بلا بيان، وما كتبته في سطر يبقى كما هو. Enter ينتقل إلى التذكير."
        Me.ConfigureLabel(LabelReminderDate, "LabelReminderDate", "تاريخ التذكير :")
        '
        'ReminderCell
        '
        Me.ReminderCell.Name = "ReminderCell"
        Me.ReminderCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReminderCell.Margin = New System.Windows.Forms.Padding(0)
        Me.ReminderCell.ColumnCount = 2
        Me.ReminderCell.RowCount = 1
        Me.ReminderCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReminderCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.ReminderCell.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ConfigureDate(ReminderDate, "ReminderDate")
        Me.ReminderDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.ReminderDate.Properties.NullText = "بلا تذكير"
        Me.ReminderDate.ToolTip = "تاريخ التذكير بهذا السند: يصلك تنبيه في موعده (ولو كان البرنامج مغلقًا وقته يصلك " &
    "عند أول فتح). اتركه فارغًا إن لم ترد تذكيرًا."
        '
        'ReminderTime
        '
        Me.ReminderTime.Name = "ReminderTime"
        Me.ConfigureEditor(ReminderTime)
        Me.ReminderTime.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.ReminderTime.Properties.Mask.EditMask = "HH:mm"
        Me.ReminderTime.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ReminderTime.Properties.NullText = "الوقت"
        Me.ReminderTime.ToolTip = "وقت التذكير: بلا وقت يُنبَّه في التاسعة صباحًا، وبوقت يُنبَّه قبله بالدقائق المحد" &
    "دة في الإعدادات"
        '
        'ReminderCell add editors
        '
        Me.ReminderCell.Controls.Add(Me.ReminderDate, 0, 0)
        Me.ReminderCell.Controls.Add(Me.ReminderTime, 1, 0)
        Me.ConfigureLabel(LabelReminderNote, "LabelReminderNote", "ملاحظة التذكير :")
        '
        'ReminderNote
        '
        Me.ReminderNote.Name = "ReminderNote"
        Me.ConfigureEditor(ReminderNote)
        Me.ReminderNote.Properties.ShowIcon = False
        Me.ReminderNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReminderNote.Properties.NullValuePrompt = "ما تريد أن يذكّرك به التنبيه"
        Me.ReminderNote.Properties.NullValuePromptShowForEmptyValue = True
        Me.ReminderNote.ToolTip = "نص التذكير الذي يظهر في التنبيه ومركز التنبيهات. Enter ينتقل إلى سطور السند."
        '
        'Header table layout
        '
        Me.HeaderTable.Controls.Add(Me.BookLabel, 4, 0)
        Me.HeaderTable.Controls.Add(Me.BookEditor, 5, 0)
        Me.IdentityStrip.Name = "IdentityStrip"
        Me.IdentityStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IdentityStrip.Margin = New System.Windows.Forms.Padding(0)
        Me.IdentityStrip.Padding = New System.Windows.Forms.Padding(0)
        Me.IdentityStrip.ColumnCount = 3
        Me.IdentityStrip.RowCount = 1
        Me.IdentityStrip.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.IdentityStrip.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.IdentityStrip.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.IdentityStrip.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DocumentNumbers.Name = "DocumentNumbers"
        Me.DocumentNumbers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentNumbers.Margin = New System.Windows.Forms.Padding(0)
        Me.DocumentNumbers.ColumnCount = 2
        Me.DocumentNumbers.RowCount = 1
        Me.DocumentNumbers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.DocumentNumbers.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DocumentNumbers.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DocumentNumberField.Name = "DocumentNumberField"
        Me.DocumentNumberField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentNumberField.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.DocumentNumberField.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DocumentNumberField.Padding = New System.Windows.Forms.Padding(0)
        Me.DocumentNumberField.Size = New System.Drawing.Size(226, 34)
        Me.DocumentNumberField.TabStop = False
        Me.ConfigureLabel(QaidNumberLabel, "QaidNumberLabel", "رقم القيد :")
        Me.QaidNumberEditor.Name = "QaidNumberEditor"
        Me.ConfigureEditor(QaidNumberEditor)
        Me.QaidNumberEditor.Properties.ReadOnly = True
        Me.QaidNumberEditor.Properties.NullValuePrompt = "يُعطى عند الحفظ"
        Me.QaidNumberEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.QaidNumberEditor.TabStop = False
        Me.QaidNumberEditor.ToolTip = "رقم القيد المالي المرتبط؛ انقر مرتين لفتحه حسب صلاحيتك."
        Me.QaidLink.Name = "QaidLink"
        Me.QaidLink.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QaidLink.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.QaidLink.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidLink.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidLink.Text = "فتح القيد"
        Me.QaidLink.ToolTip = "فتح القيد المالي المرتبط بهذا السند"
        Me.QaidLink.Enabled = False
        Me.QaidLink.Visible = False
        Me.HeaderTable.Controls.Add(Me.DocumentNoLabel, 0, 0)
        Me.IdentityStrip.Controls.Add(Me.DocumentNumberField, 0, 0)
        Me.IdentityStrip.Controls.Add(Me.DocumentNumbers, 1, 0)
        Me.DocumentNumbers.Controls.Add(Me.QaidNumberLabel, 1, 0)
        Me.IdentityStrip.Controls.Add(Me.QaidNumberEditor, 2, 0)
        Me.HiddenFields.Controls.Add(Me.QaidLink)
        Me.HeaderTable.Controls.Add(Me.IdentityStrip, 1, 0)
        Me.HeaderTable.Controls.Add(Me.DateLabel, 2, 0)
        Me.HeaderTable.Controls.Add(Me.DateEditor, 3, 0)
        Me.HeaderTable.Controls.Add(Me.MainAccountLabel, 0, 1)
        Me.HeaderTable.Controls.Add(Me.MainAccountEditor, 1, 1)
        Me.HeaderTable.Controls.Add(Me.CurrencyLabel, 2, 1)
        Me.HeaderTable.Controls.Add(Me.CurrencyEditor, 3, 1)
        Me.HeaderTable.Controls.Add(Me.CostLabel, 4, 1)
        Me.HeaderTable.Controls.Add(Me.CostEditor, 5, 1)
        Me.HeaderTable.Controls.Add(Me.NoteLabel, 0, 2)
        Me.HeaderTable.Controls.Add(Me.NoteEditor, 1, 2)
        Me.HeaderTable.SetColumnSpan(Me.NoteEditor, 5)
        Me.HeaderTable.Controls.Add(Me.LabelReminderDate, 0, 3)
        Me.HeaderTable.Controls.Add(Me.ReminderCell, 1, 3)
        Me.HeaderTable.Controls.Add(Me.LabelReminderNote, 2, 3)
        Me.HeaderTable.Controls.Add(Me.ReminderNote, 3, 3)
        Me.HeaderTable.SetColumnSpan(Me.ReminderNote, 3)
        Me.HeaderGroup.Controls.Add(Me.HeaderTable)
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 0
        Me.HiddenFields.Visible = False
        Me.MainAccountIdEditor.Name = "MainAccountIdEditor"
        Me.MainAccountIdEditor.Properties.ReadOnly = True
        Me.CostIdEditor.Name = "CostIdEditor"
        Me.CostIdEditor.Properties.ReadOnly = True
        Me.FinancialTxnIdEditor.Name = "FinancialTxnIdEditor"
        Me.FinancialTxnIdEditor.Properties.ReadOnly = True
        Me.HiddenFields.Controls.Add(Me.MainAccountIdEditor)
        Me.HiddenFields.Controls.Add(Me.CostIdEditor)
        Me.HiddenFields.Controls.Add(Me.FinancialTxnIdEditor)
        Me.TotalsLabel.Name = "TotalsLabel"
        Me.TotalsLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TotalsLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.TotalsLabel.Height = 28
        Me.TotalsLabel.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.TotalsLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TotalsLabel.Appearance.Options.UseFont = True
        Me.TotalsLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalsLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalsLabel.Appearance.Options.UseTextOptions = True
        Me.TotalsLabel.Text = ""
        '
        'RepoAccount
        '
        Me.RepoAccount.Name = "RepoAccount"
        Me.RepoAccount.AutoHeight = False
        Me.RepoAccount.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.RepoAccount.Buttons.Clear()
        Me.RepoAccount.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) With {.ToolTip = "اختر تصنيفًا جاهزًا"}, New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search) With {.ToolTip = "ابحث عن حساب (أو اكتب أول حروفه)"}, New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete) With {.ToolTip = "مسح الحساب"}})
        '
        'RepoAmount
        '
        Me.RepoAmount.Name = "RepoAmount"
        Me.RepoAmount.AutoHeight = False
        Me.RepoAmount.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
        Me.RepoAmount.Mask.EditMask = ""
        Me.RepoAmount.Mask.UseMaskAsDisplayFormat = False
        Me.RepoAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RepoAmount.Appearance.Options.UseTextOptions = True
        '
        'RepoCost
        '
        Me.RepoCost.Name = "RepoCost"
        Me.RepoCost.AutoHeight = False
        Me.RepoCost.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.RepoCost.Buttons.Clear()
        Me.RepoCost.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        '
        'RepoNote
        '
        Me.RepoNote.Name = "RepoNote"
        Me.RepoNote.AutoHeight = False
        Me.RepoNote.MaxLength = 500
        '
        'LinesGrid
        '
        Me.LinesGrid.Name = "LinesGrid"
        Me.LinesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinesGrid.MainView = Me.LinesView
        Me.LinesGrid.ViewCollection.Add(Me.LinesView)
        Me.LinesGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepoAccount, Me.RepoAmount, Me.RepoCost, Me.RepoNote})
        '
        'LinesView
        '
        Me.LinesView.Name = "LinesView"
        Me.LinesView.GridControl = Me.LinesGrid
        Me.LinesView.OptionsBehavior.Editable = True
        Me.LinesView.OptionsBehavior.EditingMode = DevExpress.XtraGrid.Views.Grid.GridEditingMode.Inplace
        Me.LinesView.OptionsView.ShowGroupPanel = False
        Me.LinesView.OptionsView.ShowIndicator = False
        Me.LinesView.OptionsView.ShowFooter = False
        Me.LinesView.OptionsView.ColumnAutoWidth = True
        Me.LinesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.LinesView.OptionsCustomization.AllowGroup = False
        Me.LinesView.OptionsCustomization.AllowSort = False
        Me.LinesView.OptionsCustomization.AllowFilter = False
        Me.LinesView.RowHeight = 28
        Me.AddColumn(LinesView, "colTreeName", "TreeName", "اسم الحساب", 0, 280, 160, RepoAccount)
        Me.AddColumn(LinesView, "colAmount", "Amount", "المبلغ", 1, 140, 100, RepoAmount)
        Me.AddColumn(LinesView, "colDirection", "Direction", "دخول / خروج", 2, 88, 80, Nothing)
        Me.LinesView.Columns.ColumnByFieldName("Direction").OptionsColumn.AllowEdit = False
        Me.LinesView.Columns.ColumnByFieldName("Direction").OptionsColumn.AllowFocus = False
        Me.AddColumn(LinesView, "colCostName", "CostName", "مركز التكلفة", 3, 160, 100, RepoCost)
        Me.AddColumn(LinesView, "colNote", "Note", "البيان", 4, 280, 140, RepoNote)
        'Hidden columns
        For Each fieldName As String In {"Seq", "IsHeader", "TreeID", "TreeCostID", "ProjectID", "ProjectItemID"}
            Me.LinesView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "col" & fieldName, .FieldName = fieldName, .Visible = False})
        Next
        Me.LinesView.Columns.ColumnByFieldName("Seq").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        Me.LinesView.Columns.ColumnByFieldName("Amount").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.LinesView.Columns.ColumnByFieldName("Amount").DisplayFormat.FormatString = ChrW(&H200E) & "#,##0.000;" & ChrW(&H200E) & "-#,##0.000"
        Me.CenterColumns(LinesView)
        '
        'PageVoucher
        '
        Me.PageVoucher.Controls.Add(Me.LinesGrid)
        Me.PageVoucher.Controls.Add(Me.TotalsLabel)
        Me.PageVoucher.Controls.Add(Me.HiddenFields)
        Me.PageVoucher.Controls.Add(Me.HeaderGroup)
        Me.ConfigurePage(PageVoucher, "PageVoucher", "السند", "TabVoucherSvg", resources)
        '
        'PeriodGroup
        '
        Me.ConfigureGroup(PeriodGroup, "PeriodGroup", "الفترة")
        Me.PeriodGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.PeriodGroup.Height = 72
        Me.PeriodTable.Name = "PeriodTable"
        Me.PeriodTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PeriodTable.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.PeriodTable.ColumnCount = 4
        Me.PeriodTable.RowCount = 2
        Me.PeriodTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.PeriodTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.PeriodTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.PeriodTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.PeriodTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.PeriodTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'FromLabel
        '
        Me.ConfigureLabel(FromLabel, "FromLabel", "من :")
        '
        'FromDate
        '
        Me.ConfigureDate(FromDate, "FromDate")
        '
        'ToLabel
        '
        Me.ConfigureLabel(ToLabel, "ToLabel", "إلى :")
        '
        'ToDate
        '
        Me.ConfigureDate(ToDate, "ToDate")
        '
        'Period table add
        '
        Me.PeriodTable.Controls.Add(Me.FromLabel, 0, 0)
        Me.PeriodTable.Controls.Add(Me.FromDate, 1, 0)
        Me.PeriodTable.Controls.Add(Me.ToLabel, 2, 0)
        Me.PeriodTable.Controls.Add(Me.ToDate, 3, 0)
        Me.PeriodGroup.Controls.Add(Me.PeriodTable)
        '
        'MovementsGrid
        '
        Me.MovementsGrid.Name = "MovementsGrid"
        Me.MovementsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MovementsGrid.MainView = Me.MovementsView
        Me.MovementsGrid.ViewCollection.Add(Me.MovementsView)
        '
        'MovementsView
        '
        Me.MovementsView.Name = "MovementsView"
        Me.MovementsView.GridControl = Me.MovementsGrid
        Me.MovementsView.OptionsBehavior.Editable = False
        Me.MovementsView.OptionsView.ShowGroupPanel = False
        Me.MovementsView.OptionsView.ShowIndicator = False
        Me.MovementsView.OptionsView.ColumnAutoWidth = True
        Me.MovementsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.MovementsView.OptionsCustomization.AllowGroup = False
        Me.MovementsView.OptionsFind.AlwaysVisible = True
        Me.MovementsView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.MovementsView.OptionsFind.FindNullPrompt = "ابحث في البيان أو المستند أو الحسابات المقابلة..."
        Me.MovementsView.OptionsFind.ShowClearButton = True
        Me.MovementsView.OptionsFind.ShowFindButton = False
        Me.MovementsView.RowHeight = 28
        Me.AddColumn(MovementsView, "colMoveDate", "TxnDate", "التاريخ", 0, 100, 90, Nothing)
        Me.AddColumn(MovementsView, "colMoveDocument", "StatusText", "المستند", 1, 200, 130, Nothing)
        Me.AddColumn(MovementsView, "colMoveNote", "Note", "البيان", 2, 260, 130, Nothing)
        Me.AddColumn(MovementsView, "colMoveAmount", "Amount", "القيمة", 3, 120, 90, Nothing)
        Me.AddColumn(MovementsView, "colMoveCounter", "Counter", "الحسابات المقابلة", 4, 240, 130, Nothing)
        Me.AddColumn(MovementsView, "colMoveCurrency", "CurrName", "العملة", 5, 80, 60, Nothing)
        For Each fieldName As String In {"SheetID", "DocumentID", "QaidID", "DocKind"}
            Me.MovementsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colMove" & fieldName, .FieldName = fieldName, .Visible = False})
        Next
        Me.MovementsView.Columns.ColumnByFieldName("TxnDate").DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.MovementsView.Columns.ColumnByFieldName("TxnDate").DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.MovementsView.Columns.ColumnByFieldName("Amount").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.MovementsView.Columns.ColumnByFieldName("Amount").DisplayFormat.FormatString = "#,##0.000;-#,##0.000"
        Me.CenterColumns(MovementsView)
        '
        'PageMovements
        '
        Me.PageMovements.Controls.Add(Me.MovementsGrid)
        Me.PageMovements.Controls.Add(Me.PeriodGroup)
        Me.ConfigurePage(PageMovements, "PageMovements", "حركات الحساب", "TabMovementsSvg", resources)
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PageVoucher, Me.PageMovements})
        Me.Tabs.SelectedTabPage = Me.PageVoucher
        Me.Body.Controls.Add(Me.Tabs)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.MaximumSize = New System.Drawing.Size(0, 45)
        Me.Commands.MinimumSize = New System.Drawing.Size(0, 45)
        Me.Commands.Size = New System.Drawing.Size(1200, 45)
        '
        'BtnVoucherPostingAction
        '
        Me.BtnVoucherPostingAction.Name = "BtnVoucherPostingAction"
        Me.BtnVoucherPostingAction.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnVoucherPostingAction.Appearance.Options.UseFont = True
        Me.BtnVoucherPostingAction.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnVoucherPostingAction.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnVoucherPostingAction.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnVoucherPostingAction.ImageOptions.ImageToTextIndent = 4
        SilaDocumentActionVisuals.ApplyIcon(Me.BtnVoucherPostingAction, True, 32)
        Me.BtnVoucherPostingAction.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnVoucherPostingAction.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.True
        Me.BtnVoucherPostingAction.Size = New System.Drawing.Size(145, 41)
        Me.BtnVoucherPostingAction.TabStop = False
        Me.BtnVoucherPostingAction.Text = "اعتماد المستند"
        Me.BtnVoucherPostingAction.ToolTip = "حفظ المستند واعتماده"
        Me.BtnVoucherPostingAction.Visible = False
        '
        'BtnDelete
        '
        Me.ConfigureRailCommand(BtnDelete, "BtnDelete", "حذف", "حذف (F11)", CType(resourcesReports.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnNew
        '
        Me.ConfigureRailCommand(BtnNew, "BtnNew", "جديد", "جديد (F1 أو Ctrl+N)", CType(resourcesReports.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnPrint
        '
        Me.ConfigureRailCommand(BtnPrint, "BtnPrint", "طباعة", "طباعة. F12 يعتمد المستند الجديد أو المعلّق ثم يطبعه. انقر بالزر الأيمن لتصميم التقرير.", CType(resourcesReports.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnArsheef
        '
        Me.ConfigureRailCommand(BtnArsheef, "BtnArsheef", "الأرشيف الإلكتروني", "الأرشيف الإلكتروني", CType(resourcesReports.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        '
        'BtnCopyVoucher
        '
        Me.ConfigureRailCommand(BtnCopyVoucher, "BtnCopyVoucher", "سند مماثل", "سند مماثل", CType(resourcesReports.GetObject("BtnCopyEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.ConfigureRailCommand(BtnOpenDocument, "BtnOpenDocument", "فتح المستند", "فتح المستند الأصلي للحركة المحددة في شاشته", LoadSvg(resources, "OpenDocumentSvg"))
        Me.ConfigureRailCommand(BtnCreateBook, "BtnCreateBook", "إنشاء دفتر", "إنشاء دفتر السندات المالية لمجموعتك (يحتاج صلاحية «الدفاتر المالية»)", LoadSvg(resources, "CreateBookSvg"))
        '
        'PrintOptions
        '
        Me.PrintOptions.Name = "PrintOptions"
        Me.PrintVoucherItem.Name = "PrintVoucherItem"
        Me.PrintVoucherItem.Text = "معاينة وطباعة"
        Me.DesignReportItem.Name = "DesignReportItem"
        Me.DesignReportItem.Text = "تصميم التقرير"
        Me.PrintOptions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PrintOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrintVoucherItem, Me.DesignReportItem})
        Me.BtnPrint.ContextMenuStrip = Me.PrintOptions
        '
        'BtnPrevious
        '
        Me.ConfigureCommand(BtnPrevious, "BtnPrevious", "السابق", "السند السابق في الدفتر (F5 أو Page Up)", "PreviousSvg", resources)
        '
        'BtnNext
        '
        Me.ConfigureCommand(BtnNext, "BtnNext", "التالي", "السند التالي في الدفتر (F4 أو Page Down)", "NextSvg", resources)
        '
        'BtnSearch
        '
        Me.ConfigureCommand(BtnSearch, "BtnSearch", "بحث", "الوصول إلى سند في الدفتر برقمه أو بيانه (F3)", "SearchSvg", resources)
        For Each caption As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {Me.BtnPrevious, Me.BtnNext, Me.BtnSearch}
            caption.Text = ""
            caption.Width = 30
            caption.Height = 28
            caption.Margin = New System.Windows.Forms.Padding(2)
            caption.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
            caption.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Next
        Me.BtnPrevious.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrevious.Width = 22
        Me.BtnPrevious.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnPrevious.TabStop = False
        Me.BtnPrevious.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        Me.BtnPrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnNext.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnNext.Width = 22
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnNext.TabStop = False
        Me.BtnNext.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False
        Me.BtnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.DocumentNoEditor.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DocumentNoEditor.Margin = New System.Windows.Forms.Padding(0)
        Me.DocumentNumberField.Controls.Add(Me.DocumentNoEditor)
        Me.DocumentNumberField.Controls.Add(Me.BtnNext)
        Me.DocumentNumberField.Controls.Add(Me.BtnPrevious)
        Me.DocumentNumbers.Controls.Add(Me.BtnSearch, 0, 0)
        Me.BtnOpenDocument.Visible = False
        Me.BtnCreateBook.Visible = False
        Me.BtnPrevious.ImageOptions.SvgImage = CType(resourcesReports.GetObject("BtnPrev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNext.ImageOptions.SvgImage = CType(resourcesReports.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrevious.Size = New System.Drawing.Size(24, 24)
        Me.BtnNext.Size = New System.Drawing.Size(24, 24)
        Me.BtnPrevious.Top = 5
        Me.BtnNext.Top = 5
        Me.Commands.Controls.Add(Me.BtnCreateBook)
        Me.Commands.Controls.Add(Me.BtnOpenDocument)
        Me.Commands.Controls.Add(Me.BtnCopyVoucher)
        Me.Commands.Controls.Add(Me.BtnArsheef)
        Me.Commands.Controls.Add(Me.BtnPrint)
        Me.Commands.Controls.Add(Me.BtnNew)
        Me.Commands.Controls.Add(Me.BtnDelete)
        Me.Commands.Controls.Add(Me.BtnVoucherPostingAction)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر «الحساب الرئيسي» ثم اكتب السطور؛ «اعتماد المستند» يحفظ السند ويرحّله."
        '
        'DeletedDocumentLable
        '
        Me.ConfigureCarrier(DeletedDocumentLable, "DeletedDocumentLable", "محذوف")
        '
        'DonDocumentLable
        '
        Me.ConfigureCarrier(DonDocumentLable, "DonDocumentLable", "مقفل")
        '
        'BtnWaithigEsalMesg
        '
        Me.ConfigureCarrier(BtnWaithigEsalMesg, "BtnWaithigEsalMesg", "معلّق")
        '
        'Form
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1200, 680)
        Me.MinimumSize = New System.Drawing.Size(960, 600)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        Me.ClassificationEditor.Visible = False
        Me.HeaderLabel.Controls.Add(Me.ClassificationEditor)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.DeletedDocumentLable)
        Me.Controls.Add(Me.DonDocumentLable)
        Me.Controls.Add(Me.BtnWaithigEsalMesg)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmFinancialVoucher"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "التسويات | سند مالي"
        CType(Me.MovementsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MovementsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PeriodTable.ResumeLayout(False)
        Me.PeriodGroup.ResumeLayout(False)
        CType(Me.PeriodGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoNote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoAccount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FinancialTxnIdEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CostIdEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MainAccountIdEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReminderCell.ResumeLayout(False)
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CostEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrencyEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MainAccountEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateEditor.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentNoEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BookEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DocumentNumberField.ResumeLayout(False)
        CType(Me.DocumentNumberField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeaderTable.ResumeLayout(False)
        Me.HeaderGroup.ResumeLayout(False)
        CType(Me.HeaderGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageMovements.ResumeLayout(False)
        Me.PageVoucher.ResumeLayout(False)
        Me.Tabs.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        CType(Me.Commands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
