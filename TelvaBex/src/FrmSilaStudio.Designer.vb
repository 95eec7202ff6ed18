Partial Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSilaStudio))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.MainSplit = New DevExpress.XtraEditors.SplitContainerControl()
        Me.ConversationGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ConversationGrid = New DevExpress.XtraGrid.GridControl()
        Me.ConversationView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ConversationTextColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ConversationMemoEdit = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.StepIcons = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.StepsList = New DevExpress.XtraEditors.ImageListBoxControl()
        Me.ChoicesPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ChoiceButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.ChoiceButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.ChoiceButton3 = New DevExpress.XtraEditors.SimpleButton()
        Me.ChoiceButton4 = New DevExpress.XtraEditors.SimpleButton()
        Me.AiReasonLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PromptPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.PromptBox = New DevExpress.XtraEditors.MemoEdit()
        Me.SendButton = New DevExpress.XtraEditors.SimpleButton()
        Me.StopButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SuggestionsPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SuggestionButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.SuggestionButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.SuggestionButton3 = New DevExpress.XtraEditors.SimpleButton()
        Me.SuggestionButton4 = New DevExpress.XtraEditors.SimpleButton()
        Me.ResultHost = New System.Windows.Forms.Panel()
        Me.ResultHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.ResultTitleLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BadgeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ReconciliationLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.ResultPage = New DevExpress.XtraTab.XtraTabPage()
        Me.PivotPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ChartPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ExplainPage = New DevExpress.XtraTab.XtraTabPage()
        Me.QueryPage = New DevExpress.XtraTab.XtraTabPage()
        Me.LibraryPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ReadyPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ParametersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ParametersTable = New System.Windows.Forms.TableLayoutPanel()
        Me.PeriodLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.ParamsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ParamsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ParamNameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ParamValueColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ParamPickerEdit = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.ParamDateEdit = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.ResultGrid = New DevExpress.XtraGrid.GridControl()
        Me.ResultView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.EmptyHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DeliveryGroup = New DevExpress.XtraEditors.GroupControl()
        Me.DeliveryTable = New System.Windows.Forms.TableLayoutPanel()
        Me.AccountPickButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AccountValueLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PhoneLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PhoneBox = New DevExpress.XtraEditors.TextEdit()
        Me.MessageLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SendMessageBox = New DevExpress.XtraEditors.TextEdit()
        Me.DeliveryStatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SendWhatsAppButton = New DevExpress.XtraEditors.SimpleButton()
        Me.PivotOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PivotResetButton = New DevExpress.XtraEditors.SimpleButton()
        Me.PivotHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ResultPivot = New DevExpress.XtraPivotGrid.PivotGridControl()
        Me.ChartOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartTypeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ChartTypeBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ChartCategoryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ChartCategoryBox = New DevExpress.XtraEditors.LookUpEdit()
        Me.ChartValuesLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ChartValuesBox = New DevExpress.XtraEditors.CheckedComboBoxEdit()
        Me.ChartNoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ResultChart = New DevExpress.XtraCharts.ChartControl()
        Me.ExplainBox = New DevExpress.XtraEditors.MemoEdit()
        Me.QueryBox = New DevExpress.XtraEditors.MemoEdit()
        Me.QueryCommands = New System.Windows.Forms.FlowLayoutPanel()
        Me.QueryCopyButton = New DevExpress.XtraEditors.SimpleButton()
        Me.QuerySaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LibraryOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.LibrarySearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LibrarySearchBox = New DevExpress.XtraEditors.TextEdit()
        Me.LibrarySourceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LibrarySourceBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LibraryFavouritesOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.LibraryGrid = New DevExpress.XtraGrid.GridControl()
        Me.LibraryView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LibraryTitleColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LibraryRevisionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LibrarySourceColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LibraryScopeColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LibraryFavouriteColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LibraryCommands = New System.Windows.Forms.FlowLayoutPanel()
        Me.LibraryRefreshButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LibraryOpenButton = New DevExpress.XtraEditors.SimpleButton()
        Me.FavouriteButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ShareButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RevisionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RevisionsBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RestoreButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ReadyGrid = New DevExpress.XtraGrid.GridControl()
        Me.ReadyView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ReadyGroupColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReadyTitleColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReadyNoteColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReadyHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.NewReportButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RunButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.PdfButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ExcelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.WhatsAppButton = New DevExpress.XtraEditors.SimpleButton()
        Me.TemplatesButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CloseButton = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body.SuspendLayout()
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplit.SuspendLayout()
        CType(Me.ConversationGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ConversationGroup.SuspendLayout()
        CType(Me.ConversationGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConversationView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConversationMemoEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StepIcons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StepsList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChoicesPanel.SuspendLayout()
        Me.PromptPanel.SuspendLayout()
        CType(Me.PromptBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuggestionsPanel.SuspendLayout()
        Me.ResultHost.SuspendLayout()
        Me.ResultHeader.SuspendLayout()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.ResultPage.SuspendLayout()
        Me.PivotPage.SuspendLayout()
        Me.ChartPage.SuspendLayout()
        Me.ExplainPage.SuspendLayout()
        Me.QueryPage.SuspendLayout()
        Me.LibraryPage.SuspendLayout()
        Me.ReadyPage.SuspendLayout()
        CType(Me.ParametersGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ParametersGroup.SuspendLayout()
        Me.ParametersTable.SuspendLayout()
        CType(Me.PeriodBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParamsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParamsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParamPickerEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParamDateEdit.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParamDateEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResultView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeliveryGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DeliveryGroup.SuspendLayout()
        Me.DeliveryTable.SuspendLayout()
        CType(Me.PhoneBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendMessageBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PivotOptions.SuspendLayout()
        CType(Me.ResultPivot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChartOptions.SuspendLayout()
        CType(Me.ChartTypeBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChartCategoryBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChartValuesBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResultChart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExplainBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QueryBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QueryCommands.SuspendLayout()
        Me.LibraryOptions.SuspendLayout()
        CType(Me.LibrarySearchBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LibrarySourceBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LibraryFavouritesOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LibraryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LibraryView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LibraryCommands.SuspendLayout()
        CType(Me.RevisionsBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReadyGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReadyView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "استوديو سيلا"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اكتب ما تريد أن تعرفه، وسيلا يجهّز لك النتيجة والرسم والشرح."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.MainSplit)
        '
        'MainSplit
        '
        Me.MainSplit.Name = "MainSplit"
        Me.MainSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplit.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        Me.MainSplit.Panel1.MinSize = 340
        Me.MainSplit.Panel2.MinSize = 520
        Me.MainSplit.SplitterPosition = 430
        Me.MainSplit.Panel1.Controls.Add(Me.ConversationGroup)
        Me.MainSplit.Panel2.Controls.Add(Me.ResultHost)
        '
        'ConversationGroup
        '
        Me.ConversationGroup.Name = "ConversationGroup"
        Me.ConversationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConversationGroup.Text = "المحادثة"
        Me.ConversationGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ConversationGroup.AppearanceCaption.Options.UseFont = True
        Me.ConversationGroup.Controls.Add(Me.ConversationGrid)
        Me.ConversationGroup.Controls.Add(Me.StepsList)
        Me.ConversationGroup.Controls.Add(Me.ChoicesPanel)
        Me.ConversationGroup.Controls.Add(Me.AiReasonLabel)
        Me.ConversationGroup.Controls.Add(Me.PromptPanel)
        Me.ConversationGroup.Controls.Add(Me.SuggestionsPanel)
        '
        'ConversationGrid
        '
        Me.ConversationGrid.Name = "ConversationGrid"
        Me.ConversationGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConversationGrid.MainView = Me.ConversationView
        Me.ConversationGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ConversationMemoEdit})
        Me.ConversationGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ConversationView})
        Me.ConversationGrid.TabStop = False
        '
        'ConversationView
        '
        Me.ConversationView.Name = "ConversationView"
        Me.ConversationView.GridControl = Me.ConversationGrid
        Me.ConversationView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ConversationTextColumn})
        Me.ConversationView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.ConversationView.RowSeparatorHeight = 4
        Me.ConversationView.OptionsView.ShowColumnHeaders = False
        Me.ConversationView.OptionsView.ShowGroupPanel = False
        Me.ConversationView.OptionsView.ShowIndicator = False
        Me.ConversationView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.False
        Me.ConversationView.OptionsView.ShowHorizontalLines = DevExpress.Utils.DefaultBoolean.False
        Me.ConversationView.OptionsView.RowAutoHeight = True
        Me.ConversationView.OptionsBehavior.Editable = False
        Me.ConversationView.OptionsCustomization.AllowSort = False
        Me.ConversationView.OptionsCustomization.AllowFilter = False
        Me.ConversationView.OptionsCustomization.AllowGroup = False
        Me.ConversationView.OptionsMenu.EnableColumnMenu = False
        Me.ConversationView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ConversationView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.ConversationView.OptionsSelection.EnableAppearanceHideSelection = False
        '
        'ConversationTextColumn
        '
        Me.ConversationTextColumn.Name = "ConversationTextColumn"
        Me.ConversationTextColumn.FieldName = "Display"
        Me.ConversationTextColumn.Caption = "المحادثة"
        Me.ConversationTextColumn.ColumnEdit = Me.ConversationMemoEdit
        Me.ConversationTextColumn.Visible = True
        Me.ConversationTextColumn.VisibleIndex = 0
        Me.ConversationTextColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ConversationTextColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ConversationTextColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.ConversationTextColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ConversationTextColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ConversationTextColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ConversationTextColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'ConversationMemoEdit
        '
        Me.ConversationMemoEdit.Name = "ConversationMemoEdit"
        Me.ConversationMemoEdit.WordWrap = True
        Me.ConversationMemoEdit.ScrollBars = System.Windows.Forms.ScrollBars.None
        '
        'StepIcons
        '
        Me.StepIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.StepIcons.Add("Running", CType(resources.GetObject("StepIcons.Running"), DevExpress.Utils.Svg.SvgImage))
        Me.StepIcons.Add("Done", CType(resources.GetObject("StepIcons.Done"), DevExpress.Utils.Svg.SvgImage))
        Me.StepIcons.Add("Failed", CType(resources.GetObject("StepIcons.Failed"), DevExpress.Utils.Svg.SvgImage))
        '
        'StepsList
        '
        Me.StepsList.Name = "StepsList"
        Me.StepsList.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StepsList.Height = 80
        Me.StepsList.ImageList = Me.StepIcons
        Me.StepsList.ItemHeight = 24
        Me.StepsList.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.StepsList.HotTrackItems = False
        Me.StepsList.TabStop = False
        Me.StepsList.Visible = False
        '
        'ChoicesPanel
        '
        Me.ChoicesPanel.Name = "ChoicesPanel"
        Me.ChoicesPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ChoicesPanel.Height = 132
        Me.ChoicesPanel.Padding = New System.Windows.Forms.Padding(2)
        Me.ChoicesPanel.ColumnCount = 1
        Me.ChoicesPanel.RowCount = 4
        Me.ChoicesPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChoicesPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ChoicesPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ChoicesPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ChoicesPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ChoicesPanel.Controls.Add(Me.ChoiceButton1, 0, 0)
        Me.ChoicesPanel.Controls.Add(Me.ChoiceButton2, 0, 1)
        Me.ChoicesPanel.Controls.Add(Me.ChoiceButton3, 0, 2)
        Me.ChoicesPanel.Controls.Add(Me.ChoiceButton4, 0, 3)
        Me.ChoicesPanel.Visible = False
        '
        'ChoiceButton1
        '
        Me.ChoiceButton1.Name = "ChoiceButton1"
        Me.ChoiceButton1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChoiceButton1.Margin = New System.Windows.Forms.Padding(2)
        Me.ChoiceButton1.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ChoiceButton1.ImageOptions.SvgImage = CType(resources.GetObject("ChoiceButton1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ChoiceButton1.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ChoiceButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.ChoiceButton1.ToolTip = "اختر هذه الإجابة"
        Me.ChoiceButton1.Visible = False
        '
        'ChoiceButton2
        '
        Me.ChoiceButton2.Name = "ChoiceButton2"
        Me.ChoiceButton2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChoiceButton2.Margin = New System.Windows.Forms.Padding(2)
        Me.ChoiceButton2.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ChoiceButton2.ImageOptions.SvgImage = CType(resources.GetObject("ChoiceButton2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ChoiceButton2.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ChoiceButton2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.ChoiceButton2.ToolTip = "اختر هذه الإجابة"
        Me.ChoiceButton2.Visible = False
        '
        'ChoiceButton3
        '
        Me.ChoiceButton3.Name = "ChoiceButton3"
        Me.ChoiceButton3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChoiceButton3.Margin = New System.Windows.Forms.Padding(2)
        Me.ChoiceButton3.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ChoiceButton3.ImageOptions.SvgImage = CType(resources.GetObject("ChoiceButton3.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ChoiceButton3.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ChoiceButton3.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.ChoiceButton3.ToolTip = "اختر هذه الإجابة"
        Me.ChoiceButton3.Visible = False
        '
        'ChoiceButton4
        '
        Me.ChoiceButton4.Name = "ChoiceButton4"
        Me.ChoiceButton4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChoiceButton4.Margin = New System.Windows.Forms.Padding(2)
        Me.ChoiceButton4.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ChoiceButton4.ImageOptions.SvgImage = CType(resources.GetObject("ChoiceButton4.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ChoiceButton4.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ChoiceButton4.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.ChoiceButton4.ToolTip = "اختر هذه الإجابة"
        Me.ChoiceButton4.Visible = False
        '
        'AiReasonLabel
        '
        Me.AiReasonLabel.Name = "AiReasonLabel"
        Me.AiReasonLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.AiReasonLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AiReasonLabel.Height = 44
        Me.AiReasonLabel.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.AiReasonLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AiReasonLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.AiReasonLabel.Appearance.Options.UseTextOptions = True
        Me.AiReasonLabel.Visible = False
        '
        'PromptPanel
        '
        Me.PromptPanel.Name = "PromptPanel"
        Me.PromptPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PromptPanel.Height = 72
        Me.PromptPanel.Padding = New System.Windows.Forms.Padding(2, 2, 2, 0)
        Me.PromptPanel.ColumnCount = 2
        Me.PromptPanel.RowCount = 2
        Me.PromptPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PromptPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.PromptPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.PromptPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.PromptPanel.Controls.Add(Me.PromptBox, 0, 0)
        Me.PromptPanel.SetRowSpan(Me.PromptBox, 2)
        Me.PromptPanel.Controls.Add(Me.SendButton, 1, 0)
        Me.PromptPanel.Controls.Add(Me.StopButton, 1, 1)
        '
        'PromptBox
        '
        Me.PromptBox.Name = "PromptBox"
        Me.PromptBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PromptBox.Margin = New System.Windows.Forms.Padding(2)
        Me.PromptBox.Properties.MaxLength = 6000
        Me.PromptBox.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.PromptBox.Properties.NullValuePrompt = "اكتب طلبك هنا ثم اضغط Enter"
        Me.PromptBox.ToolTip = "Enter يرسل الطلب، وShift+Enter يبدأ سطرًا جديدًا"
        '
        'SendButton
        '
        Me.SendButton.Name = "SendButton"
        Me.SendButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendButton.Margin = New System.Windows.Forms.Padding(2)
        Me.SendButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SendButton.ImageOptions.SvgImage = CType(resources.GetObject("SendButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SendButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.SendButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SendButton.Text = "إرسال"
        Me.SendButton.ToolTip = "إرسال الطلب إلى سيلا AI (Enter)"
        '
        'StopButton
        '
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopButton.Margin = New System.Windows.Forms.Padding(2)
        Me.StopButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.StopButton.ImageOptions.SvgImage = CType(resources.GetObject("StopButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.StopButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.StopButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.StopButton.Text = "إيقاف"
        Me.StopButton.ToolTip = "إيقاف الطلب الجاري"
        Me.StopButton.Visible = False
        '
        'SuggestionsPanel
        '
        Me.SuggestionsPanel.Name = "SuggestionsPanel"
        Me.SuggestionsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SuggestionsPanel.Height = 68
        Me.SuggestionsPanel.Padding = New System.Windows.Forms.Padding(2, 0, 2, 2)
        Me.SuggestionsPanel.ColumnCount = 2
        Me.SuggestionsPanel.RowCount = 2
        Me.SuggestionsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SuggestionsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SuggestionsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.SuggestionsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.SuggestionsPanel.Controls.Add(Me.SuggestionButton1, 0, 0)
        Me.SuggestionsPanel.Controls.Add(Me.SuggestionButton2, 1, 0)
        Me.SuggestionsPanel.Controls.Add(Me.SuggestionButton3, 0, 1)
        Me.SuggestionsPanel.Controls.Add(Me.SuggestionButton4, 1, 1)
        '
        'SuggestionButton1
        '
        Me.SuggestionButton1.Name = "SuggestionButton1"
        Me.SuggestionButton1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuggestionButton1.Margin = New System.Windows.Forms.Padding(2)
        Me.SuggestionButton1.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SuggestionButton1.ImageOptions.SvgImage = CType(resources.GetObject("SuggestionButton1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SuggestionButton1.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.SuggestionButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SuggestionButton1.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.SuggestionButton1.Appearance.Options.UseTextOptions = True
        '
        'SuggestionButton2
        '
        Me.SuggestionButton2.Name = "SuggestionButton2"
        Me.SuggestionButton2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuggestionButton2.Margin = New System.Windows.Forms.Padding(2)
        Me.SuggestionButton2.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SuggestionButton2.ImageOptions.SvgImage = CType(resources.GetObject("SuggestionButton2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SuggestionButton2.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.SuggestionButton2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SuggestionButton2.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.SuggestionButton2.Appearance.Options.UseTextOptions = True
        '
        'SuggestionButton3
        '
        Me.SuggestionButton3.Name = "SuggestionButton3"
        Me.SuggestionButton3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuggestionButton3.Margin = New System.Windows.Forms.Padding(2)
        Me.SuggestionButton3.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SuggestionButton3.ImageOptions.SvgImage = CType(resources.GetObject("SuggestionButton3.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SuggestionButton3.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.SuggestionButton3.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SuggestionButton3.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.SuggestionButton3.Appearance.Options.UseTextOptions = True
        '
        'SuggestionButton4
        '
        Me.SuggestionButton4.Name = "SuggestionButton4"
        Me.SuggestionButton4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuggestionButton4.Margin = New System.Windows.Forms.Padding(2)
        Me.SuggestionButton4.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SuggestionButton4.ImageOptions.SvgImage = CType(resources.GetObject("SuggestionButton4.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SuggestionButton4.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.SuggestionButton4.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SuggestionButton4.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.SuggestionButton4.Appearance.Options.UseTextOptions = True
        '
        'ResultHost
        '
        Me.ResultHost.Name = "ResultHost"
        Me.ResultHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultHost.Controls.Add(Me.Tabs)
        Me.ResultHost.Controls.Add(Me.ResultHeader)
        '
        'ResultHeader
        '
        Me.ResultHeader.Name = "ResultHeader"
        Me.ResultHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ResultHeader.Height = 36
        Me.ResultHeader.ColumnCount = 2
        Me.ResultHeader.RowCount = 2
        Me.ResultHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ResultHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.ResultHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.ResultHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.ResultHeader.Controls.Add(Me.ResultTitleLabel, 0, 0)
        Me.ResultHeader.Controls.Add(Me.BadgeLabel, 1, 0)
        Me.ResultHeader.Controls.Add(Me.ReconciliationLabel, 0, 1)
        Me.ResultHeader.SetColumnSpan(Me.ReconciliationLabel, 2)
        '
        'ResultTitleLabel
        '
        Me.ResultTitleLabel.Name = "ResultTitleLabel"
        Me.ResultTitleLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ResultTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultTitleLabel.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ResultTitleLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.ResultTitleLabel.Appearance.Options.UseFont = True
        Me.ResultTitleLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ResultTitleLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ResultTitleLabel.Appearance.Options.UseTextOptions = True
        Me.ResultTitleLabel.Text = "النتيجة"
        '
        'BadgeLabel
        '
        Me.BadgeLabel.Name = "BadgeLabel"
        Me.BadgeLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.BadgeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BadgeLabel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BadgeLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BadgeLabel.Appearance.Options.UseFont = True
        Me.BadgeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BadgeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BadgeLabel.Appearance.Options.UseTextOptions = True
        Me.BadgeLabel.Visible = False
        '
        'ReconciliationLabel
        '
        Me.ReconciliationLabel.Name = "ReconciliationLabel"
        Me.ReconciliationLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReconciliationLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReconciliationLabel.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ReconciliationLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReconciliationLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReconciliationLabel.Appearance.Options.UseTextOptions = True
        Me.ReconciliationLabel.Visible = False
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.ResultPage, Me.PivotPage, Me.ChartPage, Me.ExplainPage, Me.QueryPage, Me.LibraryPage, Me.ReadyPage})
        Me.Tabs.SelectedTabPage = Me.ResultPage
        '
        'ResultPage
        '
        Me.ResultPage.Name = "ResultPage"
        Me.ResultPage.Text = "النتيجة"
        Me.ResultPage.ImageOptions.SvgImage = CType(resources.GetObject("ResultPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ResultPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ResultPage.Controls.Add(Me.ResultGrid)
        Me.ResultPage.Controls.Add(Me.EmptyHintLabel)
        Me.ResultPage.Controls.Add(Me.DeliveryGroup)
        Me.ResultPage.Controls.Add(Me.ParametersGroup)
        '
        'PivotPage
        '
        Me.PivotPage.Name = "PivotPage"
        Me.PivotPage.Text = "جدول محوري"
        Me.PivotPage.ImageOptions.SvgImage = CType(resources.GetObject("PivotPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PivotPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PivotPage.Controls.Add(Me.ResultPivot)
        Me.PivotPage.Controls.Add(Me.PivotOptions)
        '
        'ChartPage
        '
        Me.ChartPage.Name = "ChartPage"
        Me.ChartPage.Text = "الرسم"
        Me.ChartPage.ImageOptions.SvgImage = CType(resources.GetObject("ChartPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ChartPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ChartPage.Controls.Add(Me.ResultChart)
        Me.ChartPage.Controls.Add(Me.ChartNoteLabel)
        Me.ChartPage.Controls.Add(Me.ChartOptions)
        '
        'ExplainPage
        '
        Me.ExplainPage.Name = "ExplainPage"
        Me.ExplainPage.Text = "الشرح"
        Me.ExplainPage.ImageOptions.SvgImage = CType(resources.GetObject("ExplainPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ExplainPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ExplainPage.Padding = New System.Windows.Forms.Padding(6)
        Me.ExplainPage.Controls.Add(Me.ExplainBox)
        '
        'QueryPage
        '
        Me.QueryPage.Name = "QueryPage"
        Me.QueryPage.Text = "الاستعلام"
        Me.QueryPage.ImageOptions.SvgImage = CType(resources.GetObject("QueryPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.QueryPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.QueryPage.PageVisible = False
        Me.QueryPage.Padding = New System.Windows.Forms.Padding(6)
        Me.QueryPage.Controls.Add(Me.QueryBox)
        Me.QueryPage.Controls.Add(Me.QueryCommands)
        '
        'LibraryPage
        '
        Me.LibraryPage.Name = "LibraryPage"
        Me.LibraryPage.Text = "تقاريري"
        Me.LibraryPage.ImageOptions.SvgImage = CType(resources.GetObject("LibraryPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LibraryPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.LibraryPage.Controls.Add(Me.LibraryGrid)
        Me.LibraryPage.Controls.Add(Me.LibraryCommands)
        Me.LibraryPage.Controls.Add(Me.LibraryOptions)
        '
        'ReadyPage
        '
        Me.ReadyPage.Name = "ReadyPage"
        Me.ReadyPage.Text = "تقارير جاهزة"
        Me.ReadyPage.ImageOptions.SvgImage = CType(resources.GetObject("ReadyPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReadyPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ReadyPage.Controls.Add(Me.ReadyGrid)
        Me.ReadyPage.Controls.Add(Me.ReadyHintLabel)
        '
        'ParametersGroup
        '
        Me.ParametersGroup.Name = "ParametersGroup"
        Me.ParametersGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ParametersGroup.Height = 76
        Me.ParametersGroup.Text = "الفترة والمرشحات"
        Me.ParametersGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ParametersGroup.AppearanceCaption.Options.UseFont = True
        Me.ParametersGroup.Controls.Add(Me.ParamsGrid)
        Me.ParametersGroup.Controls.Add(Me.ParametersTable)
        Me.ParametersGroup.Visible = False
        '
        'ParametersTable
        '
        Me.ParametersTable.Name = "ParametersTable"
        Me.ParametersTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.ParametersTable.Height = 34
        Me.ParametersTable.ColumnCount = 6
        Me.ParametersTable.RowCount = 1
        Me.ParametersTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.ParametersTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.ParametersTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.ParametersTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.ParametersTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.ParametersTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.ParametersTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ParametersTable.Controls.Add(Me.PeriodLabel, 0, 0)
        Me.ParametersTable.Controls.Add(Me.PeriodBox, 1, 0)
        Me.ParametersTable.Controls.Add(Me.FromLabel, 2, 0)
        Me.ParametersTable.Controls.Add(Me.FromDate, 3, 0)
        Me.ParametersTable.Controls.Add(Me.ToLabel, 4, 0)
        Me.ParametersTable.Controls.Add(Me.ToDate, 5, 0)
        '
        'PeriodLabel
        '
        Me.PeriodLabel.Name = "PeriodLabel"
        Me.PeriodLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PeriodLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PeriodLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PeriodLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PeriodLabel.Appearance.Options.UseTextOptions = True
        Me.PeriodLabel.Text = "الفترة :"
        '
        'PeriodBox
        '
        Me.PeriodBox.Name = "PeriodBox"
        Me.PeriodBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PeriodBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PeriodBox.Properties.AutoHeight = False
        Me.PeriodBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PeriodBox.Properties.Buttons.Clear()
        Me.PeriodBox.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.PeriodBox.Properties.Items.AddRange(New Object() {"هذا الشهر", "الشهر الماضي", "من بداية السنة", "مخصص", "كل التواريخ"})
        Me.PeriodBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodBox.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodBox.ToolTip = "فترة التقرير"
        '
        'FromLabel
        '
        Me.FromLabel.Name = "FromLabel"
        Me.FromLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.FromLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FromLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.FromLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromLabel.Appearance.Options.UseTextOptions = True
        Me.FromLabel.Text = "من :"
        '
        'FromDate
        '
        Me.FromDate.Name = "FromDate"
        Me.FromDate.EditValue = Nothing
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FromDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FromDate.Properties.AutoHeight = False
        Me.FromDate.Properties.Buttons.Clear()
        Me.FromDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.FromDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.ToolTip = "بداية الفترة"
        '
        'ToLabel
        '
        Me.ToLabel.Name = "ToLabel"
        Me.ToLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ToLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ToLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToLabel.Appearance.Options.UseTextOptions = True
        Me.ToLabel.Text = "إلى :"
        '
        'ToDate
        '
        Me.ToDate.Name = "ToDate"
        Me.ToDate.EditValue = Nothing
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ToDate.Properties.AutoHeight = False
        Me.ToDate.Properties.Buttons.Clear()
        Me.ToDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ToDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.ToolTip = "نهاية الفترة"
        '
        'ParamsGrid
        '
        Me.ParamsGrid.Name = "ParamsGrid"
        Me.ParamsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParamsGrid.MainView = Me.ParamsView
        Me.ParamsGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ParamPickerEdit, Me.ParamDateEdit})
        Me.ParamsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ParamsView})
        Me.ParamsGrid.Visible = False
        '
        'ParamsView
        '
        Me.ParamsView.Name = "ParamsView"
        Me.ParamsView.GridControl = Me.ParamsGrid
        Me.ParamsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ParamNameColumn, Me.ParamValueColumn})
        Me.ParamsView.RowHeight = 26
        Me.ParamsView.OptionsView.ShowColumnHeaders = False
        Me.ParamsView.OptionsView.ShowGroupPanel = False
        Me.ParamsView.OptionsView.ShowIndicator = False
        Me.ParamsView.OptionsCustomization.AllowSort = False
        Me.ParamsView.OptionsCustomization.AllowFilter = False
        Me.ParamsView.OptionsCustomization.AllowGroup = False
        Me.ParamsView.OptionsMenu.EnableColumnMenu = False
        Me.ParamsView.OptionsSelection.EnableAppearanceFocusedCell = False
        '
        'ParamNameColumn
        '
        Me.ParamNameColumn.Name = "ParamNameColumn"
        Me.ParamNameColumn.FieldName = "caption"
        Me.ParamNameColumn.Caption = "المرشح"
        Me.ParamNameColumn.Visible = True
        Me.ParamNameColumn.VisibleIndex = 0
        Me.ParamNameColumn.Width = 220
        Me.ParamNameColumn.OptionsColumn.AllowEdit = False
        Me.ParamNameColumn.OptionsColumn.AllowFocus = False
        Me.ParamNameColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ParamNameColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ParamNameColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.ParamNameColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ParamNameColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ParamNameColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'ParamValueColumn
        '
        Me.ParamValueColumn.Name = "ParamValueColumn"
        Me.ParamValueColumn.FieldName = "value"
        Me.ParamValueColumn.Caption = "القيمة"
        Me.ParamValueColumn.Visible = True
        Me.ParamValueColumn.VisibleIndex = 1
        Me.ParamValueColumn.Width = 420
        Me.ParamValueColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ParamValueColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ParamValueColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.ParamValueColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ParamValueColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ParamValueColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'ParamPickerEdit
        '
        Me.ParamPickerEdit.Name = "ParamPickerEdit"
        Me.ParamPickerEdit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ParamPickerEdit.Buttons.Clear()
        Me.ParamPickerEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.ParamPickerEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        '
        'ParamDateEdit
        '
        Me.ParamDateEdit.Name = "ParamDateEdit"
        Me.ParamDateEdit.Buttons.Clear()
        Me.ParamDateEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ParamDateEdit.CalendarTimeProperties.Buttons.Clear()
        Me.ParamDateEdit.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ParamDateEdit.Mask.EditMask = "yyyy-MM-dd"
        Me.ParamDateEdit.Mask.UseMaskAsDisplayFormat = True
        '
        'ResultGrid
        '
        Me.ResultGrid.Name = "ResultGrid"
        Me.ResultGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultGrid.MainView = Me.ResultView
        Me.ResultGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ResultView})
        Me.ResultGrid.Visible = False
        '
        'ResultView
        '
        Me.ResultView.Name = "ResultView"
        Me.ResultView.GridControl = Me.ResultGrid
        Me.ResultView.OptionsView.ShowGroupPanel = False
        Me.ResultView.OptionsView.ShowIndicator = False
        Me.ResultView.OptionsView.ColumnAutoWidth = False
        Me.ResultView.OptionsBehavior.Editable = False
        Me.ResultView.OptionsCustomization.AllowGroup = False
        Me.ResultView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ResultView.OptionsFind.AlwaysVisible = True
        Me.ResultView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.ResultView.OptionsFind.FindNullPrompt = "ابحث في النتيجة..."
        Me.ResultView.OptionsFind.ShowFindButton = False
        Me.ResultView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ResultView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ResultView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ResultView.Appearance.Row.Options.UseTextOptions = True
        Me.ResultView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultView.Appearance.FooterPanel.Options.UseTextOptions = True
        '
        'EmptyHintLabel
        '
        Me.EmptyHintLabel.Name = "EmptyHintLabel"
        Me.EmptyHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.EmptyHintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyHintLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.EmptyHintLabel.Appearance.Options.UseFont = True
        Me.EmptyHintLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmptyHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmptyHintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.EmptyHintLabel.Appearance.Options.UseTextOptions = True
        Me.EmptyHintLabel.Text = "اكتب طلبك، أو اختر تقريرًا من «تقارير جاهزة»."
        '
        'DeliveryGroup
        '
        Me.DeliveryGroup.Name = "DeliveryGroup"
        Me.DeliveryGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DeliveryGroup.Height = 148
        Me.DeliveryGroup.Text = "إرسال التقرير بواتساب"
        Me.DeliveryGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.DeliveryGroup.AppearanceCaption.Options.UseFont = True
        Me.DeliveryGroup.Controls.Add(Me.DeliveryTable)
        Me.DeliveryGroup.Visible = False
        '
        'DeliveryTable
        '
        Me.DeliveryTable.Name = "DeliveryTable"
        Me.DeliveryTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeliveryTable.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.DeliveryTable.ColumnCount = 4
        Me.DeliveryTable.RowCount = 3
        Me.DeliveryTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.DeliveryTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DeliveryTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.DeliveryTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190.0!))
        Me.DeliveryTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.DeliveryTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.DeliveryTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DeliveryTable.Controls.Add(Me.AccountPickButton, 0, 0)
        Me.DeliveryTable.Controls.Add(Me.AccountValueLabel, 1, 0)
        Me.DeliveryTable.Controls.Add(Me.PhoneLabel, 2, 0)
        Me.DeliveryTable.Controls.Add(Me.PhoneBox, 3, 0)
        Me.DeliveryTable.Controls.Add(Me.MessageLabel, 0, 1)
        Me.DeliveryTable.Controls.Add(Me.SendMessageBox, 1, 1)
        Me.DeliveryTable.SetColumnSpan(Me.SendMessageBox, 3)
        Me.DeliveryTable.Controls.Add(Me.SendWhatsAppButton, 0, 2)
        Me.DeliveryTable.Controls.Add(Me.DeliveryStatusLabel, 1, 2)
        Me.DeliveryTable.SetColumnSpan(Me.DeliveryStatusLabel, 3)
        '
        'AccountPickButton
        '
        Me.AccountPickButton.Name = "AccountPickButton"
        Me.AccountPickButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountPickButton.Margin = New System.Windows.Forms.Padding(2)
        Me.AccountPickButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.AccountPickButton.ImageOptions.SvgImage = CType(resources.GetObject("AccountPickButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountPickButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.AccountPickButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.AccountPickButton.Text = "اختيار الحساب"
        Me.AccountPickButton.ToolTip = "اختيار حساب المستلم من دليل الحسابات"
        '
        'AccountValueLabel
        '
        Me.AccountValueLabel.Name = "AccountValueLabel"
        Me.AccountValueLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.AccountValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountValueLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccountValueLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.AccountValueLabel.Appearance.Options.UseTextOptions = True
        Me.AccountValueLabel.Text = "اختر حساب المستلم"
        '
        'PhoneLabel
        '
        Me.PhoneLabel.Name = "PhoneLabel"
        Me.PhoneLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PhoneLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PhoneLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PhoneLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PhoneLabel.Appearance.Options.UseTextOptions = True
        Me.PhoneLabel.Text = "رقم واتساب :"
        Me.PhoneLabel.Visible = False
        '
        'PhoneBox
        '
        Me.PhoneBox.Name = "PhoneBox"
        Me.PhoneBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PhoneBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PhoneBox.Properties.AutoHeight = False
        Me.PhoneBox.Properties.MaxLength = 32
        Me.PhoneBox.Properties.NullValuePrompt = "رمز الدولة ثم الرقم"
        Me.PhoneBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PhoneBox.Visible = False
        '
        'MessageLabel
        '
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.MessageLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MessageLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.MessageLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MessageLabel.Appearance.Options.UseTextOptions = True
        Me.MessageLabel.Text = "نص الرسالة :"
        '
        'SendMessageBox
        '
        Me.SendMessageBox.Name = "SendMessageBox"
        Me.SendMessageBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendMessageBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SendMessageBox.Properties.AutoHeight = False
        Me.SendMessageBox.Properties.MaxLength = 600
        Me.SendMessageBox.Properties.NullValuePrompt = "تقرير سيلا المرفق."
        '
        'SendWhatsAppButton
        '
        Me.SendWhatsAppButton.Name = "SendWhatsAppButton"
        Me.SendWhatsAppButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.SendWhatsAppButton.Height = 32
        Me.SendWhatsAppButton.Margin = New System.Windows.Forms.Padding(2)
        Me.SendWhatsAppButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SendWhatsAppButton.ImageOptions.SvgImage = CType(resources.GetObject("SendWhatsAppButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SendWhatsAppButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.SendWhatsAppButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SendWhatsAppButton.Text = "إرسال"
        Me.SendWhatsAppButton.ToolTip = "إرسال ملف التقرير الحالي إلى الحساب المختار"
        '
        'DeliveryStatusLabel
        '
        Me.DeliveryStatusLabel.Name = "DeliveryStatusLabel"
        Me.DeliveryStatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DeliveryStatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeliveryStatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DeliveryStatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DeliveryStatusLabel.Appearance.Options.UseTextOptions = True
        '
        'PivotOptions
        '
        Me.PivotOptions.Name = "PivotOptions"
        Me.PivotOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PivotOptions.Height = 38
        Me.PivotOptions.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.PivotOptions.ColumnCount = 2
        Me.PivotOptions.RowCount = 1
        Me.PivotOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 124.0!))
        Me.PivotOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PivotOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PivotOptions.Controls.Add(Me.PivotResetButton, 0, 0)
        Me.PivotOptions.Controls.Add(Me.PivotHintLabel, 1, 0)
        '
        'PivotResetButton
        '
        Me.PivotResetButton.Name = "PivotResetButton"
        Me.PivotResetButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PivotResetButton.Margin = New System.Windows.Forms.Padding(2)
        Me.PivotResetButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.PivotResetButton.ImageOptions.SvgImage = CType(resources.GetObject("PivotResetButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PivotResetButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.PivotResetButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.PivotResetButton.Text = "إعادة ضبط"
        Me.PivotResetButton.ToolTip = "إرجاع ترتيب الحقول التلقائي"
        '
        'PivotHintLabel
        '
        Me.PivotHintLabel.Name = "PivotHintLabel"
        Me.PivotHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PivotHintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PivotHintLabel.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.PivotHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PivotHintLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.PivotHintLabel.Appearance.Options.UseTextOptions = True
        Me.PivotHintLabel.Text = "اسحب الحقول بين الصفوف والأعمدة والقيم لترى النتيجة من أي زاوية."
        '
        'ResultPivot
        '
        Me.ResultPivot.Name = "ResultPivot"
        Me.ResultPivot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultPivot.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ResultPivot.OptionsView.ShowFilterHeaders = True
        Me.ResultPivot.OptionsView.ShowColumnHeaders = True
        Me.ResultPivot.OptionsView.ShowDataHeaders = True
        Me.ResultPivot.OptionsView.ShowRowHeaders = True
        Me.ResultPivot.OptionsCustomization.AllowDrag = True
        Me.ResultPivot.Appearance.Cell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultPivot.Appearance.Cell.Options.UseTextOptions = True
        Me.ResultPivot.Appearance.TotalCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultPivot.Appearance.TotalCell.Options.UseTextOptions = True
        Me.ResultPivot.Appearance.GrandTotalCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultPivot.Appearance.GrandTotalCell.Options.UseTextOptions = True
        Me.ResultPivot.Appearance.FieldValue.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultPivot.Appearance.FieldValue.Options.UseTextOptions = True
        Me.ResultPivot.Appearance.FieldValueTotal.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultPivot.Appearance.FieldValueTotal.Options.UseTextOptions = True
        Me.ResultPivot.Appearance.FieldValueGrandTotal.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultPivot.Appearance.FieldValueGrandTotal.Options.UseTextOptions = True
        Me.ResultPivot.Appearance.FieldHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ResultPivot.Appearance.FieldHeader.Options.UseTextOptions = True
        '
        'ChartOptions
        '
        Me.ChartOptions.Name = "ChartOptions"
        Me.ChartOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartOptions.Height = 38
        Me.ChartOptions.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.ChartOptions.ColumnCount = 6
        Me.ChartOptions.RowCount = 1
        Me.ChartOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.ChartOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 26.0!))
        Me.ChartOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.ChartOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.ChartOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.ChartOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.ChartOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChartOptions.Controls.Add(Me.ChartTypeLabel, 0, 0)
        Me.ChartOptions.Controls.Add(Me.ChartTypeBox, 1, 0)
        Me.ChartOptions.Controls.Add(Me.ChartCategoryLabel, 2, 0)
        Me.ChartOptions.Controls.Add(Me.ChartCategoryBox, 3, 0)
        Me.ChartOptions.Controls.Add(Me.ChartValuesLabel, 4, 0)
        Me.ChartOptions.Controls.Add(Me.ChartValuesBox, 5, 0)
        '
        'ChartTypeLabel
        '
        Me.ChartTypeLabel.Name = "ChartTypeLabel"
        Me.ChartTypeLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartTypeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartTypeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartTypeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartTypeLabel.Appearance.Options.UseTextOptions = True
        Me.ChartTypeLabel.Text = "نوع الرسم :"
        '
        'ChartTypeBox
        '
        Me.ChartTypeBox.Name = "ChartTypeBox"
        Me.ChartTypeBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartTypeBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ChartTypeBox.Properties.AutoHeight = False
        Me.ChartTypeBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ChartTypeBox.Properties.Buttons.Clear()
        Me.ChartTypeBox.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ChartTypeBox.Properties.Items.AddRange(New Object() {"أعمدة", "خطي", "دائري"})
        Me.ChartTypeBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChartTypeBox.Properties.Appearance.Options.UseTextOptions = True
        Me.ChartTypeBox.ToolTip = "شكل الرسم"
        '
        'ChartCategoryLabel
        '
        Me.ChartCategoryLabel.Name = "ChartCategoryLabel"
        Me.ChartCategoryLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartCategoryLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartCategoryLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartCategoryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartCategoryLabel.Appearance.Options.UseTextOptions = True
        Me.ChartCategoryLabel.Text = "التصنيف :"
        '
        'ChartCategoryBox
        '
        Me.ChartCategoryBox.Name = "ChartCategoryBox"
        Me.ChartCategoryBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartCategoryBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ChartCategoryBox.Properties.AutoHeight = False
        Me.ChartCategoryBox.Properties.NullText = ""
        Me.ChartCategoryBox.Properties.ShowHeader = False
        Me.ChartCategoryBox.Properties.ShowFooter = False
        Me.ChartCategoryBox.Properties.ValueMember = "key"
        Me.ChartCategoryBox.Properties.DisplayMember = "caption"
        Me.ChartCategoryBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ChartCategoryBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("caption", "التصنيف"))
        Me.ChartCategoryBox.Properties.Buttons.Clear()
        Me.ChartCategoryBox.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ChartCategoryBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChartCategoryBox.Properties.Appearance.Options.UseTextOptions = True
        Me.ChartCategoryBox.ToolTip = "العمود الذي تُرتَّب عليه الأعمدة أو الشرائح"
        '
        'ChartValuesLabel
        '
        Me.ChartValuesLabel.Name = "ChartValuesLabel"
        Me.ChartValuesLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartValuesLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartValuesLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartValuesLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartValuesLabel.Appearance.Options.UseTextOptions = True
        Me.ChartValuesLabel.Text = "القيم :"
        '
        'ChartValuesBox
        '
        Me.ChartValuesBox.Name = "ChartValuesBox"
        Me.ChartValuesBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartValuesBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ChartValuesBox.Properties.AutoHeight = False
        Me.ChartValuesBox.Properties.SelectAllItemVisible = False
        Me.ChartValuesBox.Properties.SeparatorChar = "،"c
        Me.ChartValuesBox.Properties.Buttons.Clear()
        Me.ChartValuesBox.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ChartValuesBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChartValuesBox.Properties.Appearance.Options.UseTextOptions = True
        Me.ChartValuesBox.ToolTip = "الأعمدة الرقمية المرسومة (حتى ثمانية؛ الدائري عمود واحد)"
        '
        'ChartNoteLabel
        '
        Me.ChartNoteLabel.Name = "ChartNoteLabel"
        Me.ChartNoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartNoteLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartNoteLabel.Height = 24
        Me.ChartNoteLabel.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ChartNoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartNoteLabel.Appearance.Options.UseTextOptions = True
        Me.ChartNoteLabel.Visible = False
        '
        'ResultChart
        '
        Me.ResultChart.Name = "ResultChart"
        Me.ResultChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultChart.BorderOptions.Visibility = DevExpress.Utils.DefaultBoolean.False
        Me.ResultChart.Legend.AlignmentHorizontal = DevExpress.XtraCharts.LegendAlignmentHorizontal.Center
        Me.ResultChart.Legend.AlignmentVertical = DevExpress.XtraCharts.LegendAlignmentVertical.BottomOutside
        Me.ResultChart.Legend.Direction = DevExpress.XtraCharts.LegendDirection.LeftToRight
        '
        'ExplainBox
        '
        Me.ExplainBox.Name = "ExplainBox"
        Me.ExplainBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExplainBox.Properties.ReadOnly = True
        Me.ExplainBox.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ExplainBox.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.5!)
        Me.ExplainBox.Properties.Appearance.Options.UseFont = True
        Me.ExplainBox.Properties.NullValuePrompt = "لا يوجد شرح لهذه النتيجة."
        Me.ExplainBox.TabStop = False
        '
        'QueryBox
        '
        Me.QueryBox.Name = "QueryBox"
        Me.QueryBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QueryBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QueryBox.Properties.ReadOnly = True
        Me.QueryBox.Properties.WordWrap = False
        Me.QueryBox.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.QueryBox.Properties.Appearance.Font = New System.Drawing.Font("Consolas", 10.0!)
        Me.QueryBox.Properties.Appearance.Options.UseFont = True
        '
        'QueryCommands
        '
        Me.QueryCommands.Name = "QueryCommands"
        Me.QueryCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.QueryCommands.Height = 42
        Me.QueryCommands.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.QueryCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.QueryCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QueryCommands.WrapContents = False
        Me.QueryCommands.Controls.Add(Me.QueryCopyButton)
        Me.QueryCommands.Controls.Add(Me.QuerySaveButton)
        '
        'QueryCopyButton
        '
        Me.QueryCopyButton.Name = "QueryCopyButton"
        Me.QueryCopyButton.Size = New System.Drawing.Size(110, 34)
        Me.QueryCopyButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.QueryCopyButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.QueryCopyButton.ImageOptions.SvgImage = CType(resources.GetObject("QueryCopyButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.QueryCopyButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.QueryCopyButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.QueryCopyButton.Text = "نسخ"
        Me.QueryCopyButton.ToolTip = "نسخ نص الاستعلام"
        '
        'QuerySaveButton
        '
        Me.QuerySaveButton.Name = "QuerySaveButton"
        Me.QuerySaveButton.Size = New System.Drawing.Size(110, 34)
        Me.QuerySaveButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.QuerySaveButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.QuerySaveButton.ImageOptions.SvgImage = CType(resources.GetObject("QuerySaveButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.QuerySaveButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.QuerySaveButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.QuerySaveButton.Text = "حفظ ملف"
        Me.QuerySaveButton.ToolTip = "حفظ نص الاستعلام في ملف"
        '
        'LibraryOptions
        '
        Me.LibraryOptions.Name = "LibraryOptions"
        Me.LibraryOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.LibraryOptions.Height = 38
        Me.LibraryOptions.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.LibraryOptions.ColumnCount = 5
        Me.LibraryOptions.RowCount = 1
        Me.LibraryOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.LibraryOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LibraryOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.LibraryOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LibraryOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.LibraryOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LibraryOptions.Controls.Add(Me.LibrarySearchLabel, 0, 0)
        Me.LibraryOptions.Controls.Add(Me.LibrarySearchBox, 1, 0)
        Me.LibraryOptions.Controls.Add(Me.LibrarySourceLabel, 2, 0)
        Me.LibraryOptions.Controls.Add(Me.LibrarySourceBox, 3, 0)
        Me.LibraryOptions.Controls.Add(Me.LibraryFavouritesOnly, 4, 0)
        '
        'LibrarySearchLabel
        '
        Me.LibrarySearchLabel.Name = "LibrarySearchLabel"
        Me.LibrarySearchLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LibrarySearchLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LibrarySearchLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LibrarySearchLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibrarySearchLabel.Appearance.Options.UseTextOptions = True
        Me.LibrarySearchLabel.Text = "بحث :"
        '
        'LibrarySearchBox
        '
        Me.LibrarySearchBox.Name = "LibrarySearchBox"
        Me.LibrarySearchBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LibrarySearchBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LibrarySearchBox.Properties.AutoHeight = False
        Me.LibrarySearchBox.Properties.NullValuePrompt = "اسم التقرير"
        '
        'LibrarySourceLabel
        '
        Me.LibrarySourceLabel.Name = "LibrarySourceLabel"
        Me.LibrarySourceLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LibrarySourceLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LibrarySourceLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LibrarySourceLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibrarySourceLabel.Appearance.Options.UseTextOptions = True
        Me.LibrarySourceLabel.Text = "المصدر :"
        '
        'LibrarySourceBox
        '
        Me.LibrarySourceBox.Name = "LibrarySourceBox"
        Me.LibrarySourceBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LibrarySourceBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LibrarySourceBox.Properties.AutoHeight = False
        Me.LibrarySourceBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.LibrarySourceBox.Properties.Buttons.Clear()
        Me.LibrarySourceBox.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.LibrarySourceBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibrarySourceBox.Properties.Appearance.Options.UseTextOptions = True
        '
        'LibraryFavouritesOnly
        '
        Me.LibraryFavouritesOnly.Name = "LibraryFavouritesOnly"
        Me.LibraryFavouritesOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LibraryFavouritesOnly.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LibraryFavouritesOnly.Properties.AutoHeight = False
        Me.LibraryFavouritesOnly.Properties.Caption = "المفضلة فقط"
        '
        'LibraryGrid
        '
        Me.LibraryGrid.Name = "LibraryGrid"
        Me.LibraryGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LibraryGrid.MainView = Me.LibraryView
        Me.LibraryGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.LibraryView})
        '
        'LibraryView
        '
        Me.LibraryView.Name = "LibraryView"
        Me.LibraryView.GridControl = Me.LibraryGrid
        Me.LibraryView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.LibraryTitleColumn, Me.LibraryRevisionColumn, Me.LibrarySourceColumn, Me.LibraryScopeColumn, Me.LibraryFavouriteColumn})
        Me.LibraryView.OptionsView.ShowGroupPanel = False
        Me.LibraryView.OptionsView.ShowIndicator = False
        Me.LibraryView.OptionsBehavior.Editable = False
        Me.LibraryView.OptionsCustomization.AllowGroup = False
        Me.LibraryView.OptionsSelection.EnableAppearanceFocusedCell = False
        '
        'LibraryTitleColumn
        '
        Me.LibraryTitleColumn.Name = "LibraryTitleColumn"
        Me.LibraryTitleColumn.FieldName = "title"
        Me.LibraryTitleColumn.Caption = "التقرير"
        Me.LibraryTitleColumn.Visible = True
        Me.LibraryTitleColumn.VisibleIndex = 0
        Me.LibraryTitleColumn.Width = 300
        Me.LibraryTitleColumn.MinWidth = 180
        Me.LibraryTitleColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryTitleColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryTitleColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.LibraryTitleColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryTitleColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryTitleColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'LibraryRevisionColumn
        '
        Me.LibraryRevisionColumn.Name = "LibraryRevisionColumn"
        Me.LibraryRevisionColumn.FieldName = "revision"
        Me.LibraryRevisionColumn.Caption = "الإصدار"
        Me.LibraryRevisionColumn.Visible = True
        Me.LibraryRevisionColumn.VisibleIndex = 1
        Me.LibraryRevisionColumn.Width = 80
        Me.LibraryRevisionColumn.MinWidth = 70
        Me.LibraryRevisionColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryRevisionColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryRevisionColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.LibraryRevisionColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryRevisionColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryRevisionColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'LibrarySourceColumn
        '
        Me.LibrarySourceColumn.Name = "LibrarySourceColumn"
        Me.LibrarySourceColumn.FieldName = "source"
        Me.LibrarySourceColumn.Caption = "المصدر"
        Me.LibrarySourceColumn.Visible = True
        Me.LibrarySourceColumn.VisibleIndex = 2
        Me.LibrarySourceColumn.Width = 220
        Me.LibrarySourceColumn.MinWidth = 140
        Me.LibrarySourceColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibrarySourceColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibrarySourceColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.LibrarySourceColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibrarySourceColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibrarySourceColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'LibraryScopeColumn
        '
        Me.LibraryScopeColumn.Name = "LibraryScopeColumn"
        Me.LibraryScopeColumn.FieldName = "scope"
        Me.LibraryScopeColumn.Caption = "النوع"
        Me.LibraryScopeColumn.Visible = True
        Me.LibraryScopeColumn.VisibleIndex = 3
        Me.LibraryScopeColumn.Width = 120
        Me.LibraryScopeColumn.MinWidth = 100
        Me.LibraryScopeColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryScopeColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryScopeColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.LibraryScopeColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryScopeColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryScopeColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'LibraryFavouriteColumn
        '
        Me.LibraryFavouriteColumn.Name = "LibraryFavouriteColumn"
        Me.LibraryFavouriteColumn.FieldName = "favourite"
        Me.LibraryFavouriteColumn.Caption = "المفضلة"
        Me.LibraryFavouriteColumn.Visible = True
        Me.LibraryFavouriteColumn.VisibleIndex = 4
        Me.LibraryFavouriteColumn.Width = 90
        Me.LibraryFavouriteColumn.MinWidth = 80
        Me.LibraryFavouriteColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryFavouriteColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryFavouriteColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.LibraryFavouriteColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LibraryFavouriteColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LibraryFavouriteColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'LibraryCommands
        '
        Me.LibraryCommands.Name = "LibraryCommands"
        Me.LibraryCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LibraryCommands.Height = 42
        Me.LibraryCommands.Padding = New System.Windows.Forms.Padding(2, 4, 2, 0)
        Me.LibraryCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.LibraryCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LibraryCommands.WrapContents = False
        Me.LibraryCommands.Controls.Add(Me.LibraryRefreshButton)
        Me.LibraryCommands.Controls.Add(Me.LibraryOpenButton)
        Me.LibraryCommands.Controls.Add(Me.FavouriteButton)
        Me.LibraryCommands.Controls.Add(Me.ShareButton)
        Me.LibraryCommands.Controls.Add(Me.RevisionLabel)
        Me.LibraryCommands.Controls.Add(Me.RevisionsBox)
        Me.LibraryCommands.Controls.Add(Me.RestoreButton)
        '
        'LibraryRefreshButton
        '
        Me.LibraryRefreshButton.Name = "LibraryRefreshButton"
        Me.LibraryRefreshButton.Size = New System.Drawing.Size(104, 34)
        Me.LibraryRefreshButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LibraryRefreshButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.LibraryRefreshButton.ImageOptions.SvgImage = CType(resources.GetObject("LibraryRefreshButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LibraryRefreshButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.LibraryRefreshButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.LibraryRefreshButton.Text = "تحديث"
        Me.LibraryRefreshButton.ToolTip = "إعادة قراءة قائمة التقارير المحفوظة"
        '
        'LibraryOpenButton
        '
        Me.LibraryOpenButton.Name = "LibraryOpenButton"
        Me.LibraryOpenButton.Size = New System.Drawing.Size(104, 34)
        Me.LibraryOpenButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LibraryOpenButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.LibraryOpenButton.ImageOptions.SvgImage = CType(resources.GetObject("LibraryOpenButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LibraryOpenButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.LibraryOpenButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.LibraryOpenButton.Text = "فتح"
        Me.LibraryOpenButton.ToolTip = "فتح التقرير المحدد وتشغيله"
        '
        'FavouriteButton
        '
        Me.FavouriteButton.Name = "FavouriteButton"
        Me.FavouriteButton.Size = New System.Drawing.Size(104, 34)
        Me.FavouriteButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.FavouriteButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.FavouriteButton.ImageOptions.SvgImage = CType(resources.GetObject("FavouriteButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FavouriteButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.FavouriteButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.FavouriteButton.Text = "مفضلة"
        Me.FavouriteButton.ToolTip = "إضافة التقرير المحدد إلى المفضلة أو إزالته منها"
        '
        'ShareButton
        '
        Me.ShareButton.Name = "ShareButton"
        Me.ShareButton.Size = New System.Drawing.Size(104, 34)
        Me.ShareButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ShareButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ShareButton.ImageOptions.SvgImage = CType(resources.GetObject("ShareButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ShareButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ShareButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.ShareButton.Text = "مشاركة"
        Me.ShareButton.ToolTip = "مشاركة التقرير المفتوح مع مستخدمين أو مجموعات"
        '
        'RevisionLabel
        '
        Me.RevisionLabel.Name = "RevisionLabel"
        Me.RevisionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RevisionLabel.Size = New System.Drawing.Size(70, 34)
        Me.RevisionLabel.Margin = New System.Windows.Forms.Padding(8, 0, 2, 0)
        Me.RevisionLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RevisionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RevisionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RevisionLabel.Appearance.Options.UseTextOptions = True
        Me.RevisionLabel.Text = "الإصدار :"
        '
        'RevisionsBox
        '
        Me.RevisionsBox.Name = "RevisionsBox"
        Me.RevisionsBox.Size = New System.Drawing.Size(90, 26)
        Me.RevisionsBox.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.RevisionsBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RevisionsBox.Properties.AutoHeight = False
        Me.RevisionsBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.RevisionsBox.Properties.Buttons.Clear()
        Me.RevisionsBox.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.RevisionsBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RevisionsBox.Properties.Appearance.Options.UseTextOptions = True
        Me.RevisionsBox.ToolTip = "إصدارات التقرير المفتوح"
        '
        'RestoreButton
        '
        Me.RestoreButton.Name = "RestoreButton"
        Me.RestoreButton.Size = New System.Drawing.Size(104, 34)
        Me.RestoreButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RestoreButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RestoreButton.ImageOptions.SvgImage = CType(resources.GetObject("RestoreButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RestoreButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.RestoreButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.RestoreButton.Text = "استعادة"
        Me.RestoreButton.ToolTip = "استعادة الإصدار المحدد في إصدار جديد"
        '
        'ReadyGrid
        '
        Me.ReadyGrid.Name = "ReadyGrid"
        Me.ReadyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReadyGrid.MainView = Me.ReadyView
        Me.ReadyGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ReadyView})
        '
        'ReadyView
        '
        Me.ReadyView.Name = "ReadyView"
        Me.ReadyView.GridControl = Me.ReadyGrid
        Me.ReadyView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ReadyGroupColumn, Me.ReadyTitleColumn, Me.ReadyNoteColumn})
        Me.ReadyView.GroupCount = 1
        Me.ReadyView.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.ReadyGroupColumn, DevExpress.Data.ColumnSortOrder.Ascending)})
        Me.ReadyView.GroupFormat = "{1}"
        Me.ReadyView.OptionsView.ShowGroupPanel = False
        Me.ReadyView.OptionsView.ShowIndicator = False
        Me.ReadyView.OptionsView.RowAutoHeight = True
        Me.ReadyView.OptionsBehavior.Editable = False
        Me.ReadyView.OptionsBehavior.AutoExpandAllGroups = True
        Me.ReadyView.OptionsCustomization.AllowGroup = False
        Me.ReadyView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ReadyView.OptionsFind.AlwaysVisible = True
        Me.ReadyView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.ReadyView.OptionsFind.FindNullPrompt = "ابحث عن تقرير..."
        Me.ReadyView.OptionsFind.ShowFindButton = False
        '
        'ReadyGroupColumn
        '
        Me.ReadyGroupColumn.Name = "ReadyGroupColumn"
        Me.ReadyGroupColumn.FieldName = "group"
        Me.ReadyGroupColumn.Caption = "المجموعة"
        Me.ReadyGroupColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReadyGroupColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReadyGroupColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.ReadyGroupColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReadyGroupColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReadyGroupColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'ReadyTitleColumn
        '
        Me.ReadyTitleColumn.Name = "ReadyTitleColumn"
        Me.ReadyTitleColumn.FieldName = "title"
        Me.ReadyTitleColumn.Caption = "التقرير"
        Me.ReadyTitleColumn.Visible = True
        Me.ReadyTitleColumn.VisibleIndex = 0
        Me.ReadyTitleColumn.Width = 300
        Me.ReadyTitleColumn.MinWidth = ChartRowCap
        Me.ReadyTitleColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReadyTitleColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReadyTitleColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.ReadyTitleColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReadyTitleColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReadyTitleColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'ReadyNoteColumn
        '
        Me.ReadyNoteColumn.Name = "ReadyNoteColumn"
        Me.ReadyNoteColumn.FieldName = "note"
        Me.ReadyNoteColumn.Caption = "ما يعرضه"
        Me.ReadyNoteColumn.Visible = True
        Me.ReadyNoteColumn.VisibleIndex = 1
        Me.ReadyNoteColumn.Width = 460
        Me.ReadyNoteColumn.MinWidth = 220
        Me.ReadyNoteColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReadyNoteColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReadyNoteColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.ReadyNoteColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReadyNoteColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReadyNoteColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ReadyNoteColumn.AppearanceCell.Options.UseTextOptions = True
        '
        'ReadyHintLabel
        '
        Me.ReadyHintLabel.Name = "ReadyHintLabel"
        Me.ReadyHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReadyHintLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ReadyHintLabel.Height = 28
        Me.ReadyHintLabel.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReadyHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReadyHintLabel.Appearance.Options.UseTextOptions = True
        Me.ReadyHintLabel.Text = "انقر مرتين على التقرير، أو حدده ثم اضغط «تشغيل». هذه التقارير تعمل بلا ذكاء اصطناع" &
    "ي."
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
        Me.Commands.Controls.Add(Me.NewReportButton)
        Me.Commands.Controls.Add(Me.RunButton)
        Me.Commands.Controls.Add(Me.SaveButton)
        Me.Commands.Controls.Add(Me.PdfButton)
        Me.Commands.Controls.Add(Me.ExcelButton)
        Me.Commands.Controls.Add(Me.WhatsAppButton)
        Me.Commands.Controls.Add(Me.TemplatesButton)
        Me.Commands.Controls.Add(Me.CloseButton)
        '
        'NewReportButton
        '
        Me.NewReportButton.Name = "NewReportButton"
        Me.NewReportButton.Size = New System.Drawing.Size(124, 41)
        Me.NewReportButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.NewReportButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.NewReportButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.NewReportButton.Appearance.Options.UseFont = True
        Me.NewReportButton.ImageOptions.SvgImage = CType(resources.GetObject("NewReportButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.NewReportButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.NewReportButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.NewReportButton.Text = "تقرير جديد"
        Me.NewReportButton.ToolTip = "بدء محادثة جديدة ونتيجة فارغة"
        Me.NewReportButton.AccessibleName = "تقرير جديد"
        '
        'RunButton
        '
        Me.RunButton.Name = "RunButton"
        Me.RunButton.Size = New System.Drawing.Size(124, 41)
        Me.RunButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RunButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RunButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.RunButton.Appearance.Options.UseFont = True
        Me.RunButton.ImageOptions.SvgImage = CType(resources.GetObject("RunButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RunButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.RunButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.RunButton.Text = "تشغيل"
        Me.RunButton.ToolTip = "تشغيل التقرير الحالي بفترته ومرشحاته، أو التقرير المحدد في القائمة"
        Me.RunButton.AccessibleName = "تشغيل"
        '
        'SaveButton
        '
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(124, 41)
        Me.SaveButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.SaveButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SaveButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.SaveButton.Appearance.Options.UseFont = True
        Me.SaveButton.ImageOptions.SvgImage = CType(resources.GetObject("SaveButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SaveButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.SaveButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.SaveButton.Text = "حفظ"
        Me.SaveButton.ToolTip = "حفظ التقرير الحالي في «تقاريري»"
        Me.SaveButton.AccessibleName = "حفظ"
        '
        'PdfButton
        '
        Me.PdfButton.Name = "PdfButton"
        Me.PdfButton.Size = New System.Drawing.Size(124, 41)
        Me.PdfButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.PdfButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.PdfButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.PdfButton.Appearance.Options.UseFont = True
        Me.PdfButton.ImageOptions.SvgImage = CType(resources.GetObject("PdfButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.PdfButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.PdfButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.PdfButton.Text = "PDF"
        Me.PdfButton.ToolTip = "فتح النتيجة الحالية ملف PDF"
        Me.PdfButton.AccessibleName = "PDF"
        '
        'ExcelButton
        '
        Me.ExcelButton.Name = "ExcelButton"
        Me.ExcelButton.Size = New System.Drawing.Size(124, 41)
        Me.ExcelButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ExcelButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ExcelButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ExcelButton.Appearance.Options.UseFont = True
        Me.ExcelButton.ImageOptions.SvgImage = CType(resources.GetObject("ExcelButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ExcelButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ExcelButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.ExcelButton.Text = "Excel"
        Me.ExcelButton.ToolTip = "فتح النتيجة الحالية ملف Excel"
        Me.ExcelButton.AccessibleName = "Excel"
        '
        'WhatsAppButton
        '
        Me.WhatsAppButton.Name = "WhatsAppButton"
        Me.WhatsAppButton.Size = New System.Drawing.Size(124, 41)
        Me.WhatsAppButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.WhatsAppButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.WhatsAppButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.WhatsAppButton.Appearance.Options.UseFont = True
        Me.WhatsAppButton.ImageOptions.SvgImage = CType(resources.GetObject("WhatsAppButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.WhatsAppButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.WhatsAppButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.WhatsAppButton.Text = "واتساب"
        Me.WhatsAppButton.ToolTip = "إرسال ملف النتيجة الحالية إلى حساب عبر واتساب"
        Me.WhatsAppButton.AccessibleName = "واتساب"
        '
        'TemplatesButton
        '
        Me.TemplatesButton.Name = "TemplatesButton"
        Me.TemplatesButton.Size = New System.Drawing.Size(124, 41)
        Me.TemplatesButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.TemplatesButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.TemplatesButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.TemplatesButton.Appearance.Options.UseFont = True
        Me.TemplatesButton.ImageOptions.SvgImage = CType(resources.GetObject("TemplatesButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.TemplatesButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.TemplatesButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.TemplatesButton.Text = "قوالب المستندات"
        Me.TemplatesButton.ToolTip = "تعديل قوالب طباعة الفواتير والإيصالات"
        Me.TemplatesButton.AccessibleName = "قوالب المستندات"
        '
        'CloseButton
        '
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(124, 41)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CloseButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CloseButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CloseButton.Appearance.Options.UseFont = True
        Me.CloseButton.ImageOptions.SvgImage = CType(resources.GetObject("CloseButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CloseButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.CloseButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.CloseButton.Text = "إغلاق"
        Me.CloseButton.ToolTip = "إغلاق الاستوديو"
        Me.CloseButton.AccessibleName = "إغلاق"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "يجهّز الاستوديو…"
        '
        'FrmSilaStudio
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 680)
        Me.MinimumSize = New System.Drawing.Size(1060, 620)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmSilaStudio"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "التقارير"
        Me.Text = "التقارير | استوديو سيلا"
        CType(Me.ReadyView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReadyGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RevisionsBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LibraryCommands.ResumeLayout(False)
        CType(Me.LibraryView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LibraryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LibraryFavouritesOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LibrarySourceBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LibrarySearchBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LibraryOptions.ResumeLayout(False)
        Me.QueryCommands.ResumeLayout(False)
        CType(Me.QueryBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExplainBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResultChart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChartValuesBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChartCategoryBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChartTypeBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ChartOptions.ResumeLayout(False)
        CType(Me.ResultPivot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PivotOptions.ResumeLayout(False)
        CType(Me.SendMessageBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PhoneBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DeliveryTable.ResumeLayout(False)
        CType(Me.DeliveryGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DeliveryGroup.ResumeLayout(False)
        CType(Me.ResultView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParamDateEdit.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParamDateEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParamPickerEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParamsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParamsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ParametersTable.ResumeLayout(False)
        CType(Me.ParametersGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ParametersGroup.ResumeLayout(False)
        Me.ReadyPage.ResumeLayout(False)
        Me.LibraryPage.ResumeLayout(False)
        Me.QueryPage.ResumeLayout(False)
        Me.ExplainPage.ResumeLayout(False)
        Me.ChartPage.ResumeLayout(False)
        Me.PivotPage.ResumeLayout(False)
        Me.ResultPage.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tabs.ResumeLayout(False)
        Me.ResultHeader.ResumeLayout(False)
        Me.ResultHost.ResumeLayout(False)
        Me.SuggestionsPanel.ResumeLayout(False)
        CType(Me.PromptBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PromptPanel.ResumeLayout(False)
        Me.ChoicesPanel.ResumeLayout(False)
        CType(Me.StepsList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StepIcons, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConversationMemoEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConversationView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConversationGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConversationGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ConversationGroup.ResumeLayout(False)
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplit.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
