<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOrderWorkflowSetupWizard
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOrderWorkflowSetupWizard))
        Me.LblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.LblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.Steps = New DevExpress.XtraTab.XtraTabControl()
        Me.PageScope = New DevExpress.XtraTab.XtraTabPage()
        Me.ScopeHost = New System.Windows.Forms.TableLayoutPanel()
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ScopeLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelScope = New DevExpress.XtraEditors.LabelControl()
        Me.ScopeRadio = New DevExpress.XtraEditors.RadioGroup()
        Me.LabelPolicy = New DevExpress.XtraEditors.LabelControl()
        Me.PolicyRadio = New DevExpress.XtraEditors.RadioGroup()
        Me.LabelTolerance = New DevExpress.XtraEditors.LabelControl()
        Me.VarianceEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelLimit = New DevExpress.XtraEditors.LabelControl()
        Me.LimitEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.AutoPermitCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.ScopeNote = New DevExpress.XtraEditors.LabelControl()
        Me.PageBooks = New DevExpress.XtraTab.XtraTabPage()
        Me.GridBooks = New DevExpress.XtraGrid.GridControl()
        Me.ViewBooks = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colBookInclude = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookSide = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookPrefix = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookSource = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookPurchases = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PagePerms = New DevExpress.XtraTab.XtraTabPage()
        Me.PermsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupPermissions = New DevExpress.XtraEditors.GroupControl()
        Me.GridGroups = New DevExpress.XtraGrid.GridControl()
        Me.ViewGroups = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colGroupInclude = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGroupName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGroupRole = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RoleItems = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.colGroupState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupSummary = New DevExpress.XtraEditors.GroupControl()
        Me.SummaryMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnBack = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExecute = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLine = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Steps, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Steps.SuspendLayout()
        Me.PageScope.SuspendLayout()
        Me.ScopeHost.SuspendLayout()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScopeGroup.SuspendLayout()
        Me.ScopeLayout.SuspendLayout()
        CType(Me.ScopeRadio.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PolicyRadio.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VarianceEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LimitEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AutoPermitCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageBooks.SuspendLayout()
        CType(Me.GridBooks, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewBooks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PagePerms.SuspendLayout()
        Me.PermsLayout.SuspendLayout()
        CType(Me.GroupPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupPermissions.SuspendLayout()
        CType(Me.GridGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoleItems, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSummary.SuspendLayout()
        CType(Me.SummaryMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblTitle
        '
        Me.LblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitle.Appearance.Options.UseFont = True
        Me.LblTitle.Appearance.Options.UseTextOptions = True
        Me.LblTitle.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.LblTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitle.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitle.Location = New System.Drawing.Point(0, 0)
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.LblTitle.Size = New System.Drawing.Size(1060, 34)
        Me.LblTitle.TabIndex = 0
        Me.LblTitle.Text = "تهيئة دورة الأوامر"
        '
        'LblDescription
        '
        Me.LblDescription.Appearance.Options.UseTextOptions = True
        Me.LblDescription.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.LblDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblDescription.Location = New System.Drawing.Point(0, 34)
        Me.LblDescription.Name = "LblDescription"
        Me.LblDescription.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.LblDescription.Size = New System.Drawing.Size(1060, 26)
        Me.LblDescription.TabIndex = 1
        Me.LblDescription.Text = "تجهّز الدورة في خطوة واحدة: تُدخل دفاتر الطلبات والأوامر والأذونات في الدورة، وتُن" &
    "شئ دفتري فواتير الاستلام والتسليم بلا تأثير مخزني، وتمنح صلاحيات الدورة. لا يُنفَّذ " &
    "شيء قبل «تنفيذ التهيئة»."
        '
        'Steps
        '
        Me.Steps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Steps.Location = New System.Drawing.Point(0, 60)
        Me.Steps.Name = "Steps"
        Me.Steps.SelectedTabPage = Me.PageScope
        Me.Steps.Size = New System.Drawing.Size(1060, 539)
        Me.Steps.TabIndex = 2
        Me.Steps.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PageScope, Me.PageBooks, Me.PagePerms})
        '
        'PageScope
        '
        Me.PageScope.Controls.Add(Me.ScopeHost)
        Me.PageScope.ImageOptions.SvgImage = LoadSvg(resources, "TabScopeSvg")
        Me.PageScope.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PageScope.Name = "PageScope"
        Me.PageScope.Padding = New System.Windows.Forms.Padding(4)
        Me.PageScope.Size = New System.Drawing.Size(1058, 506)
        Me.PageScope.Text = "1. النطاق"
        '
        'ScopeHost
        '
        Me.ScopeHost.ColumnCount = 3
        Me.ScopeHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 760.0!))
        Me.ScopeHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeHost.Controls.Add(Me.ScopeGroup, 1, 1)
        Me.ScopeHost.Controls.Add(Me.ScopeNote, 1, 2)
        Me.ScopeHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeHost.Location = New System.Drawing.Point(4, 4)
        Me.ScopeHost.Margin = New System.Windows.Forms.Padding(0)
        Me.ScopeHost.Name = "ScopeHost"
        Me.ScopeHost.RowCount = 4
        Me.ScopeHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.ScopeHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 196.0!))
        Me.ScopeHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.ScopeHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScopeHost.Size = New System.Drawing.Size(1050, 498)
        Me.ScopeHost.TabIndex = 0
        '
        'ScopeGroup
        '
        Me.ScopeGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ScopeGroup.AppearanceCaption.Options.UseFont = True
        Me.ScopeGroup.Controls.Add(Me.ScopeLayout)
        Me.ScopeGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.ScopeGroup.Name = "ScopeGroup"
        Me.ScopeGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.ScopeGroup.TabIndex = 0
        Me.ScopeGroup.Text = "نطاق الدورة"
        '
        'ScopeLayout
        '
        Me.ScopeLayout.ColumnCount = 4
        Me.ScopeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 165.0!))
        Me.ScopeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 165.0!))
        Me.ScopeLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeLayout.Controls.Add(Me.LabelScope, 0, 0)
        Me.ScopeLayout.Controls.Add(Me.ScopeRadio, 1, 0)
        Me.ScopeLayout.Controls.Add(Me.LabelPolicy, 0, 1)
        Me.ScopeLayout.Controls.Add(Me.PolicyRadio, 1, 1)
        Me.ScopeLayout.Controls.Add(Me.LabelTolerance, 0, 2)
        Me.ScopeLayout.Controls.Add(Me.VarianceEdit, 1, 2)
        Me.ScopeLayout.Controls.Add(Me.LabelLimit, 2, 2)
        Me.ScopeLayout.Controls.Add(Me.LimitEdit, 3, 2)
        Me.ScopeLayout.Controls.Add(Me.AutoPermitCheck, 0, 3)
        Me.ScopeLayout.SetColumnSpan(Me.ScopeRadio, 3)
        Me.ScopeLayout.SetColumnSpan(Me.PolicyRadio, 3)
        Me.ScopeLayout.SetColumnSpan(Me.AutoPermitCheck, 4)
        Me.ScopeLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ScopeLayout.Name = "ScopeLayout"
        Me.ScopeLayout.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.ScopeLayout.RowCount = 5
        Me.ScopeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ScopeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ScopeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ScopeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ScopeLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScopeLayout.Size = New System.Drawing.Size(756, 140)
        Me.ScopeLayout.TabIndex = 0
        '
        'LabelScope
        '
        Me.LabelScope.Appearance.Options.UseTextOptions = True
        Me.LabelScope.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelScope.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelScope.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelScope.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelScope.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelScope.Name = "LabelScope"
        Me.LabelScope.TabIndex = 0
        Me.LabelScope.Text = "الدورة لـ :"
        '
        'ScopeRadio
        '
        Me.ScopeRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ScopeRadio.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ScopeRadio.Name = "ScopeRadio"
        Me.ScopeRadio.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Both", "المشتريات والمبيعات"), New DevExpress.XtraEditors.Controls.RadioGroupItem("Purchases", "المشتريات فقط"), New DevExpress.XtraEditors.Controls.RadioGroupItem("Sales", "المبيعات فقط")})
        Me.ScopeRadio.Properties.ItemsLayout = DevExpress.XtraEditors.RadioGroupItemsLayout.Flow
        Me.ScopeRadio.TabIndex = 1
        Me.ScopeRadio.ToolTip = "أي جانب من دورة الأوامر يُهيأ؛ دفاتر الجانب الآخر تبقى كما هي"
        '
        'LabelPolicy
        '
        Me.LabelPolicy.Appearance.Options.UseTextOptions = True
        Me.LabelPolicy.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelPolicy.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelPolicy.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelPolicy.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelPolicy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelPolicy.Name = "LabelPolicy"
        Me.LabelPolicy.TabIndex = 2
        Me.LabelPolicy.Text = "سياسة الفوترة :"
        '
        'PolicyRadio
        '
        Me.PolicyRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PolicyRadio.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PolicyRadio.Name = "PolicyRadio"
        Me.PolicyRadio.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("FromFulfilled", "فوترة المستلَم أو المسلَّم"), New DevExpress.XtraEditors.Controls.RadioGroupItem("FromOrdered", "فوترة المطلوب"), New DevExpress.XtraEditors.Controls.RadioGroupItem("Both", "الاثنان")})
        Me.PolicyRadio.Properties.ItemsLayout = DevExpress.XtraEditors.RadioGroupItemsLayout.Flow
        Me.PolicyRadio.TabIndex = 3
        Me.PolicyRadio.ToolTip = "متى تُنشأ فاتورة الأمر: من الكميات المستلَمة/المسلَّمة، أو من المطلوب في الأمر، أ" &
    "و الاثنان"
        '
        'LabelTolerance
        '
        Me.LabelTolerance.Appearance.Options.UseTextOptions = True
        Me.LabelTolerance.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelTolerance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelTolerance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelTolerance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelTolerance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelTolerance.Name = "LabelTolerance"
        Me.LabelTolerance.TabIndex = 4
        Me.LabelTolerance.Text = "نسبة سماح فروق الشراء % :"
        '
        'VarianceEdit
        '
        Me.VarianceEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VarianceEdit.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.VarianceEdit.Name = "VarianceEdit"
        Me.VarianceEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.VarianceEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VarianceEdit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.VarianceEdit.Properties.Buttons.Clear()
        Me.VarianceEdit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
        Me.VarianceEdit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Minus))
        Me.VarianceEdit.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.VarianceEdit.Properties.DisplayFormat.FormatString = "0.###"
        Me.VarianceEdit.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.VarianceEdit.Properties.EditFormat.FormatString = "0.###"
        Me.VarianceEdit.Properties.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.VarianceEdit.Properties.IsFloatValue = True
        Me.VarianceEdit.Properties.MaxValue = New Decimal(New Integer() {100, 0, 0, 0})
        Me.VarianceEdit.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.VarianceEdit.TabIndex = 5
        Me.VarianceEdit.ToolTip = "فاتورة المشتريات التي يخالف سعرها أو كميتها الأمر أو المستلَم بأكثر من هذه النسبة يعتمدها من " &
    "يملك «قبول فروق الشراء». 0 = أي فرق."
        '
        'LabelLimit
        '
        Me.LabelLimit.Appearance.Options.UseTextOptions = True
        Me.LabelLimit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelLimit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelLimit.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LabelLimit.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelLimit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLimit.Name = "LabelLimit"
        Me.LabelLimit.TabIndex = 6
        Me.LabelLimit.Text = "حد اعتماد الأوامر :"
        '
        'LimitEdit
        '
        Me.LimitEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LimitEdit.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LimitEdit.Name = "LimitEdit"
        Me.LimitEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.LimitEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LimitEdit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LimitEdit.Properties.Buttons.Clear()
        Me.LimitEdit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
        Me.LimitEdit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Minus))
        Me.LimitEdit.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.LimitEdit.Properties.DisplayFormat.FormatString = "n3"
        Me.LimitEdit.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.LimitEdit.Properties.EditFormat.FormatString = "n3"
        Me.LimitEdit.Properties.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.LimitEdit.Properties.IsFloatValue = True
        Me.LimitEdit.Properties.MaxValue = New Decimal(New Integer() {999999999, 0, 0, 0})
        Me.LimitEdit.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.LimitEdit.TabIndex = 7
        Me.LimitEdit.ToolTip = "صافي الأمر فوق هذا المبلغ (بعملة الأساس) يؤكده من يملك «اعتماد الأوامر الكبيرة». 0 " &
    "= بلا حد."
        '
        'AutoPermitCheck
        '
        Me.AutoPermitCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoPermitCheck.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AutoPermitCheck.Name = "AutoPermitCheck"
        Me.AutoPermitCheck.Properties.Appearance.Options.UseTextOptions = True
        Me.AutoPermitCheck.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AutoPermitCheck.TabIndex = 8
        Me.AutoPermitCheck.Text = "إنشاء إذن معلّق تلقائيًا عند تأكيد الأمر"
        Me.AutoPermitCheck.ToolTip = "عند تأكيد أمر الشراء أو البيع يُنشأ إذن الاستلام أو التسليم معلّقًا بكل الكمية ال" &
    "متبقية بانتظار أمين المخزن."
        '
        'ScopeNote
        '
        Me.ScopeNote.Appearance.Options.UseTextOptions = True
        Me.ScopeNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.ScopeNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ScopeNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ScopeNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeNote.Margin = New System.Windows.Forms.Padding(0)
        Me.ScopeNote.Name = "ScopeNote"
        Me.ScopeNote.Padding = New System.Windows.Forms.Padding(10, 10, 10, 0)
        Me.ScopeNote.TabIndex = 1
        Me.ScopeNote.Text = "الفاتورة المباشرة تبقى كما هي؛ الدورة تخص الدفاتر التي تدخلها فقط."
        '
        'PageBooks
        '
        Me.PageBooks.Controls.Add(Me.GridBooks)
        Me.PageBooks.ImageOptions.SvgImage = LoadSvg(resources, "TabBooksSvg")
        Me.PageBooks.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PageBooks.Name = "PageBooks"
        Me.PageBooks.Padding = New System.Windows.Forms.Padding(4)
        Me.PageBooks.Size = New System.Drawing.Size(1058, 506)
        Me.PageBooks.Text = "2. الدفاتر"
        '
        'GridBooks
        '
        Me.GridBooks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridBooks.Location = New System.Drawing.Point(4, 4)
        Me.GridBooks.MainView = Me.ViewBooks
        Me.GridBooks.Name = "GridBooks"
        Me.GridBooks.Size = New System.Drawing.Size(1050, 498)
        Me.GridBooks.TabIndex = 0
        Me.GridBooks.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewBooks})
        '
        'ViewBooks
        '
        Me.ViewBooks.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewBooks.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewBooks.Appearance.Row.Options.UseTextOptions = True
        Me.ViewBooks.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewBooks.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colBookInclude, Me.colBookSide, Me.colBookType, Me.colBookName, Me.colBookPrefix, Me.colBookSource, Me.colBookState, Me.colBookPurchases})
        Me.ViewBooks.GridControl = Me.GridBooks
        Me.ViewBooks.Name = "ViewBooks"
        Me.ViewBooks.OptionsCustomization.AllowGroup = False
        Me.ViewBooks.OptionsView.ShowGroupPanel = False
        Me.ViewBooks.OptionsView.ShowIndicator = False
        '
        'colBookInclude
        '
        Me.colBookInclude.Caption = "تنفيذ"
        Me.colBookInclude.AppearanceCell.Options.UseTextOptions = True
        Me.colBookInclude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookInclude.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookInclude.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookInclude.FieldName = "Include"
        Me.colBookInclude.Name = "colBookInclude"
        Me.colBookInclude.ToolTip = "يشمل هذا الدفتر في التهيئة؛ الموجود أصلًا في الدورة لا يُغيَّر"
        Me.colBookInclude.Visible = True
        Me.colBookInclude.VisibleIndex = 0
        Me.colBookInclude.Width = 56
        '
        'colBookSide
        '
        Me.colBookSide.Caption = "الجهة"
        Me.colBookSide.AppearanceCell.Options.UseTextOptions = True
        Me.colBookSide.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookSide.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookSide.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookSide.FieldName = "SideCaption"
        Me.colBookSide.Name = "colBookSide"
        Me.colBookSide.OptionsColumn.AllowEdit = False
        Me.colBookSide.Visible = True
        Me.colBookSide.VisibleIndex = 1
        Me.colBookSide.Width = 90
        '
        'colBookType
        '
        Me.colBookType.Caption = "النوع"
        Me.colBookType.AppearanceCell.Options.UseTextOptions = True
        Me.colBookType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookType.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookType.FieldName = "TypeName"
        Me.colBookType.Name = "colBookType"
        Me.colBookType.OptionsColumn.AllowEdit = False
        Me.colBookType.Visible = True
        Me.colBookType.VisibleIndex = 2
        Me.colBookType.Width = 150
        '
        'colBookName
        '
        Me.colBookName.Caption = "الدفتر"
        Me.colBookName.AppearanceCell.Options.UseTextOptions = True
        Me.colBookName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookName.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookName.FieldName = "Name"
        Me.colBookName.Name = "colBookName"
        Me.colBookName.ToolTip = "اسم الدفتر؛ يُحرَّر للدفاتر التي ستُنشأ فقط"
        Me.colBookName.Visible = True
        Me.colBookName.VisibleIndex = 3
        Me.colBookName.Width = 210
        '
        'colBookPrefix
        '
        Me.colBookPrefix.Caption = "البادئة"
        Me.colBookPrefix.AppearanceCell.Options.UseTextOptions = True
        Me.colBookPrefix.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookPrefix.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookPrefix.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookPrefix.FieldName = "Prefix"
        Me.colBookPrefix.Name = "colBookPrefix"
        Me.colBookPrefix.ToolTip = "بادئة ترقيم الدفتر الجديد؛ تُحرَّر للدفاتر التي ستُنشأ فقط"
        Me.colBookPrefix.Visible = True
        Me.colBookPrefix.VisibleIndex = 4
        Me.colBookPrefix.Width = 96
        '
        'colBookSource
        '
        Me.colBookSource.Caption = "يُنسخ من"
        Me.colBookSource.AppearanceCell.Options.UseTextOptions = True
        Me.colBookSource.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookSource.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookSource.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookSource.FieldName = "SourceName"
        Me.colBookSource.Name = "colBookSource"
        Me.colBookSource.OptionsColumn.AllowEdit = False
        Me.colBookSource.Visible = True
        Me.colBookSource.VisibleIndex = 5
        Me.colBookSource.Width = 180
        '
        'colBookState
        '
        Me.colBookState.Caption = "الحالة"
        Me.colBookState.AppearanceCell.Options.UseTextOptions = True
        Me.colBookState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookState.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookState.FieldName = "State"
        Me.colBookState.Name = "colBookState"
        Me.colBookState.OptionsColumn.AllowEdit = False
        Me.colBookState.Visible = True
        Me.colBookState.VisibleIndex = 6
        Me.colBookState.Width = 150
        '
        'colBookPurchases
        '
        Me.colBookPurchases.Caption = "Purchases"
        Me.colBookPurchases.FieldName = "Purchases"
        Me.colBookPurchases.Name = "colBookPurchases"
        Me.colBookPurchases.Visible = False
        '
        'PagePerms
        '
        Me.PagePerms.Controls.Add(Me.PermsLayout)
        Me.PagePerms.ImageOptions.SvgImage = LoadSvg(resources, "TabPermsSvg")
        Me.PagePerms.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PagePerms.Name = "PagePerms"
        Me.PagePerms.Padding = New System.Windows.Forms.Padding(4)
        Me.PagePerms.Size = New System.Drawing.Size(1058, 506)
        Me.PagePerms.Text = "3. الصلاحيات والتنفيذ"
        '
        'PermsLayout
        '
        Me.PermsLayout.ColumnCount = 1
        Me.PermsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PermsLayout.Controls.Add(Me.GroupPermissions, 0, 0)
        Me.PermsLayout.Controls.Add(Me.GroupSummary, 0, 1)
        Me.PermsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermsLayout.Location = New System.Drawing.Point(4, 4)
        Me.PermsLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.PermsLayout.Name = "PermsLayout"
        Me.PermsLayout.RowCount = 2
        Me.PermsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 230.0!))
        Me.PermsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PermsLayout.Size = New System.Drawing.Size(1050, 498)
        Me.PermsLayout.TabIndex = 0
        '
        'GroupPermissions
        '
        Me.GroupPermissions.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GroupPermissions.AppearanceCaption.Options.UseFont = True
        Me.GroupPermissions.Controls.Add(Me.GridGroups)
        Me.GroupPermissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupPermissions.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.GroupPermissions.Name = "GroupPermissions"
        Me.GroupPermissions.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupPermissions.TabIndex = 0
        Me.GroupPermissions.Text = "مجموعات الصلاحيات: اختر المجموعات التي تُمنح صلاحيات الدورة"
        '
        'GridGroups
        '
        Me.GridGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridGroups.MainView = Me.ViewGroups
        Me.GridGroups.Name = "GridGroups"
        Me.GridGroups.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RoleItems})
        Me.GridGroups.TabIndex = 0
        Me.GridGroups.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewGroups})
        '
        'ViewGroups
        '
        Me.ViewGroups.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewGroups.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewGroups.Appearance.Row.Options.UseTextOptions = True
        Me.ViewGroups.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewGroups.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colGroupInclude, Me.colGroupName, Me.colGroupRole, Me.colGroupState})
        Me.ViewGroups.GridControl = Me.GridGroups
        Me.ViewGroups.Name = "ViewGroups"
        Me.ViewGroups.OptionsCustomization.AllowGroup = False
        Me.ViewGroups.OptionsView.ShowGroupPanel = False
        Me.ViewGroups.OptionsView.ShowIndicator = False
        '
        'colGroupInclude
        '
        Me.colGroupInclude.Caption = "منح"
        Me.colGroupInclude.AppearanceCell.Options.UseTextOptions = True
        Me.colGroupInclude.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupInclude.AppearanceHeader.Options.UseTextOptions = True
        Me.colGroupInclude.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupInclude.FieldName = "Include"
        Me.colGroupInclude.Name = "colGroupInclude"
        Me.colGroupInclude.ToolTip = "تُمنح هذه المجموعة صلاحيات الدورة؛ من يملكها أصلًا تُعرض للعلم فقط"
        Me.colGroupInclude.Visible = True
        Me.colGroupInclude.VisibleIndex = 0
        Me.colGroupInclude.Width = 60
        '
        'colGroupName
        '
        Me.colGroupName.Caption = "المجموعة"
        Me.colGroupName.AppearanceCell.Options.UseTextOptions = True
        Me.colGroupName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupName.AppearanceHeader.Options.UseTextOptions = True
        Me.colGroupName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupName.FieldName = "GroupName"
        Me.colGroupName.Name = "colGroupName"
        Me.colGroupName.OptionsColumn.AllowEdit = False
        Me.colGroupName.Visible = True
        Me.colGroupName.VisibleIndex = 1
        Me.colGroupName.Width = 320
        '
        'colGroupRole
        '
        Me.colGroupRole.Caption = "الدور"
        Me.colGroupRole.AppearanceCell.Options.UseTextOptions = True
        Me.colGroupRole.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupRole.AppearanceHeader.Options.UseTextOptions = True
        Me.colGroupRole.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupRole.ColumnEdit = Me.RoleItems
        Me.colGroupRole.FieldName = "RoleCaption"
        Me.colGroupRole.Name = "colGroupRole"
        Me.colGroupRole.ToolTip = "الدور الذي تُمنح له هذه المجموعة: أمين المخزن يرى الأذون بلا أسعار، والمحاسب يفوت" &
    "ر، والإدارة تملك كل شيء"
        Me.colGroupRole.Visible = True
        Me.colGroupRole.VisibleIndex = 2
        Me.colGroupRole.Width = 140
        '
        'RoleItems
        '
        Me.RoleItems.AutoComplete = False
        Me.RoleItems.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RoleItems.Items.AddRange(New Object() {"كل صلاحيات الدورة", "المبيعات", "المشتريات", "أمين المخزن", "المحاسب", "الإدارة"})
        Me.RoleItems.Name = "RoleItems"
        Me.RoleItems.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'colGroupState
        '
        Me.colGroupState.Caption = "الحالة"
        Me.colGroupState.AppearanceCell.Options.UseTextOptions = True
        Me.colGroupState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupState.AppearanceHeader.Options.UseTextOptions = True
        Me.colGroupState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGroupState.FieldName = "State"
        Me.colGroupState.Name = "colGroupState"
        Me.colGroupState.OptionsColumn.AllowEdit = False
        Me.colGroupState.Visible = True
        Me.colGroupState.VisibleIndex = 2
        Me.colGroupState.Width = 220
        '
        'GroupSummary
        '
        Me.GroupSummary.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GroupSummary.AppearanceCaption.Options.UseFont = True
        Me.GroupSummary.Controls.Add(Me.SummaryMemo)
        Me.GroupSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupSummary.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupSummary.Name = "GroupSummary"
        Me.GroupSummary.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupSummary.TabIndex = 1
        Me.GroupSummary.Text = "ملخص ما سيحدث"
        '
        'SummaryMemo
        '
        Me.SummaryMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SummaryMemo.Name = "SummaryMemo"
        Me.SummaryMemo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.SummaryMemo.Properties.Appearance.Options.UseFont = True
        Me.SummaryMemo.Properties.ReadOnly = True
        Me.SummaryMemo.TabIndex = 0
        '
        'Commands
        '
        Me.Commands.ColumnCount = 5
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Controls.Add(Me.BtnBack, 0, 0)
        Me.Commands.Controls.Add(Me.BtnNext, 1, 0)
        Me.Commands.Controls.Add(Me.BtnExecute, 2, 0)
        Me.Commands.Controls.Add(Me.BtnClose, 3, 0)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Location = New System.Drawing.Point(0, 631)
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RowCount = 1
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Size = New System.Drawing.Size(1060, 49)
        Me.Commands.TabIndex = 4
        '
        'BtnBack
        '
        Me.BtnBack.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnBack.Appearance.Options.UseFont = True
        Me.BtnBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnBack.ImageOptions.SvgImage = LoadSvg(resources, "BackSvg")
        Me.BtnBack.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnBack.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnBack.Name = "BtnBack"
        Me.BtnBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBack.Size = New System.Drawing.Size(140, 41)
        Me.BtnBack.TabIndex = 0
        Me.BtnBack.Text = "السابق"
        Me.BtnBack.ToolTip = "الخطوة السابقة"
        '
        'BtnNext
        '
        Me.BtnNext.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNext.Appearance.Options.UseFont = True
        Me.BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnNext.ImageOptions.SvgImage = LoadSvg(resources, "NextSvg")
        Me.BtnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNext.Size = New System.Drawing.Size(140, 41)
        Me.BtnNext.TabIndex = 1
        Me.BtnNext.Text = "التالي"
        Me.BtnNext.ToolTip = "الخطوة التالية"
        '
        'BtnExecute
        '
        Me.BtnExecute.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnExecute.Appearance.Options.UseFont = True
        Me.BtnExecute.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnExecute.ImageOptions.SvgImage = LoadSvg(resources, "ExecuteSvg")
        Me.BtnExecute.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnExecute.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExecute.Size = New System.Drawing.Size(140, 41)
        Me.BtnExecute.TabIndex = 2
        Me.BtnExecute.Text = "تنفيذ التهيئة"
        Me.BtnExecute.ToolTip = "ينفذ كل ما في الملخص دفعة واحدة؛ أي خطأ يلغي الكل"
        '
        'BtnClose
        '
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnClose.ImageOptions.SvgImage = LoadSvg(resources, "CloseSvg")
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Size = New System.Drawing.Size(140, 41)
        Me.BtnClose.TabIndex = 3
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق النافذة (Esc)"
        '
        'StatusLine
        '
        Me.StatusLine.Appearance.Options.UseTextOptions = True
        Me.StatusLine.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.StatusLine.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLine.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.StatusLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLine.Location = New System.Drawing.Point(0, 599)
        Me.StatusLine.Name = "StatusLine"
        Me.StatusLine.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLine.Size = New System.Drawing.Size(1060, 32)
        Me.StatusLine.TabIndex = 3
        '
        'FrmOrderWorkflowSetupWizard
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(1060, 680)
        Me.Controls.Add(Me.Steps)
        Me.Controls.Add(Me.StatusLine)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.LblDescription)
        Me.Controls.Add(Me.LblTitle)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(960, 620)
        Me.Name = "FrmOrderWorkflowSetupWizard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الإعدادات | تهيئة دورة الأوامر"
        CType(Me.Steps, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Steps.ResumeLayout(False)
        Me.PageScope.ResumeLayout(False)
        CType(Me.VarianceEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LimitEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AutoPermitCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PolicyRadio.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ScopeRadio.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeLayout.ResumeLayout(False)
        Me.ScopeLayout.PerformLayout()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeGroup.ResumeLayout(False)
        Me.ScopeHost.ResumeLayout(False)
        Me.PageBooks.ResumeLayout(False)
        CType(Me.GridBooks, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewBooks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PagePerms.ResumeLayout(False)
        CType(Me.GridGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoleItems, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupPermissions.ResumeLayout(False)
        CType(Me.SummaryMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSummary.ResumeLayout(False)
        Me.PermsLayout.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Steps As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PageScope As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ScopeHost As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ScopeLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelScope As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ScopeRadio As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelPolicy As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PolicyRadio As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelTolerance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VarianceEdit As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LabelLimit As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LimitEdit As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents AutoPermitCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ScopeNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PageBooks As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridBooks As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewBooks As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colBookInclude As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookSide As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookPrefix As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBookPurchases As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PagePerms As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PermsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupPermissions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridGroups As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewGroups As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colGroupInclude As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGroupName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGroupRole As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RoleItems As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents colGroupState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupSummary As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SummaryMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnBack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExecute As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLine As DevExpress.XtraEditors.LabelControl
End Class
