<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmProject
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As TableLayoutPanel
    Friend WithEvents ProjectNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CustomerNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustomerName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CustomerTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectStateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectState As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeCostNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DefaultTreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectTypeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DateStartLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateStart As DevExpress.XtraEditors.DateEdit
    Friend WithEvents DateFinishLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateFinish As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ContractValueLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ContractValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EstimatedCostLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EstimatedCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectDetailsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectDetails As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HideProject As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BranchNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BudgetAlertModeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BudgetAlertMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PlannedTotalLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PlannedTotal As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RegisterTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents RegisterProjectsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RegisterItemsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ItemsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ItemsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ItemsPlannedEditor As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ItemsHideEditor As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnVariance As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    <Global.System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmProject))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.ProjectNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectNo = New DevExpress.XtraEditors.TextEdit()
        Me.CustomerNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CustomerTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectStateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectState = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DefaultTreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectTypeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DateStartLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateStart = New DevExpress.XtraEditors.DateEdit()
        Me.DateFinishLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateFinish = New DevExpress.XtraEditors.DateEdit()
        Me.ContractValueLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ContractValue = New DevExpress.XtraEditors.TextEdit()
        Me.EstimatedCostLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EstimatedCost = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectDetailsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectDetails = New DevExpress.XtraEditors.TextEdit()
        Me.HideProject = New DevExpress.XtraEditors.CheckEdit()
        Me.BranchNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.BudgetAlertModeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BudgetAlertMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PlannedTotalLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PlannedTotal = New DevExpress.XtraEditors.TextEdit()
        Me.RegisterTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.RegisterProjectsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.RegisterItemsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ItemsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ItemsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ItemsPlannedEditor = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.ItemsHideEditor = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnVariance = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        CType(Me.Grid, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.RegisterTabs, ComponentModel.ISupportInitialize).BeginInit()
        Me.RegisterTabs.SuspendLayout()
        Me.RegisterProjectsPage.SuspendLayout()
        Me.RegisterItemsPage.SuspendLayout()
        CType(Me.ItemsGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemsView, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemsPlannedEditor, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemsHideEditor, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandPanel, ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "المشاريع"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "المشروع عمل له بداية ونهاية، كعقد توريد أو تنفيذ، ومستقل عن مراكز التكلفة؛ تُجمع عليه إيرادات المستندات وتكاليفها."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = DockStyle.Fill
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.Add(Me.View)
        '
        'View
        '
        Me.View.Name = "View"
        Me.View.GridControl = Me.Grid
        Me.View.OptionsBehavior.Editable = False
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.OptionsFind.AlwaysVisible = True
        Me.View.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.View.OptionsFind.FindNullPrompt = "ابحث بكود المشروع أو اسمه أو العميل أو مركز التكلفة..."
        Me.View.OptionsFind.ShowClearButton = True
        Me.View.OptionsFind.ShowFindButton = False
        Me.View.OptionsFind.ShowSearchNavButtons = True
        Me.View.OptionsFind.FindFilterColumns = "ProjectNo;ProjectName;CustomerName;TreeCostName"
        Me.View.RowHeight = 28
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colProjectID", .FieldName = "ProjectID", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colProjectNo", .FieldName = "ProjectNo", .Caption = "الكود", .Visible = True, .VisibleIndex = 0, .Width = 90, .MinWidth = 70})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colProjectName", .FieldName = "ProjectName", .Caption = "المشروع", .Visible = True, .VisibleIndex = 1, .Width = 240, .MinWidth = 160})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colCustomerName", .FieldName = "CustomerName", .Caption = "العميل", .Visible = True, .VisibleIndex = 2, .Width = 180, .MinWidth = 120})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colProjectStateName", .FieldName = "ProjectStateName", .Caption = "الحالة", .Visible = True, .VisibleIndex = 3, .Width = 90, .MinWidth = 80})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colProjectTypeName", .FieldName = "ProjectTypeName", .Caption = "النوع", .Visible = True, .VisibleIndex = 4, .Width = 100, .MinWidth = 80})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colDateStart", .FieldName = "DateStart", .Caption = "البداية", .Visible = True, .VisibleIndex = 5, .Width = 100, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colDateFinish", .FieldName = "DateFinish", .Caption = "النهاية", .Visible = True, .VisibleIndex = 6, .Width = 100, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colContractValue", .FieldName = "ContractValue", .Caption = "قيمة العقد", .Visible = True, .VisibleIndex = 7, .Width = 110, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeCostName", .FieldName = "TreeCostName", .Caption = "مركز التكلفة", .Visible = True, .VisibleIndex = 8, .Width = 150, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colHideProject", .FieldName = "HideProject", .Caption = "مخفي", .Visible = True, .VisibleIndex = 9, .Width = 70, .MinWidth = 60})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colBranchName", .FieldName = "BranchName", .Caption = "الفرع", .Visible = False, .Width = 120, .MinWidth = 90})
        For Each dateColumn As DevExpress.XtraGrid.Columns.GridColumn In New DevExpress.XtraGrid.Columns.GridColumn() {Me.View.Columns("DateStart"), Me.View.Columns("DateFinish")}
            dateColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            dateColumn.DisplayFormat.FormatString = "yyyy-MM-dd"
        Next dateColumn
        Me.View.Columns("ContractValue").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.View.Columns("ContractValue").DisplayFormat.FormatString = "#,##0.000"
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.View.Appearance.HeaderPanel, Me.View.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next appearance
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.View.Columns
            For Each columnAppearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                columnAppearance.Options.UseTextOptions = True
                columnAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                columnAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next columnAppearance
        Next column
        '
        'ItemsGrid
        '
        Me.ItemsGrid.Name = "ItemsGrid"
        Me.ItemsGrid.Dock = DockStyle.Fill
        Me.ItemsGrid.MainView = Me.ItemsView
        Me.ItemsGrid.ViewCollection.Add(Me.ItemsView)
        Me.ItemsGrid.RepositoryItems.Add(Me.ItemsPlannedEditor)
        Me.ItemsGrid.RepositoryItems.Add(Me.ItemsHideEditor)
        '
        'ItemsHideEditor
        '
        Me.ItemsHideEditor.Name = "ItemsHideEditor"
        Me.ItemsHideEditor.AllowGrayed = False
        Me.ItemsHideEditor.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'ItemsPlannedEditor
        '
        Me.ItemsPlannedEditor.Name = "ItemsPlannedEditor"
        Me.ItemsPlannedEditor.AutoHeight = False
        Me.ItemsPlannedEditor.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.NumericMaskManager))
        Me.ItemsPlannedEditor.MaskSettings.Set("mask", "n3")
        Me.ItemsPlannedEditor.Mask.UseMaskAsDisplayFormat = True
        Me.ItemsPlannedEditor.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemsPlannedEditor.Appearance.Options.UseTextOptions = True
        '
        'ItemsView
        '
        Me.ItemsView.Name = "ItemsView"
        Me.ItemsView.GridControl = Me.ItemsGrid
        Me.ItemsView.OptionsView.ShowGroupPanel = False
        Me.ItemsView.OptionsView.ShowIndicator = False
        Me.ItemsView.OptionsView.ColumnAutoWidth = True
        Me.ItemsView.OptionsView.ShowFooter = True
        Me.ItemsView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.ItemsView.NewItemRowText = "انقر هنا لإضافة بند جديد"
        Me.ItemsView.OptionsCustomization.AllowGroup = False
        Me.ItemsView.OptionsCustomization.AllowSort = False
        Me.ItemsView.OptionsNavigation.EnterMoveNextColumn = True
        Me.ItemsView.RowHeight = 28
        Me.ItemsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colItemID", .FieldName = "ProjectItemID", .Visible = False})
        Me.ItemsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colItemNo", .FieldName = "ItemNo", .Caption = "الكود", .Visible = True, .VisibleIndex = 0, .Width = 90, .MinWidth = 70})
        Me.ItemsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colItemName", .FieldName = "ItemName", .Caption = "البند", .Visible = True, .VisibleIndex = 1, .Width = 280, .MinWidth = 160})
        Me.ItemsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colItemPlannedCost", .FieldName = "PlannedCost", .Caption = "المخطط", .Visible = True, .VisibleIndex = 2, .Width = 140, .MinWidth = 110, .ColumnEdit = Me.ItemsPlannedEditor})
        Me.ItemsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colItemNote", .FieldName = "Note", .Caption = "ملاحظات", .Visible = True, .VisibleIndex = 3, .Width = 220, .MinWidth = 120})
        Me.ItemsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colItemHide", .FieldName = "HideItem", .Caption = "مخفي", .Visible = True, .VisibleIndex = 4, .Width = 70, .MinWidth = 60, .ColumnEdit = Me.ItemsHideEditor})
        Me.ItemsView.Columns("ItemNo").ToolTip = "يُولَّد تلقائيًا إن تُرك فارغًا"
        Me.ItemsView.Columns("PlannedCost").ToolTip = "التكلفة المخططة للبند؛ مجموع البنود يصير «التكلفة التقديرية» للمشروع"
        Me.ItemsView.Columns("HideItem").ToolTip = "البند المخفي لا يظهر عند اختيار البند في المستندات"
        Me.ItemsView.Columns("PlannedCost").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ItemsView.Columns("PlannedCost").DisplayFormat.FormatString = "#,##0.000"
        Me.ItemsView.Columns("ItemName").Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "ItemName", "{0:N0} بند"))
        Me.ItemsView.Columns("PlannedCost").Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "PlannedCost", "{0:#,##0.000}"))
        For Each itemAppearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.ItemsView.Appearance.HeaderPanel, Me.ItemsView.Appearance.Row, Me.ItemsView.Appearance.FooterPanel}
            itemAppearance.Options.UseTextOptions = True
            itemAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            itemAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next itemAppearance
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.ItemsView.Columns
            For Each columnAppearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                columnAppearance.Options.UseTextOptions = True
                columnAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                columnAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next columnAppearance
        Next column
        '
        'RegisterTabs
        '
        Me.RegisterTabs.Name = "RegisterTabs"
        Me.RegisterTabs.Dock = DockStyle.Fill
        Me.RegisterTabs.TabStop = False
        Me.RegisterTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.RegisterProjectsPage, Me.RegisterItemsPage})
        Me.RegisterTabs.SelectedTabPage = Me.RegisterProjectsPage
        ConfigurePage(Me.RegisterProjectsPage, "RegisterProjectsPage", "سجل المشاريع", resources)
        Me.RegisterProjectsPage.Controls.Add(Me.Grid)
        ConfigurePage(Me.RegisterItemsPage, "RegisterItemsPage", "بنود المشروع", resources)
        Me.RegisterItemsPage.Tooltip = "بنود المشروع المحدد وتكلفتها المخططة؛ احفظ المشروع أولًا"
        Me.RegisterItemsPage.PageEnabled = False
        Me.RegisterItemsPage.Controls.Add(Me.ItemsGrid)
        '
        'EditorsGroup
        '
        ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات المشروع")
        Me.EditorsGroup.Dock = DockStyle.Top
        Me.EditorsGroup.Height = 282
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = DockStyle.Fill
        Me.Editors.Padding = New Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 8
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 170.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 55.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 140.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 45.0!))
        For row As Integer = 0 To 5
            Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        Next row
        ' صف الفرع: يظهر إن فُعّلت الفروع
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 0.0!))
        ' صف تنبيه تجاوز البنود ومجموعها: يظهر مع بنود المشروع
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        '
        'ProjectNameLabel
        '
        ConfigureLabel(Me.ProjectNameLabel, "ProjectNameLabel", "اسم المشروع :")
        '
        'ProjectName
        '
        ConfigureEditor(Me.ProjectName, "ProjectName")
        Me.ProjectName.Properties.MaxLength = 200
        Me.ProjectName.Properties.NullValuePrompt = "مثل توريد أثاث مدرسة النور"
        '
        'ProjectNoLabel
        '
        ConfigureLabel(Me.ProjectNoLabel, "ProjectNoLabel", "الكود :")
        '
        'ProjectNo
        '
        ConfigureEditor(Me.ProjectNo, "ProjectNo")
        Me.ProjectNo.Properties.MaxLength = 50
        Me.ProjectNo.Properties.NullValuePrompt = "يُولَّد تلقائيًا إن تُرك فارغًا"
        '
        'CustomerNameLabel
        '
        ConfigureLabel(Me.CustomerNameLabel, "CustomerNameLabel", "العميل :")
        '
        'CustomerName
        '
        ConfigurePicker(Me.CustomerName, "CustomerName", "اختر حساب العميل من دليل الحسابات (اختياري)")
        '
        'CustomerTreeID
        '
        ConfigureHiddenId(Me.CustomerTreeID, "CustomerTreeID")
        '
        'ProjectStateLabel
        '
        ConfigureLabel(Me.ProjectStateLabel, "ProjectStateLabel", "الحالة :")
        '
        'ProjectState
        '
        ConfigureEditor(Me.ProjectState, "ProjectState")
        Me.ProjectState.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectState.Properties.Items.AddRange(New Object() {"مخطط", "جارٍ", "متوقف", "مكتمل", "ملغى"})
        Me.ProjectState.ToolTip = "المشروع الملغى لا يظهر عند اختيار مشروع في المستندات"
        '
        'TreeCostNameLabel
        '
        ConfigureLabel(Me.TreeCostNameLabel, "TreeCostNameLabel", "مركز التكلفة الافتراضي :")
        '
        'TreeCostName
        '
        ConfigurePicker(Me.TreeCostName, "TreeCostName", "يُقترح على المستند إن كان مركز التكلفة فيه فارغًا (اختياري)")
        '
        'DefaultTreeCostID
        '
        ConfigureHiddenId(Me.DefaultTreeCostID, "DefaultTreeCostID")
        '
        'ProjectTypeLabel
        '
        ConfigureLabel(Me.ProjectTypeLabel, "ProjectTypeLabel", "النوع :")
        '
        'ProjectType
        '
        ConfigureEditor(Me.ProjectType, "ProjectType")
        Me.ProjectType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectType.Properties.Items.AddRange(New Object() {"داخلي", "عقد عميل"})
        '
        'DateStartLabel
        '
        ConfigureLabel(Me.DateStartLabel, "DateStartLabel", "تاريخ البداية :")
        '
        'DateStart
        '
        ConfigureDate(Me.DateStart, "DateStart", "اختياري")
        '
        'DateFinishLabel
        '
        ConfigureLabel(Me.DateFinishLabel, "DateFinishLabel", "تاريخ النهاية :")
        '
        'DateFinish
        '
        ConfigureDate(Me.DateFinish, "DateFinish", "اختياري")
        '
        'ContractValueLabel
        '
        ConfigureLabel(Me.ContractValueLabel, "ContractValueLabel", "قيمة العقد :")
        '
        'ContractValue
        '
        ConfigureAmount(Me.ContractValue, "ContractValue")
        '
        'EstimatedCostLabel
        '
        ConfigureLabel(Me.EstimatedCostLabel, "EstimatedCostLabel", "التكلفة التقديرية :")
        '
        'EstimatedCost
        '
        ConfigureAmount(Me.EstimatedCost, "EstimatedCost")
        Me.EstimatedCost.ToolTip = "الموازنة التقديرية التي تُقارن بالتكلفة الفعلية في كشف المشروع"
        '
        'ProjectDetailsLabel
        '
        ConfigureLabel(Me.ProjectDetailsLabel, "ProjectDetailsLabel", "ملاحظات :")
        '
        'ProjectDetails
        '
        ConfigureEditor(Me.ProjectDetails, "ProjectDetails")
        Me.ProjectDetails.Properties.MaxLength = 1000
        '
        'HideProject
        '
        Me.HideProject.Name = "HideProject"
        Me.HideProject.Dock = DockStyle.Fill
        Me.HideProject.Margin = New Padding(4)
        Me.HideProject.Properties.Caption = "مخفي"
        Me.HideProject.ToolTip = "المشروع المخفي لا يظهر إلا لمن يملك صلاحية إظهار المشاريع المخفية"
        '
        'BranchNameLabel
        '
        ConfigureLabel(Me.BranchNameLabel, "BranchNameLabel", "الفرع :")
        Me.BranchNameLabel.Visible = False
        '
        'BranchName
        '
        ConfigurePicker(Me.BranchName, "BranchName", "فرع المشروع لفلترة قائمة المشاريع بفرع المستخدم؛ فارغ = مشترك بين الفروع (اختياري)")
        Me.BranchName.Properties.NullValuePrompt = "مشترك بين الفروع"
        Me.BranchName.Visible = False
        '
        'BranchID
        '
        ConfigureHiddenId(Me.BranchID, "BranchID")
        '
        'BudgetAlertModeLabel
        '
        ConfigureLabel(Me.BudgetAlertModeLabel, "BudgetAlertModeLabel", "تنبيه تجاوز البنود :")
        '
        'BudgetAlertMode
        '
        ConfigureEditor(Me.BudgetAlertMode, "BudgetAlertMode")
        Me.BudgetAlertMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BudgetAlertMode.Properties.Items.AddRange(New Object() {"حسب إعداد الشركة", "بلا تنبيه", "تنبيه مرة لكل حد", "منع التجاوز إلا بصلاحية"})
        Me.BudgetAlertMode.ToolTip = "تنبيه عند بلوغ صرف البند 25% و50% و75% من مخططه وعند تجاوزه؛ «حسب إعداد الشركة» يتبع إعدادات النظام ← الحسابات والأبعاد"
        '
        'PlannedTotalLabel
        '
        ConfigureLabel(Me.PlannedTotalLabel, "PlannedTotalLabel", "مجموع البنود :")
        '
        'PlannedTotal
        '
        ConfigureAmount(Me.PlannedTotal, "PlannedTotal")
        Me.PlannedTotal.Properties.ReadOnly = True
        Me.PlannedTotal.Properties.NullValuePrompt = "لا بنود بعد"
        Me.PlannedTotal.TabStop = False
        Me.PlannedTotal.ToolTip = "مجموع التكلفة المخططة لبنود المشروع؛ يصير هو «التكلفة التقديرية» عند وجود بنود"
        '
        'Editors controls layout
        '
        Me.Editors.Controls.Add(Me.ProjectNameLabel, 0, 0)
        Me.Editors.Controls.Add(Me.ProjectName, 1, 0)
        Me.Editors.Controls.Add(Me.ProjectNoLabel, 2, 0)
        Me.Editors.Controls.Add(Me.ProjectNo, 3, 0)
        Me.Editors.Controls.Add(Me.CustomerNameLabel, 0, 1)
        Me.Editors.Controls.Add(Me.CustomerName, 1, 1)
        Me.Editors.Controls.Add(Me.ProjectStateLabel, 2, 1)
        Me.Editors.Controls.Add(Me.ProjectState, 3, 1)
        Me.Editors.Controls.Add(Me.TreeCostNameLabel, 0, 2)
        Me.Editors.Controls.Add(Me.TreeCostName, 1, 2)
        Me.Editors.Controls.Add(Me.ProjectTypeLabel, 2, 2)
        Me.Editors.Controls.Add(Me.ProjectType, 3, 2)
        Me.Editors.Controls.Add(Me.DateStartLabel, 0, 3)
        Me.Editors.Controls.Add(Me.DateStart, 1, 3)
        Me.Editors.Controls.Add(Me.DateFinishLabel, 2, 3)
        Me.Editors.Controls.Add(Me.DateFinish, 3, 3)
        Me.Editors.Controls.Add(Me.ContractValueLabel, 0, 4)
        Me.Editors.Controls.Add(Me.ContractValue, 1, 4)
        Me.Editors.Controls.Add(Me.EstimatedCostLabel, 2, 4)
        Me.Editors.Controls.Add(Me.EstimatedCost, 3, 4)
        Me.Editors.Controls.Add(Me.ProjectDetailsLabel, 0, 5)
        Me.Editors.Controls.Add(Me.ProjectDetails, 1, 5)
        Me.Editors.Controls.Add(Me.HideProject, 3, 5)
        Me.Editors.Controls.Add(Me.BranchNameLabel, 0, 6)
        Me.Editors.Controls.Add(Me.BranchName, 1, 6)
        Me.Editors.Controls.Add(Me.BudgetAlertModeLabel, 0, 7)
        Me.Editors.Controls.Add(Me.BudgetAlertMode, 1, 7)
        Me.Editors.Controls.Add(Me.PlannedTotalLabel, 2, 7)
        Me.Editors.Controls.Add(Me.PlannedTotal, 3, 7)
        Me.EditorsGroup.Controls.Add(Me.Editors)
        Me.EditorsGroup.Controls.Add(Me.CustomerTreeID)
        Me.EditorsGroup.Controls.Add(Me.DefaultTreeCostID)
        Me.EditorsGroup.Controls.Add(Me.BranchID)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.RegisterTabs)
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New Size(0, 45)
        Me.CommandPanel.MaximumSize = New Size(0, 45)
        Me.CommandPanel.Size = New Size(1000, 45)
        '
        'commands
        '
        ConfigureIconCommand(Me.BtnVariance, "BtnVariance", "انحرافات البنود (F6): المخطط مقابل الفعلي لبنود المشروع المحدد", resources)
        ConfigureIconCommand(Me.BtnArsheef, "BtnArsheef", "الأرشيف الإلكتروني: أوراق المشروع وملفاته", resources)
        ConfigureIconCommand(Me.BtnPrint, "BtnPrint", "طباعة (F12): كشف المشروع المحدد، أو سجل المشاريع", resources)
        ConfigureIconCommand(Me.BtnNew, "BtnNew", "جديد (F1)", resources)
        ConfigureIconCommand(Me.BtnDelete, "BtnDelete", "حذف (F11)", resources)
        ConfigureIconCommand(Me.BtnSave, "BtnSave", "تخزين (F10)", resources)
        Me.BtnSave.TabStop = True
        Me.CommandPanel.Controls.Add(Me.BtnVariance)
        Me.CommandPanel.Controls.Add(Me.BtnArsheef)
        Me.CommandPanel.Controls.Add(Me.BtnPrint)
        Me.CommandPanel.Controls.Add(Me.BtnNew)
        Me.CommandPanel.Controls.Add(Me.BtnDelete)
        Me.CommandPanel.Controls.Add(Me.BtnSave)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordNumberControlName = "ProjectNo"
        Me.SaveStatus.RecordTitleControlName = "ProjectName"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر مشروعًا من السجل لتعديله، أو «جديد» لمشروع جديد. المشروع الذي عليه مستندات لا يُحذف؛ يُخفى."
        '
        'FrmProject
        '
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1000, 700)
        Me.MinimumSize = New Size(900, 640)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmProject"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "الحسابات | المشاريع"
        CType(Me.View, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).EndInit()
        Me.Editors.ResumeLayout(False)
        Me.EditorsGroup.ResumeLayout(False)
        CType(Me.ItemsPlannedEditor, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemsHideEditor, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemsView, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemsGrid, ComponentModel.ISupportInitialize).EndInit()
        Me.RegisterItemsPage.ResumeLayout(False)
        Me.RegisterProjectsPage.ResumeLayout(False)
        CType(Me.RegisterTabs, ComponentModel.ISupportInitialize).EndInit()
        Me.RegisterTabs.ResumeLayout(False)
        CType(Me.CommandPanel, ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ' تهيئة الصفحات والمجموعات بنسق موحّد وأيقونات من الموارد
    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(2)
        page.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ' تهيئة محرر مدخلات بسيط؛ يضبط الارتفاع والمحاذاة
    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit, name As String)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)

        Dim textEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEdit IsNot Nothing Then
            textEdit.Properties.AutoHeight = False
            textEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEdit.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    ' حقل اختيار من الدليل: نص غير قابل للكتابة مع زر مسح وزر اختيار
    Private Shared Sub ConfigurePicker(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String, hint As String)
        ConfigureEditor(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete),
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.ToolTip = hint
    End Sub

    ' حقل مخفي لمعرّف الطرف
    Private Shared Sub ConfigureHiddenId(editor As DevExpress.XtraEditors.TextEdit, name As String)
        editor.Name = name
        editor.Visible = False
        editor.TabStop = False
        editor.Properties.ReadOnly = True
    End Sub

    ' تهيئة حقل تاريخ اختياري؛ يفرغ القيمة الافتراضية لليوم ليبدأ فارغًا
    Private Shared Sub ConfigureDate(editor As DevExpress.XtraEditors.DateEdit, name As String, prompt As String)
        ConfigureEditor(editor, name)
        editor.EditValue = Nothing
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.NullValuePrompt = prompt
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    ' حقل مبلغ بثلاث مراتب عشرية؛ يُترك فارغًا عند عدم إدخال رقم
    Private Shared Sub ConfigureAmount(editor As DevExpress.XtraEditors.TextEdit, name As String)
        ConfigureEditor(editor, name)
        editor.Properties.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.NumericMaskManager))
        editor.Properties.MaskSettings.Set("mask", "n3")
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.NullValuePrompt = "اختياري"
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    End Sub

    Private Shared Sub ConfigureIconCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, hint As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = DockStyle.Right
        button.Size = New Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub

End Class
