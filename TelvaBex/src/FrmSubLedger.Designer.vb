<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSubLedger
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents ChGroupByParty As DevExpress.XtraEditors.CheckEdit

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents LedgerPartyColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents AgingPartyColumn As DevExpress.XtraGrid.Columns.GridColumn

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSubLedger))
        Me.ChGroupByParty = New DevExpress.XtraEditors.CheckEdit()
        Me.ChGroupByParty.Name = "ChGroupByParty"
        Me.ChGroupByParty.Properties.Caption = "حسب الأستاذ المساعد"
        Me.ChGroupByParty.Properties.AutoHeight = False
        Me.ChGroupByParty.Visible = False
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ControlEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.TypeEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.LedgerPartyColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AgingPartyColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LedgerPartyColumn.FieldName = "PartyName"
        Me.LedgerPartyColumn.Caption = "بطاقة الأستاذ المساعد"
        Me.AgingPartyColumn.FieldName = "PartyName"
        Me.AgingPartyColumn.Caption = "بطاقة الأستاذ المساعد"
        Me.LedgerPage = New DevExpress.XtraTab.XtraTabPage()
        Me.CheckPage = New DevExpress.XtraTab.XtraTabPage()
        Me.AgingPage = New DevExpress.XtraTab.XtraTabPage()
        Me.AgingOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.AgingBasisEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AgingHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AgingGrid = New DevExpress.XtraGrid.GridControl()
        Me.AgingView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LedgerGrid = New DevExpress.XtraGrid.GridControl()
        Me.LedgerView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SummaryGroup = New DevExpress.XtraEditors.GroupControl()
        Me.SummaryGrid = New DevExpress.XtraGrid.GridControl()
        Me.SummaryView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ChecksGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ChecksGrid = New DevExpress.XtraGrid.GridControl()
        Me.ChecksView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnShow = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnStatement = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Dim ScopeTable As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScopeGroup.SuspendLayout()
        CType(Me.ControlEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TypeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.LedgerPage.SuspendLayout()
        Me.CheckPage.SuspendLayout()
        Me.AgingPage.SuspendLayout()
        Me.AgingOptions.SuspendLayout()
        CType(Me.AgingBasisEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AgingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AgingView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LedgerGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LedgerView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SummaryGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SummaryGroup.SuspendLayout()
        CType(Me.SummaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SummaryView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChecksGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChecksGroup.SuspendLayout()
        CType(Me.ChecksGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChecksView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "دفتر الأستاذ المساعد"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "أرصدة الحسابات التحليلية تحت كل حساب إجمالي وحركتها وأعمار ديونها، مع مطابقة رصيد الحساب الإجمالي بمجموع حساباته التحليلية. الحقول الفارغة تعني الكل."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        '
        'ScopeGroup
        '
        ConfigureGroup(Me.ScopeGroup, "ScopeGroup", "نطاق التقرير")
        Me.ScopeGroup.Dock = DockStyle.Top
        Me.ScopeGroup.Height = 92
        '
        'ScopeTable
        '
        ScopeTable.Name = "ScopeTable"
        ScopeTable.Dock = DockStyle.Fill
        ScopeTable.Padding = New Padding(4, 2, 4, 0)
        ScopeTable.ColumnCount = 5
        ScopeTable.RowCount = 2
        For Each columnWidth As Single In New Single() {30, 16, 16, 16, 22}
            ScopeTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, columnWidth))
        Next
        ScopeTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 24))
        ScopeTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 34))
        '
        'ControlEditor
        '
        Me.ControlEditor.Name = "ControlEditor"
        Me.ControlEditor.Properties.NullText = "كل الحسابات الإجمالية"
        Me.ControlEditor.Properties.DisplayMember = "DisplayName"
        Me.ControlEditor.Properties.ValueMember = "TreeID"
        Me.ControlEditor.Properties.ShowHeader = False
        Me.ControlEditor.Properties.ShowFooter = False
        Me.ControlEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ControlEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("DisplayName", "الحساب الإجمالي"))
        Me.ControlEditor.Properties.Buttons.Clear()
        Me.ControlEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ControlEditor.ToolTip = "فارغ = كل الحسابات الإجمالية"
        '
        'TypeEditor
        '
        Me.TypeEditor.Name = "TypeEditor"
        Me.TypeEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TypeEditor.Properties.Buttons.Clear()
        Me.TypeEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.TypeEditor.Properties.Items.AddRange(New Object() {"الكل"})
        Me.TypeEditor.ToolTip = "تصفية الحسابات الإجمالية بنوع حساباتها التحليلية"
        '
        'FromDate
        '
        Me.FromDate.Name = "FromDate"
        Me.FromDate.ToolTip = "بداية الفترة؛ الرصيد قبلها يظهر افتتاحيًا"
        '
        'ToDate
        '
        Me.ToDate.Name = "ToDate"
        Me.ToDate.ToolTip = "نهاية الفترة"
        For Each dateEditor As DevExpress.XtraEditors.DateEdit In New DevExpress.XtraEditors.DateEdit() {Me.FromDate, Me.ToDate}
            dateEditor.Properties.Buttons.Clear()
            dateEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
            dateEditor.Properties.CalendarTimeProperties.Buttons.Clear()
            dateEditor.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
            dateEditor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
            dateEditor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            dateEditor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
            dateEditor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Next
        '
        'TreeCostName
        '
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.Properties.Buttons.Clear()
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeCostName.Properties.NullValuePrompt = "كل مراكز التكلفة"
        Me.TreeCostName.ToolTip = "اختيار مركز التكلفة ضمن صلاحيات المستخدم"
        '
        'TreeCostID
        '
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Visible = False
        Me.TreeCostID.Text = "0"
        For Each control As DevExpress.XtraEditors.BaseEdit In New DevExpress.XtraEditors.BaseEdit() {Me.ControlEditor, Me.TypeEditor, Me.FromDate, Me.ToDate, Me.TreeCostName}
            control.Dock = DockStyle.Fill
            control.Margin = New Padding(4, 0, 4, 0)
            control.Properties.AutoHeight = False
            control.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            control.Properties.Appearance.Options.UseTextOptions = True
        Next
        Dim captions = New String() {"الحساب الإجمالي :", "نوع الحسابات :", "من تاريخ :", "إلى تاريخ :", "مركز التكلفة :"}
        Dim editors = New System.Windows.Forms.Control() {Me.ControlEditor, Me.TypeEditor, Me.FromDate, Me.ToDate, Me.TreeCostName}
        For i = 0 To captions.Length - 1
            Dim caption As New DevExpress.XtraEditors.LabelControl()
            With caption
                .Name = "ScopeCaption" & CStr(i)
                .Text = captions(i)
                .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
                .Dock = DockStyle.Fill
                .Margin = New Padding(4, 0, 4, 0)
                .Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                .Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                .Appearance.Options.UseTextOptions = True
            End With
            ScopeTable.Controls.Add(caption, i, 0)
            ScopeTable.Controls.Add(editors(i), i, 1)
        Next
        Me.ScopeGroup.Controls.Add(ScopeTable)
        Me.ScopeGroup.Controls.Add(Me.TreeCostID)
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = DockStyle.Fill
        Me.Tabs.Margin = New Padding(0, 4, 0, 0)
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.LedgerPage, Me.AgingPage, Me.CheckPage})
        '
        'LedgerPage
        '
        Me.LedgerPage.Name = "LedgerPage"
        Me.LedgerPage.Text = "الحسابات التحليلية"
        Me.LedgerPage.ImageOptions.SvgImage = LoadSvg(resources, "PartiesSvg")
        Me.LedgerPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'CheckPage
        '
        Me.CheckPage.Name = "CheckPage"
        Me.CheckPage.Text = "المطابقة"
        Me.CheckPage.ImageOptions.SvgImage = LoadSvg(resources, "CheckSvg")
        Me.CheckPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'AgingPage
        '
        Me.AgingPage.Name = "AgingPage"
        Me.AgingPage.Text = "أعمار الديون"
        Me.AgingPage.ImageOptions.SvgImage = LoadSvg(resources, "AgingSvg")
        Me.AgingPage.ImageOptions.SvgImageSize = New Size(18, 18)
        '
        'AgingOptions
        '
        Me.AgingOptions.Name = "AgingOptions"
        Me.AgingOptions.Dock = DockStyle.Top
        Me.AgingOptions.Height = 46
        Me.AgingOptions.Padding = New Padding(6, 4, 6, 2)
        Me.AgingOptions.ColumnCount = 3
        Me.AgingOptions.RowCount = 2
        Me.AgingOptions.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100))
        Me.AgingOptions.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190))
        Me.AgingOptions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Me.AgingOptions.RowStyles.Add(New RowStyle(SizeType.Absolute, 36))
        Me.AgingOptions.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Dim agingBasisLabel As New DevExpress.XtraEditors.LabelControl() With {.Name = "AgingBasisLabel", .Text = "أساس العمر :", .Anchor = AnchorStyles.Right}
        '
        'AgingBasisEditor
        '
        Me.AgingBasisEditor.Name = "AgingBasisEditor"
        Me.AgingBasisEditor.Dock = DockStyle.Fill
        Me.AgingBasisEditor.Margin = New Padding(4, 4, 4, 4)
        Me.AgingBasisEditor.Properties.AutoHeight = False
        Me.AgingBasisEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AgingBasisEditor.Properties.Buttons.Clear()
        Me.AgingBasisEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.AgingBasisEditor.Properties.Items.AddRange(New Object() {"تاريخ المستند", "تاريخ الاستحقاق"})
        Me.AgingBasisEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AgingBasisEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.AgingBasisEditor.ToolTip = "تاريخ الاستحقاق من الفاتورة، أو تاريخها مضافًا إليه أيام الاستحقاق في مجموعة العميل"
        '
        'AgingHintLabel
        '
        Me.AgingHintLabel.Name = "AgingHintLabel"
        Me.AgingHintLabel.Dock = DockStyle.Fill
        Me.AgingHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.AgingHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AgingHintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.AgingHintLabel.Appearance.Options.UseTextOptions = True
        Me.AgingHintLabel.Text = "الدفعات والمرتجعات تُطبَّق على أقدم الديون أولًا، فمجموع الفترات ناقص الدفعات المقدمة = الرصيد حتى «إلى تاريخ». رصيد الموردين والدائنين يظهر موجبًا بما لهم."
        Me.AgingOptions.Controls.Add(agingBasisLabel, 0, 0)
        Me.AgingOptions.Controls.Add(Me.AgingBasisEditor, 1, 0)
        Me.AgingOptions.Controls.Add(Me.AgingHintLabel, 2, 0)
        '
        'AgingGrid
        '
        Me.AgingGrid.Name = "AgingGrid"
        Me.AgingGrid.Dock = DockStyle.Fill
        Me.AgingGrid.MainView = Me.AgingView
        Me.AgingGrid.ViewCollection.Add(Me.AgingView)
        '
        'AgingView
        '
        Me.AgingView.Name = "AgingView"
        Me.AgingView.GridControl = Me.AgingGrid
        ConfigureReadOnlyView(Me.AgingView)
        Me.AgingView.OptionsView.ColumnAutoWidth = False
        Me.AgingView.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.AgingView.OptionsView.ShowFooter = True
        Me.AgingView.OptionsView.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.VisibleAlways
        Me.AgingView.OptionsBehavior.AutoExpandAllGroups = True
        Me.AgingView.OptionsFind.AlwaysVisible = True
        Me.AgingView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.AgingView.OptionsFind.FindNullPrompt = "ابحث بالاسم أو الرقم أو الهاتف..."
        Me.AgingView.OptionsFind.ShowFindButton = False
        Me.AgingView.OptionsFind.FindFilterColumns = "TreeNum;TreeName;MobileNo"
        AddColumn(Me.AgingView, "colAgingControl", "ControlName", "الحساب الإجمالي", 200, 150, False)
        AddColumn(Me.AgingView, "colAgingTreeID", "TreeID", "", 0, 0, False)
        AddColumn(Me.AgingView, "colAgingTreeNum", "TreeNum", "الرقم", 90, 80, True)
        AddColumn(Me.AgingView, "colAgingTreeName", "TreeName", "الحساب التحليلي", 200, 170, True)
        AddAmountColumn(Me.AgingView, "colAgingBalance", "Balance", "الرصيد")
        AddAmountColumn(Me.AgingView, "colAgingNotDue", "NotDue", "لم يستحق")
        AddAmountColumn(Me.AgingView, "colAgingD30", "D30", "حتى 30 يومًا")
        AddAmountColumn(Me.AgingView, "colAgingD60", "D60", "31 - 60")
        AddAmountColumn(Me.AgingView, "colAgingD90", "D90", "61 - 90")
        AddAmountColumn(Me.AgingView, "colAgingD180", "D180", "91 - 180")
        AddAmountColumn(Me.AgingView, "colAgingOver180", "Over180", "أكثر من 180")
        AddAmountColumn(Me.AgingView, "colAgingAdvance", "Advance", "دفعات مقدمة")
        AddColumn(Me.AgingView, "colAgingOldest", "OldestOpenDate", "أقدم دين مفتوح", 100, 95, True)
        AddAmountColumn(Me.AgingView, "colAgingLimit", "CreditLimit", "الحد الائتماني")
        AddAmountColumn(Me.AgingView, "colAgingOverLimit", "OverLimit", "تجاوز الحد")
        AddColumn(Me.AgingView, "colAgingMobile", "MobileNo", "الهاتف", 110, 100, True)
        For Each amountFieldName As String In New String() {"Balance", "NotDue", "D30", "D60", "D90", "D180", "Over180", "Advance", "CreditLimit", "OverLimit"}
            Me.AgingView.Columns.ColumnByFieldName(amountFieldName).MinWidth = 84
            Me.AgingView.Columns.ColumnByFieldName(amountFieldName).Width = 100
        Next
        Me.AgingView.Columns.ColumnByFieldName("OldestOpenDate").DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.AgingView.Columns.ColumnByFieldName("OldestOpenDate").DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.AgingView.Columns.ColumnByFieldName("TreeName").Summary.Add(DevExpress.Data.SummaryItemType.Count, "TreeName", "العدد: {0:n0}")
        Me.AgingView.Columns.ColumnByFieldName("ControlName").GroupIndex = 0
        CenterGrid(Me.AgingView)
        Me.AgingPage.Controls.Add(Me.AgingGrid)
        Me.AgingPage.Controls.Add(Me.AgingOptions)
        '
        'LedgerGrid
        '
        Me.LedgerGrid.Name = "LedgerGrid"
        Me.LedgerGrid.Dock = DockStyle.Fill
        Me.LedgerGrid.MainView = Me.LedgerView
        Me.LedgerGrid.ViewCollection.Add(Me.LedgerView)
        '
        'LedgerView
        '
        Me.LedgerView.Name = "LedgerView"
        Me.LedgerView.GridControl = Me.LedgerGrid
        ConfigureReadOnlyView(Me.LedgerView)
        Me.LedgerView.OptionsView.ShowFooter = True
        Me.LedgerView.OptionsView.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.VisibleAlways
        Me.LedgerView.OptionsFind.AlwaysVisible = True
        Me.LedgerView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.LedgerView.OptionsFind.FindNullPrompt = "ابحث بالاسم أو الرقم أو الهاتف..."
        Me.LedgerView.OptionsFind.ShowFindButton = False
        Me.LedgerView.OptionsFind.FindFilterColumns = "TreeNum;TreeName;MobileNo"
        AddColumn(Me.LedgerView, "colLedgerControl", "ControlName", "الحساب الإجمالي", 200, 150, False)
        AddColumn(Me.LedgerView, "colLedgerTreeID", "TreeID", "", 0, 0, False)
        AddColumn(Me.LedgerView, "colLedgerTreeNum", "TreeNum", "الرقم", 100, 90, True)
        AddColumn(Me.LedgerView, "colLedgerTreeName", "TreeName", "الحساب التحليلي", 220, 160, True)
        AddColumn(Me.LedgerView, "colLedgerMobile", "MobileNo", "الهاتف", 110, 95, True)
        AddAmountColumn(Me.LedgerView, "colLedgerMa1", "ma1", "افتتاحي مدين")
        AddAmountColumn(Me.LedgerView, "colLedgerDa1", "da1", "افتتاحي دائن")
        AddAmountColumn(Me.LedgerView, "colLedgerMa", "ma", "حركة مدين")
        AddAmountColumn(Me.LedgerView, "colLedgerDa", "da", "حركة دائن")
        AddAmountColumn(Me.LedgerView, "colLedgerMa2", "ma2", "ختامي مدين")
        AddAmountColumn(Me.LedgerView, "colLedgerDa2", "da2", "ختامي دائن")
        Me.LedgerView.Columns.ColumnByFieldName("TreeName").Summary.Add(DevExpress.Data.SummaryItemType.Count, "TreeName", "العدد: {0:n0}")
        Me.LedgerView.Columns.ColumnByFieldName("ControlName").GroupIndex = 0
        Me.LedgerView.OptionsBehavior.AutoExpandAllGroups = True
        CenterGrid(Me.LedgerView)
        Me.LedgerPage.Controls.Add(Me.LedgerGrid)
        '
        'SummaryGroup
        '
        ConfigureGroup(Me.SummaryGroup, "SummaryGroup", "مطابقة الحساب الإجمالي بمجموع حساباته التحليلية")
        Me.SummaryGroup.Dock = DockStyle.Top
        Me.SummaryGroup.Height = 170
        '
        'SummaryGrid
        '
        Me.SummaryGrid.Name = "SummaryGrid"
        Me.SummaryGrid.Dock = DockStyle.Fill
        Me.SummaryGrid.MainView = Me.SummaryView
        Me.SummaryGrid.ViewCollection.Add(Me.SummaryView)
        '
        'SummaryView
        '
        Me.SummaryView.Name = "SummaryView"
        Me.SummaryView.GridControl = Me.SummaryGrid
        ConfigureReadOnlyView(Me.SummaryView)
        AddColumn(Me.SummaryView, "colSumControl", "ControlName", "الحساب الإجمالي", 220, 160, True)
        AddColumn(Me.SummaryView, "colSumType", "PartyType", "النوع", 100, 90, True)
        AddColumn(Me.SummaryView, "colSumCount", "PartyCount", "عدد الحسابات", 80, 70, True)
        AddAmountColumn(Me.SummaryView, "colSumControlBalance", "ControlBalance", "رصيد الإجمالي")
        AddAmountColumn(Me.SummaryView, "colSumPartiesBalance", "PartiesBalance", "مجموع التحليلية")
        AddAmountColumn(Me.SummaryView, "colSumDifference", "Difference", "الفرق")
        AddColumn(Me.SummaryView, "colSumStatus", "Status", "النتيجة", 100, 90, True)
        CenterGrid(Me.SummaryView)
        Me.SummaryGroup.Controls.Add(Me.SummaryGrid)
        '
        'ChecksGroup
        '
        ConfigureGroup(Me.ChecksGroup, "ChecksGroup", "ما يستحق المراجعة")
        Me.ChecksGroup.Dock = DockStyle.Fill
        '
        'ChecksGrid
        '
        Me.ChecksGrid.Name = "ChecksGrid"
        Me.ChecksGrid.Dock = DockStyle.Fill
        Me.ChecksGrid.MainView = Me.ChecksView
        Me.ChecksGrid.ViewCollection.Add(Me.ChecksView)
        '
        'ChecksView
        '
        Me.ChecksView.Name = "ChecksView"
        Me.ChecksView.GridControl = Me.ChecksGrid
        ConfigureReadOnlyView(Me.ChecksView)
        Me.ChecksView.OptionsView.RowAutoHeight = True
        AddColumn(Me.ChecksView, "colCheckName", "CheckName", "البند", 200, 160, True)
        AddColumn(Me.ChecksView, "colCheckControl", "ControlName", "الحساب الإجمالي", 170, 130, True)
        AddColumn(Me.ChecksView, "colCheckTreeID", "TreeID", "", 0, 0, False)
        AddColumn(Me.ChecksView, "colCheckTreeNum", "TreeNum", "الرقم", 90, 80, True)
        AddColumn(Me.ChecksView, "colCheckTreeName", "TreeName", "الحساب", 200, 150, True)
        AddColumn(Me.ChecksView, "colCheckLines", "Lines", "العدد", 70, 70, True)
        AddAmountColumn(Me.ChecksView, "colCheckAmount", "Amount", "المبلغ")
        AddColumn(Me.ChecksView, "colCheckNote", "Note", "ملاحظة", 260, 180, True)
        Me.ChecksView.Columns.ColumnByFieldName("Note").AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        CenterGrid(Me.ChecksView)
        Me.ChecksGroup.Controls.Add(Me.ChecksGrid)
        Me.CheckPage.Controls.Add(Me.ChecksGroup)
        Me.CheckPage.Controls.Add(Me.SummaryGroup)
        Me.Body.Controls.Add(Me.Tabs)
        Me.Body.Controls.Add(Me.ScopeGroup)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New Padding(4)
        Me.Commands.FlowDirection = FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        ConfigureCommand(Me.BtnShow, "BtnShow", "عرض", "تحميل الحسابات التحليلية والمطابقة للنطاق المحدد (F11)", "FindSvg", resources, 90)
        ConfigureCommand(Me.BtnStatement, "BtnStatement", "كشف حساب", "كشف الحساب المختار", "StatementSvg", resources, 110)
        ConfigureCommand(Me.BtnPrint, "BtnPrint", "طباعة", "معاينة وطباعة التبويب الحالي", "PrintSvg", resources, 90)
        ConfigureCommand(Me.BtnExcel, "BtnExcel", "تصدير Excel", "تصدير شبكة التبويب الحالي إلى Excel", "ExcelSvg", resources, 120)
        ConfigureCommand(Me.BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة", "CloseSvg", resources, 90)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnShow, Me.BtnStatement, Me.BtnPrint, Me.BtnExcel, Me.BtnClose})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "حدد الفترة ثم اضغط «عرض»."
        '
        'FrmSubLedger
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 700)
        Me.MinimumSize = New System.Drawing.Size(980, 560)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmSubLedger"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "الحسابات"
        Me.Text = "الحسابات | دفتر الأستاذ المساعد"
        CType(Me.ChecksView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChecksGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChecksGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ChecksGroup.ResumeLayout(False)
        CType(Me.SummaryView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SummaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SummaryGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SummaryGroup.ResumeLayout(False)
        CType(Me.LedgerView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LedgerGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AgingView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AgingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AgingBasisEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AgingOptions.ResumeLayout(False)
        Me.AgingPage.ResumeLayout(False)
        Me.CheckPage.ResumeLayout(False)
        Me.LedgerPage.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tabs.ResumeLayout(False)
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TypeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ControlEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.LedgerView.Columns.Add(Me.LedgerPartyColumn)
        SilaGridAlignment.CenterColumn(Me.LedgerPartyColumn)
        Me.AgingView.Columns.Add(Me.AgingPartyColumn)
        SilaGridAlignment.CenterColumn(Me.AgingPartyColumn)
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutControlEditor = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTypeEditor = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChGroupByParty = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutControlEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTypeEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChGroupByParty, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.Size = New System.Drawing.Size(840, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'FromDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 0
        Me.FromDate.TabStop = True
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.FromDate.Visible = True
        Me.FromDate.Properties.AutoHeight = True
        '
        'ToDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToDate.TabIndex = 1
        Me.ToDate.TabStop = True
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ToDate.Visible = True
        Me.ToDate.Properties.AutoHeight = True
        '
        'ControlEditor
        '
        Me.ReportFilterLayout.Controls.Add(Me.ControlEditor)
        Me.ControlEditor.Dock = System.Windows.Forms.DockStyle.None
        Me.ControlEditor.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ControlEditor.TabIndex = 2
        Me.ControlEditor.TabStop = True
        Me.ReportLayoutControlEditor.Name = "ReportLayoutControlEditor"
        Me.ReportLayoutControlEditor.Control = Me.ControlEditor
        Me.ReportLayoutControlEditor.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutControlEditor.Text = "الحساب الإجمالي :"
        Me.ReportLayoutControlEditor.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutControlEditor.TextToControlDistance = 6
        Me.ReportLayoutControlEditor.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutControlEditor.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutControlEditor.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutControlEditor.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutControlEditor.TextSize = New System.Drawing.Size(101, 18)
        Me.ControlEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.ControlEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ControlEditor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutControlEditor.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutControlEditor.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutControlEditor.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ControlEditor.Visible = True
        Me.ControlEditor.Properties.AutoHeight = True
        '
        'BtnReportFilters
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutControlEditor, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        '
        'ReportAdvancedSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 4
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "نطاق التقرير"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'TypeEditor
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TypeEditor)
        Me.TypeEditor.Dock = System.Windows.Forms.DockStyle.None
        Me.TypeEditor.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TypeEditor.TabIndex = 0
        Me.TypeEditor.TabStop = True
        Me.ReportLayoutTypeEditor.Name = "ReportLayoutTypeEditor"
        Me.ReportLayoutTypeEditor.Control = Me.TypeEditor
        Me.ReportLayoutTypeEditor.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTypeEditor.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTypeEditor.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTypeEditor.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTypeEditor.Text = "نوع الحسابات :"
        Me.ReportLayoutTypeEditor.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTypeEditor.TextToControlDistance = 6
        Me.ReportLayoutTypeEditor.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTypeEditor.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTypeEditor.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTypeEditor.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutTypeEditor.TextSize = New System.Drawing.Size(88, 18)
        Me.TypeEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.TypeEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TypeEditor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTypeEditor.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTypeEditor.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTypeEditor.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TypeEditor.Visible = True
        Me.TypeEditor.Properties.AutoHeight = True
        '
        'TreeCostName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeCostName.TabIndex = 1
        Me.TreeCostName.TabStop = True
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
        Me.ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeCostName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeCostName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        Me.ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutTreeCostName.TextToControlDistance = 6
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        Me.ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeCostName.Visible = True
        Me.TreeCostName.Properties.AutoHeight = True
        '
        'ChGroupByParty
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ChGroupByParty)
        Me.ChGroupByParty.Dock = System.Windows.Forms.DockStyle.None
        Me.ChGroupByParty.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ChGroupByParty.TabIndex = 2
        Me.ChGroupByParty.TabStop = True
        Me.ReportLayoutChGroupByParty.Name = "ReportLayoutChGroupByParty"
        Me.ReportLayoutChGroupByParty.Control = Me.ChGroupByParty
        Me.ReportLayoutChGroupByParty.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChGroupByParty.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChGroupByParty.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChGroupByParty.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChGroupByParty.Text = "حسب الأستاذ المساعد :"
        Me.ReportLayoutChGroupByParty.TextLocation = DevExpress.Utils.Locations.Top
        Me.ReportLayoutChGroupByParty.TextVisible = False
        Me.ChGroupByParty.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChGroupByParty.Properties.Caption = "حسب الأستاذ المساعد"
        Me.ChGroupByParty.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChGroupByParty.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ChGroupByParty.Properties.AutoWidth = False
        Me.ReportLayoutChGroupByParty.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChGroupByParty.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutChGroupByParty.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutChGroupByParty.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ChGroupByParty.ToolTip = "حسب الأستاذ المساعد"
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTypeEditor, Me.ReportLayoutTreeCostName, Me.ReportLayoutChGroupByParty})
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportDrawerSpace})
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(360, 337)
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.ReportResultsHost.Controls.Add(Me.Tabs)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        Me.Body.Visible = False
        Me.Body.Dock = System.Windows.Forms.DockStyle.None
        Me.Body.Size = New System.Drawing.Size(1, 1)
        Me.HeaderLabel.Visible = False
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.None
        Me.HeaderLabel.Size = New System.Drawing.Size(1, 1)
        Me.DescriptionLabel.Visible = False
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.None
        Me.DescriptionLabel.Size = New System.Drawing.Size(1, 1)
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.Commands.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.ClientSize = New System.Drawing.Size(840, 540)
        CType(Me.ReportLayoutChGroupByParty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTypeEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutControlEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportDrawerViewport.ResumeLayout(False)
        Me.ReportDrawerHeader.ResumeLayout(False)
        Me.ReportFilterDrawer.ResumeLayout(False)
        Me.ReportResultsHost.ResumeLayout(False)
        Me.ReportDrawerLayout.ResumeLayout(False)
        Me.ReportDrawerLayout.PerformLayout()
        Me.ReportFilterLayout.ResumeLayout(False)
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ControlEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents TypeEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents LedgerPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CheckPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AgingPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AgingOptions As TableLayoutPanel
    Friend WithEvents AgingBasisEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents AgingHintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AgingGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents AgingView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LedgerGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents LedgerView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SummaryGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SummaryGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents SummaryView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ChecksGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ChecksGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ChecksView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnShow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnStatement As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutControlEditor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTypeEditor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChGroupByParty As DevExpress.XtraLayout.LayoutControlItem
End Class
