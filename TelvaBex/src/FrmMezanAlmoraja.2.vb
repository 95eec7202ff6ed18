Partial Public Class FrmMezanAlmoraja
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Designer Helpers "

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMezanAlmoraja))
        Me.ChSubLedgerByParty = New DevExpress.XtraEditors.CheckEdit()
        '
        'ChSubLedgerByParty
        '
        Me.ChSubLedgerByParty.Name = "ChSubLedgerByParty"
        Me.ChSubLedgerByParty.Properties.Caption = "طي حسب البطاقة"
        Me.ChSubLedgerByParty.Properties.AutoHeight = False
        Me.ChSubLedgerByParty.Visible = False
        '
        'FrmMezanAlmoraja
        '
        Me.SuspendLayout()
        Me.Name = "FrmMezanAlmoraja"
        Me.Text = "ميزان المراجعة"
        Me.Tag = "المحاسبة المالية"
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(1280, 820)
        Me.MinimumSize = New System.Drawing.Size(850, 480)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.KeyPreview = True
        Me.Padding = New System.Windows.Forms.Padding(8)
        '
        'RootLayout
        '
        Me.RootLayout = New System.Windows.Forms.TableLayoutPanel() With {.Name = "RootLayout", .Dock = System.Windows.Forms.DockStyle.Fill, .ColumnCount = 1, .RowCount = 2, .RightToLeft = System.Windows.Forms.RightToLeft.Yes, .Margin = New System.Windows.Forms.Padding(0)}
        Me.RootLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 306.0!))
        Me.RootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'HeaderScroll
        '
        Me.HeaderScroll = New DevExpress.XtraEditors.XtraScrollableControl() With {.Name = "HeaderScroll", .Dock = System.Windows.Forms.DockStyle.Fill, .AutoScroll = True, .Margin = New System.Windows.Forms.Padding(0)}
        '
        'HeaderLayout
        '
        Me.HeaderLayout = New System.Windows.Forms.TableLayoutPanel() With {.Name = "HeaderLayout", .Dock = System.Windows.Forms.DockStyle.Top, .Height = 306, .ColumnCount = 1, .RowCount = 4, .RightToLeft = System.Windows.Forms.RightToLeft.Yes, .Margin = New System.Windows.Forms.Padding(0)}
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 122.0!))
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.HeaderScroll.Controls.Add(Me.HeaderLayout)
        Me.RootLayout.Controls.Add(Me.HeaderScroll, 0, 0)
        '
        'HeaderPanel
        '
        Me.HeaderPanel = New DevExpress.XtraEditors.PanelControl() With {.Name = "HeaderPanel", .Dock = System.Windows.Forms.DockStyle.Fill, .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder, .Margin = New System.Windows.Forms.Padding(4, 0, 4, 4)}
        Me.HeaderIcon = New DevExpress.XtraEditors.SvgImageBox() With {.Name = "HeaderIcon", .Dock = System.Windows.Forms.DockStyle.Right, .Width = 40, .SizeMode = DevExpress.XtraEditors.SvgImageSizeMode.Stretch, .SvgImage = CType(resources.GetObject("HeaderIcon.SvgImage"), DevExpress.Utils.Svg.SvgImage)}
        Me.HeaderIcon.TabStop = False
        Me.HeaderTitle = New DevExpress.XtraEditors.LabelControl() With {.Name = "HeaderTitle", .Text = "ميزان المراجعة", .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal, .Dock = System.Windows.Forms.DockStyle.Fill}
        Me.HeaderTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderTitle.Appearance.Options.UseFont = True
        Me.HeaderTitle.Appearance.Options.UseTextOptions = True
        Me.HeaderTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.HeaderTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderPanel.Controls.Add(Me.HeaderTitle)
        Me.HeaderPanel.Controls.Add(Me.HeaderIcon)
        Me.HeaderLayout.Controls.Add(Me.HeaderPanel, 0, 0)
        '
        'ScopeGroup
        '
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl() With {.Name = "ScopeGroup", .Text = "نطاق ميزان المراجعة", .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4)}
        DesignerGroupFont(Me.ScopeGroup)
        '
        'FilterTable
        '
        Me.FilterTable = New System.Windows.Forms.TableLayoutPanel() With {.Name = "FilterTable", .Dock = System.Windows.Forms.DockStyle.Fill, .ColumnCount = 5, .RowCount = 2, .Padding = New System.Windows.Forms.Padding(4, 0, 4, 0), .RightToLeft = System.Windows.Forms.RightToLeft.Yes}
        For Each columnWidth As Single In New Single() {27.0!, 23.0!, 16.0!, 16.0!, 18.0!}
            Me.FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, columnWidth))
        Next
        Me.FilterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.FilterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        '
        'TreeName
        '
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "TreeName", .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4, 0, 4, 0), .ToolTip = "اختيار الحساب أو المجموعة من دليل الحسابات"}
        '
        'TreeCostName
        '
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit() With {.Name = "TreeCostName", .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4, 0, 4, 0), .ToolTip = "اختيار مركز التكلفة ضمن صلاحيات المستخدم"}
        DesignerLookup(Me.TreeName, resources, "TreeName.Lookup.SvgImage")
        DesignerLookup(Me.TreeCostName, resources, "TreeCostName.Lookup.SvgImage")
        '
        'FromDate
        '
        Me.FromDate = New DevExpress.XtraEditors.DateEdit() With {.Name = "FromDate", .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4, 0, 4, 0), .ToolTip = "بداية الفترة المحاسبية"}
        '
        'ToDate
        '
        Me.ToDate = New DevExpress.XtraEditors.DateEdit() With {.Name = "ToDate", .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4, 0, 4, 0), .ToolTip = "نهاية الفترة المحاسبية"}
        DesignerDate(Me.FromDate)
        DesignerDate(Me.ToDate)
        '
        'MezanType
        '
        Me.MezanType = New DevExpress.XtraEditors.ImageComboBoxEdit() With {.Name = "MezanType", .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4, 0, 4, 0), .ToolTip = "طريقة عرض النتيجة المحمّلة دون إعادة البحث"}
        Me.MezanType.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        '
        'DisplayModeIcons
        '
        Me.DisplayModeIcons = New DevExpress.Utils.SvgImageCollection(components)
        Me.DisplayModeIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.DisplayModeIcons.Add("detail", CType(resources.GetObject("MezanType.Detail.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.DisplayModeIcons.Add("grouped", CType(resources.GetObject("MezanType.Grouped.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.DisplayModeIcons.Add("combined", CType(resources.GetObject("MezanType.Combined.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.MezanType.Properties.SmallImages = Me.DisplayModeIcons
        Me.MezanType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MezanType.Properties.AutoHeight = False
        Me.MezanType.Properties.Buttons.Clear()
        Me.MezanType.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown))
        Me.MezanType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تفصيلي", 0, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تجميعي", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مشترك", 2, 2)})
        DesignerEditorAlignment(Me.MezanType.Properties.Appearance, 10.0!)
        DesignerEditorAlignment(Me.MezanType.Properties.AppearanceDropDown, 10.0!)
        Dim captionEditors As System.Windows.Forms.Control() = {Me.TreeName, Me.TreeCostName, Me.FromDate, Me.ToDate, Me.MezanType}
        Dim captions As String() = {"الحساب / المجموعة :", "مركز التكلفة :", "من تاريخ :", "إلى تاريخ :", "طريقة العرض :"}
        For index As Integer = 0 To captionEditors.Length - 1
            Dim caption As DevExpress.XtraEditors.LabelControl = DesignerLabel("FilterCaption" & index, captions(index), 10.0!, False)
            caption.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
            Me.FilterTable.Controls.Add(caption, index, 0)
            Me.FilterTable.Controls.Add(captionEditors(index), index, 1)
        Next
        '
        'ScopeOptionsPanel
        '
        Me.ScopeOptionsPanel = New DevExpress.XtraEditors.PanelControl() With {.Name = "ScopeOptionsPanel", .Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 28, .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder, .Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)}
        '
        'ChFullLoadedScope
        '
        Me.ChFullLoadedScope = New DevExpress.XtraEditors.CheckEdit() With {.Name = "ChFullLoadedScope", .Text = "كامل النطاق المحمّل", .Dock = System.Windows.Forms.DockStyle.Right, .Width = 215, .ToolTip = "تجاوز تصفية الجدول فقط، مع استمرار حدود الحساب ومركز التكلفة والصلاحيات"}
        Me.ChFullLoadedScope.Properties.AutoHeight = False
        Me.ChFullLoadedScope.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        DesignerEditorAlignment(Me.ChFullLoadedScope.Properties.Appearance, 10.0!)
        '
        'ChSubLedgerCollapse
        '
        Me.ChSubLedgerCollapse = New DevExpress.XtraEditors.CheckEdit() With {.Name = "ChSubLedgerCollapse", .Text = "طي الأستاذ المساعد", .Dock = System.Windows.Forms.DockStyle.Right, .Width = 200, .Visible = False, .ToolTip = "عرض كل حساب إجمالي سطرًا واحدًا بدل حساباته التحليلية؛ تُجمع الأرصدة المدينة والدائنة دون مقاصة فتبقى الإجماليات كما هي"}
        Me.ChSubLedgerCollapse.Properties.AutoHeight = False
        Me.ChSubLedgerCollapse.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        DesignerEditorAlignment(Me.ChSubLedgerCollapse.Properties.Appearance, 10.0!)
        Me.ScopeOptionsPanel.Controls.Add(Me.ChSubLedgerCollapse)
        Me.ScopeOptionsPanel.Controls.Add(Me.ChFullLoadedScope)
        Me.ScopeGroup.Controls.Add(Me.FilterTable)
        Me.ScopeGroup.Controls.Add(Me.ScopeOptionsPanel)
        Me.HeaderLayout.Controls.Add(Me.ScopeGroup, 0, 1)
        '
        'TreeID, TreeCostID, TreeParentLevel
        '
        Me.TreeID = New DevExpress.XtraEditors.TextEdit() With {.Name = "TreeID", .Visible = False, .Enabled = False}
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit() With {.Name = "TreeCostID", .Visible = False, .Enabled = False}
        Me.TreeParentLevel = New DevExpress.XtraEditors.TextEdit() With {.Name = "TreeParentLevel", .Visible = False, .Enabled = False}
        Me.ScopeGroup.Controls.AddRange(New System.Windows.Forms.Control() {Me.TreeID, Me.TreeCostID, Me.TreeParentLevel})
        '
        'MetricsLayout
        '
        Me.MetricsLayout = New System.Windows.Forms.TableLayoutPanel() With {.Name = "MetricsLayout", .Dock = System.Windows.Forms.DockStyle.Fill, .ColumnCount = 4, .RowCount = 1, .RightToLeft = System.Windows.Forms.RightToLeft.Yes, .Margin = New System.Windows.Forms.Padding(0)}
        For columnIndex As Integer = 0 To 3
            Me.MetricsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Next
        Me.ValueOpening = DesignerLabel("ValueOpening", "مدين —" & vbCrLf & "دائن —", 10.5!, True)
        Me.ValueMovement = DesignerLabel("ValueMovement", "مدين —" & vbCrLf & "دائن —", 10.5!, True)
        Me.ValueClosing = DesignerLabel("ValueClosing", "مدين —" & vbCrLf & "دائن —", 10.5!, True)
        Me.ValueAccounts = DesignerLabel("ValueAccounts", "لم يتم تحميل البيانات", 10.5!, True)
        Me.DifferenceOpening = DesignerLabel("DifferenceOpening", "—", 9.0!, False)
        Me.DifferenceMovement = DesignerLabel("DifferenceMovement", "—", 9.0!, False)
        Me.DifferenceClosing = DesignerLabel("DifferenceClosing", "—", 9.0!, False)
        Me.QualityLabel = DesignerLabel("QualityLabel", "—", 9.0!, False)
        Dim metricCaptions As String() = {"رصيد البداية", "حركة الفترة", "الرصيد النهائي", "الحسابات المشمولة"}
        Dim metricValues As DevExpress.XtraEditors.LabelControl() = {Me.ValueOpening, Me.ValueMovement, Me.ValueClosing, Me.ValueAccounts}
        Dim metricDifferences As DevExpress.XtraEditors.LabelControl() = {Me.DifferenceOpening, Me.DifferenceMovement, Me.DifferenceClosing, Me.QualityLabel}
        For metricIndex As Integer = 0 To 3
            Dim metricGroup As DevExpress.XtraEditors.GroupControl = New DevExpress.XtraEditors.GroupControl() With {.Name = "MetricGroup" & metricIndex, .Text = metricCaptions(metricIndex), .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4)}
            DesignerGroupFont(metricGroup)
            metricDifferences(metricIndex).Dock = System.Windows.Forms.DockStyle.Bottom
            metricDifferences(metricIndex).Height = 24
            metricGroup.Controls.Add(metricValues(metricIndex))
            metricGroup.Controls.Add(metricDifferences(metricIndex))
            Me.MetricsLayout.Controls.Add(metricGroup, metricIndex, 0)
        Next
        Me.HeaderLayout.Controls.Add(Me.MetricsLayout, 0, 2)
        '
        'ScopeLabel
        '
        Me.ScopeLabel = DesignerLabel("ScopeLabel", "حدد الفترة ثم اضغط عرض الميزان", 9.5!, False)
        Me.ScopeLabel.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.HeaderLayout.Controls.Add(Me.ScopeLabel, 0, 3)
        '
        'Tabs
        '
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl() With {.Name = "Tabs", .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4)}
        Me.Tabs.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        DesignerEditorAlignment(Me.Tabs.AppearancePage.Header, 10.0!)
        DesignerEditorAlignment(Me.Tabs.AppearancePage.HeaderActive, 10.0!)
        DesignerEditorAlignment(Me.Tabs.AppearancePage.HeaderHotTracked, 10.0!)
        Me.BalanceTab = New DevExpress.XtraTab.XtraTabPage() With {.Name = "BalanceTab", .Text = "الميزان"}
        Me.AnalysisTab = New DevExpress.XtraTab.XtraTabPage() With {.Name = "AnalysisTab", .Text = "التحليل"}
        Me.PreviewTab = New DevExpress.XtraTab.XtraTabPage() With {.Name = "PreviewTab", .Text = "معاينة الطباعة"}
        For Each tabPage As DevExpress.XtraTab.XtraTabPage In New DevExpress.XtraTab.XtraTabPage() {Me.BalanceTab, Me.AnalysisTab, Me.PreviewTab}
            tabPage.ImageOptions.SvgImage = CType(resources.GetObject(tabPage.Name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
            tabPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Next
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.BalanceTab, Me.AnalysisTab, Me.PreviewTab})
        Me.RootLayout.Controls.Add(Me.Tabs, 0, 1)
        '
        'SearchPanel
        '
        Me.SearchPanel = New DevExpress.XtraEditors.PanelControl() With {.Name = "SearchPanel", .Dock = System.Windows.Forms.DockStyle.Top, .Height = 45, .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder, .Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)}
        Me.SearchCaption = DesignerLabel("SearchCaption", "بحث داخل النتيجة :", 10.0!, False)
        Me.SearchCaption.Dock = System.Windows.Forms.DockStyle.Right
        Me.SearchCaption.Width = 150
        Me.SearchText = New DevExpress.XtraEditors.TextEdit() With {.Name = "SearchText", .Dock = System.Windows.Forms.DockStyle.Fill, .ToolTip = "البحث في رقم الحساب أو اسمه أو اسم مجموعته"}
        Me.SearchText.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.SearchText.Properties.AutoHeight = False
        Me.SearchText.Properties.NullValuePrompt = "رقم الحساب أو اسمه؛ المخرجات تتبع التصفية الحالية"
        DesignerEditorAlignment(Me.SearchText.Properties.Appearance, 10.0!)
        Me.BtnClear = DesignerCommand("BtnClear", "مسح البحث والتصفية", resources)
        Me.BtnClear.Dock = System.Windows.Forms.DockStyle.Left
        Me.SearchPanel.Controls.Add(Me.SearchText)
        Me.SearchPanel.Controls.Add(Me.SearchCaption)
        Me.SearchPanel.Controls.Add(Me.BtnClear)
        '
        'GridControl1
        '
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl() With {.Name = "GridControl1", .Dock = System.Windows.Forms.DockStyle.Fill}
        Me.GridControl1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.GridView1 = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridView(Me.GridControl1) With {.Name = "GridView1"}
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.Add(Me.GridView1)
        DesignerGrid(Me.GridView1, False, True)
        Me.GridView1.OptionsView.ShowBands = True
        DesignerEditorAlignment(Me.GridView1.Appearance.BandPanel, 10.0!)
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsFind.FindFilterColumns = "TreeNum;TreeName"
        Me.GridView1.OptionsFind.AllowFindPanel = False
        Me.GridView1.OptionsView.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.VisibleAlways
        Dim accountBand As DevExpress.XtraGrid.Views.BandedGrid.GridBand = New DevExpress.XtraGrid.Views.BandedGrid.GridBand() With {.Name = "AccountBand", .Caption = "الحساب", .Width = 400}
        Me.GridView1.Bands.Add(accountBand)
        DesignerBandColumn(accountBand, "TreeNum", "رقم الحساب", 120)
        Dim accountNameColumn As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = DesignerBandColumn(accountBand, "TreeName", "اسم الحساب", 280)
        Me.AccountMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit() With {.ReadOnly = True, .WordWrap = True}
        DesignerEditorAlignment(Me.AccountMemo.Appearance, 10.0!)
        Me.GridControl1.RepositoryItems.Add(Me.AccountMemo)
        accountNameColumn.ColumnEdit = Me.AccountMemo
        For Each bandDefinition As String In New String() {"رصيد البداية|ma1|da1", "حركة الفترة|ma|da", "الرصيد النهائي|ma2|da2"}
            Dim bandParts As String() = bandDefinition.Split("|"c)
            Dim amountBand As DevExpress.XtraGrid.Views.BandedGrid.GridBand = New DevExpress.XtraGrid.Views.BandedGrid.GridBand() With {.Name = "Band" & bandParts(1), .Caption = bandParts(0), .Width = 224}
            Me.GridView1.Bands.Add(amountBand)
            For partIndex As Integer = 1 To 2
                Dim amountColumn As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = DesignerBandColumn(amountBand, bandParts(partIndex), If(partIndex = 1, "مدين", "دائن"), 112)
                amountColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                amountColumn.DisplayFormat.FormatString = "n3"
                amountColumn.Summary.Add(DevExpress.Data.SummaryItemType.Sum, bandParts(partIndex), "{0:n3}")
                Me.GridView1.GroupSummary.Add(New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, bandParts(partIndex), amountColumn, "{0:n3}"))
            Next
        Next
        Dim groupColumn As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn() With {.Name = "colGroupID", .FieldName = "TreeID_3", .Caption = "المجموعة", .Visible = False}
        groupColumn.OptionsColumn.ShowInCustomizationForm = False
        Me.GridView1.Columns.Add(groupColumn)
        Me.BalanceTab.Controls.Add(Me.GridControl1)
        Me.BalanceTab.Controls.Add(Me.SearchPanel)
        '
        'AnalysisLayout
        '
        Me.AnalysisLayout = New System.Windows.Forms.TableLayoutPanel() With {.Name = "AnalysisLayout", .Dock = System.Windows.Forms.DockStyle.Fill, .ColumnCount = 3, .RowCount = 2, .RightToLeft = System.Windows.Forms.RightToLeft.Yes}
        For columnIndex As Integer = 0 To 2
            Me.AnalysisLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333332!))
        Next
        Me.AnalysisLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        Me.AnalysisLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        '
        'ChartTrialBalance
        '
        Me.ChartTrialBalance = New DevExpress.XtraCharts.ChartControl() With {.Name = "ChartTrialBalance", .Dock = System.Windows.Forms.DockStyle.Fill}
        CType(Me.ChartTrialBalance, System.ComponentModel.ISupportInitialize).BeginInit()
        Dim trialDiagram As DevExpress.XtraCharts.XYDiagram = New DevExpress.XtraCharts.XYDiagram()
        trialDiagram.AxisX.Visibility = DevExpress.Utils.DefaultBoolean.True
        trialDiagram.AxisX.Label.Visible = True
        trialDiagram.AxisX.Label.TextPattern = "{A}"
        trialDiagram.AxisX.Label.Angle = 0
        trialDiagram.AxisX.Label.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        trialDiagram.AxisY.Label.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        trialDiagram.AxisY.Label.TextPattern = "{V:n0}"
        trialDiagram.AxisX.QualitativeScaleOptions.AutoGrid = False
        trialDiagram.AxisX.VisibleInPanesSerializable = "-1"
        trialDiagram.AxisY.VisibleInPanesSerializable = "-1"
        Me.ChartTrialBalance.Diagram = trialDiagram
        Me.ChartTrialBalance.Legend.Visibility = DevExpress.Utils.DefaultBoolean.True
        Me.ChartTrialBalance.Legend.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.DebitSeries = New DevExpress.XtraCharts.Series("مدين", DevExpress.XtraCharts.ViewType.Bar)
        Me.CreditSeries = New DevExpress.XtraCharts.Series("دائن", DevExpress.XtraCharts.ViewType.Bar)
        Me.DebitSeries.ArgumentScaleType = DevExpress.XtraCharts.ScaleType.Qualitative
        Me.CreditSeries.ArgumentScaleType = DevExpress.XtraCharts.ScaleType.Qualitative
        Me.ChartTrialBalance.Series.AddRange(New DevExpress.XtraCharts.Series() {Me.DebitSeries, Me.CreditSeries})
        CType(Me.ChartTrialBalance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AnalysisLayout.Controls.Add(Me.ChartTrialBalance, 0, 0)
        Me.AnalysisLayout.SetColumnSpan(Me.ChartTrialBalance, 3)
        '
        'Rank grids
        '
        Me.RankDebitGrid = New DevExpress.XtraGrid.GridControl() With {.Name = "RankDebitGrid", .Dock = System.Windows.Forms.DockStyle.Fill}
        Me.RankCreditGrid = New DevExpress.XtraGrid.GridControl() With {.Name = "RankCreditGrid", .Dock = System.Windows.Forms.DockStyle.Fill}
        Me.RankMovementGrid = New DevExpress.XtraGrid.GridControl() With {.Name = "RankMovementGrid", .Dock = System.Windows.Forms.DockStyle.Fill}
        Me.RankDebitView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.RankDebitGrid) With {.Name = "RankDebitView"}
        Me.RankCreditView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.RankCreditGrid) With {.Name = "RankCreditView"}
        Me.RankMovementView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.RankMovementGrid) With {.Name = "RankMovementView"}
        Dim rankGrids As DevExpress.XtraGrid.GridControl() = {Me.RankDebitGrid, Me.RankCreditGrid, Me.RankMovementGrid}
        Dim rankViews As DevExpress.XtraGrid.Views.Grid.GridView() = {Me.RankDebitView, Me.RankCreditView, Me.RankMovementView}
        Dim rankCaptions As String() = {"أكبر عشرة أرصدة مدينة", "أكبر عشرة أرصدة دائنة", "أكثر عشرة حسابات حركة"}
        For rankIndex As Integer = 0 To 2
            DesignerRank(rankGrids(rankIndex), rankViews(rankIndex))
            Dim rankGroup As DevExpress.XtraEditors.GroupControl = New DevExpress.XtraEditors.GroupControl() With {.Name = "RankGroup" & rankIndex, .Text = rankCaptions(rankIndex), .Dock = System.Windows.Forms.DockStyle.Fill, .Margin = New System.Windows.Forms.Padding(4)}
            DesignerGroupFont(rankGroup)
            rankGroup.Controls.Add(rankGrids(rankIndex))
            Me.AnalysisLayout.Controls.Add(rankGroup, rankIndex, 1)
        Next
        Me.AnalysisTab.Controls.Add(Me.AnalysisLayout)
        '
        'PreviewViewer
        '
        Me.PreviewViewer = New DevExpress.XtraPrinting.Preview.DocumentViewer() With {.Name = "PreviewViewer", .Dock = System.Windows.Forms.DockStyle.Fill}
        Me.PreviewCommandsPanel = New DevExpress.XtraEditors.PanelControl() With {.Name = "PreviewCommandsPanel", .Dock = System.Windows.Forms.DockStyle.Top, .Height = 45, .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder, .Padding = New System.Windows.Forms.Padding(2)}
        Me.BtnZoomIn = DesignerCommand("BtnZoomIn", "تكبير +", resources)
        Me.BtnZoomOut = DesignerCommand("BtnZoomOut", "تصغير −", resources)
        Me.BtnFind = DesignerCommand("BtnFind", "بحث في التقرير", resources)
        Me.BtnFirst = DesignerCommand("BtnFirst", "الصفحة الأولى", resources)
        Me.BtnPrevious = DesignerCommand("BtnPrevious", "الصفحة السابقة", resources)
        Me.BtnNext = DesignerCommand("BtnNext", "الصفحة التالية", resources)
        Me.BtnLast = DesignerCommand("BtnLast", "الصفحة الأخيرة", resources)
        For Each previewButton As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {Me.BtnZoomIn, Me.BtnZoomOut, Me.BtnFind, Me.BtnFirst, Me.BtnPrevious, Me.BtnNext, Me.BtnLast}
            previewButton.Dock = System.Windows.Forms.DockStyle.Right
            Me.PreviewCommandsPanel.Controls.Add(previewButton)
        Next
        Me.PreviewTab.Controls.Add(Me.PreviewViewer)
        Me.PreviewTab.Controls.Add(Me.PreviewCommandsPanel)
        '
        'FooterCommands
        '
        Me.FooterCommands = New DevExpress.XtraEditors.PanelControl() With {.Name = "FooterCommands", .Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 45, .Padding = New System.Windows.Forms.Padding(2), .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder}
        Me.BtnSearch = DesignerCommand("BtnSearch", "عرض الميزان (F11)", resources)
        Me.BtnPreview = DesignerCommand("BtnPreview", "معاينة ميزان المراجعة", resources)
        Me.BtnPrint = DesignerCommand("BtnPrint", "اختيار الطابعة (F12)", resources)
        Me.BtnPdf = DesignerCommand("BtnPdf", "تصدير PDF", resources)
        Me.BtnExcel = DesignerCommand("BtnExcel", "تصدير Excel", resources)
        Me.BtnDetails = DesignerCommand("BtnDetails", "تفاصيل حركة الحساب", resources)
        Me.BtnNew = DesignerCommand("BtnNew", "إعادة ضبط (F1)", resources)
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnReset.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FooterHint = DesignerLabel("FooterHint", "F11 عرض الميزان   •   F12 طباعة   •   F1 إعادة ضبط", 9.5!, False)
        Me.FooterCommands.Controls.Add(Me.FooterHint)
        For Each footerButton As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {Me.BtnNew, Me.BtnDetails, Me.BtnExcel, Me.BtnPdf, Me.BtnPrint, Me.BtnPreview, Me.BtnSearch}
            footerButton.Dock = System.Windows.Forms.DockStyle.Right
            Me.FooterCommands.Controls.Add(footerButton)
        Next
        Me.Controls.Add(Me.RootLayout)
        Me.Controls.Add(Me.FooterCommands)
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
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutMezanType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChFullLoadedScope = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChSubLedgerCollapse = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutChSubLedgerByParty = New DevExpress.XtraLayout.LayoutControlItem()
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
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutMezanType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChFullLoadedScope, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChSubLedgerCollapse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutChSubLedgerByParty, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        'ProjectName
        '
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Properties.Buttons.Clear()
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.Size = New System.Drawing.Size(158, 22)
        Me.ProjectName.ToolTip = "فلتر المشروع: فارغ = كل المشاريع. الميزان المقيّد بمشروع ميزان جزئي"
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        '
        'ProjectID
        '
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectID.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.Visible = False
        Me.ProjectID.TabStop = False
        Me.ScopeGroup.Controls.Add(Me.ProjectID)
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        '
        'BranchName
        '
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Properties.Buttons.Clear()
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchName.Size = New System.Drawing.Size(158, 22)
        Me.BranchName.ToolTip = "فلتر الفرع: فارغ = كل الفروع لمن يملك ذلك، وإلا فرع الجلسة. الفرع الرئيسي يشمل ا" &
    "لقيود القديمة بلا فرع"
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        '
        'BranchID
        '
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchID.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.Visible = False
        Me.BranchID.TabStop = False
        Me.ScopeGroup.Controls.Add(Me.BranchID)
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'TreeName
        '
        Me.ReportFilterLayout.Controls.Add(Me.TreeName)
        Me.TreeName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeName.TabIndex = 0
        DirectCast(Me.TreeName, DevExpress.XtraEditors.TextEdit).TabStop = True
        '
        'ReportLayoutTreeName
        '
        Me.ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        Me.ReportLayoutTreeName.Control = Me.TreeName
        Me.ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.Text = "الحساب / المجموعة :"
        Me.ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTreeName.TextToControlDistance = 6
        Me.ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeName.TextSize = New System.Drawing.Size(115, 18)
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeName.ToolTip = "الحساب / المجموعة"
        Me.TreeName.Visible = True
        '
        'FromDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 1
        DirectCast(Me.FromDate, DevExpress.XtraEditors.TextEdit).TabStop = True
        '
        'ReportLayoutFromDate
        '
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.FromDate.ToolTip = "من تاريخ"
        Me.FromDate.Visible = True
        '
        'ToDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToDate.TabIndex = 2
        DirectCast(Me.ToDate, DevExpress.XtraEditors.TextEdit).TabStop = True
        '
        'ReportLayoutToDate
        '
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ToDate.Visible = True
        '
        'MezanType
        '
        Me.ReportFilterLayout.Controls.Add(Me.MezanType)
        Me.MezanType.Dock = System.Windows.Forms.DockStyle.None
        Me.MezanType.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MezanType.TabIndex = 3
        DirectCast(Me.MezanType, DevExpress.XtraEditors.TextEdit).TabStop = True
        '
        'ReportLayoutMezanType
        '
        Me.ReportLayoutMezanType.Name = "ReportLayoutMezanType"
        Me.ReportLayoutMezanType.Control = Me.MezanType
        Me.ReportLayoutMezanType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutMezanType.Text = "طريقة العرض :"
        Me.ReportLayoutMezanType.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutMezanType.TextToControlDistance = 6
        Me.ReportLayoutMezanType.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutMezanType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutMezanType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutMezanType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutMezanType.TextSize = New System.Drawing.Size(88, 18)
        Me.MezanType.Properties.Appearance.Options.UseTextOptions = True
        Me.MezanType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MezanType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutMezanType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutMezanType.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutMezanType.OptionsTableLayoutItem.ColumnIndex = 3
        Me.MezanType.ToolTip = "طريقة العرض"
        Me.MezanType.Visible = True
        '
        'BtnReportFilters
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 4
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        '
        'ReportLayoutFilterButton
        '
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 4
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTreeName, Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutMezanType, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        '
        'ReportAdvancedSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 5
        '
        'ReportLayoutSummary
        '
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "نطاق الميزان"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'TreeCostName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        Me.TreeCostName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TreeCostName.TabIndex = 0
        DirectCast(Me.TreeCostName, DevExpress.XtraEditors.TextEdit).TabStop = True
        '
        'ReportLayoutTreeCostName
        '
        Me.ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        Me.ReportLayoutTreeCostName.Control = Me.TreeCostName
        Me.ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutTreeCostName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutTreeCostName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        Me.ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutTreeCostName.TextToControlDistance = 6
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.TreeCostName.ToolTip = "مركز التكلفة"
        Me.TreeCostName.Visible = True
        '
        'ProjectName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ProjectName)
        Me.ProjectName.Dock = System.Windows.Forms.DockStyle.None
        Me.ProjectName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ProjectName.TabIndex = 1
        DirectCast(Me.ProjectName, DevExpress.XtraEditors.TextEdit).TabStop = True
        '
        'ReportLayoutProjectName
        '
        Me.ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        Me.ReportLayoutProjectName.Control = Me.ProjectName
        Me.ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutProjectName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutProjectName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutProjectName.Text = "المشروع :"
        Me.ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutProjectName.TextToControlDistance = 6
        Me.ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutProjectName.TextSize = New System.Drawing.Size(88, 18)
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ProjectName.ToolTip = "المشروع"
        Me.ProjectName.Visible = True
        '
        'BranchName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.BranchName)
        Me.BranchName.Dock = System.Windows.Forms.DockStyle.None
        Me.BranchName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BranchName.TabIndex = 2
        DirectCast(Me.BranchName, DevExpress.XtraEditors.TextEdit).TabStop = True
        '
        'ReportLayoutBranchName
        '
        Me.ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        Me.ReportLayoutBranchName.Control = Me.BranchName
        Me.ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutBranchName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutBranchName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutBranchName.Text = "الفرع :"
        Me.ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutBranchName.TextToControlDistance = 6
        Me.ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutBranchName.TextSize = New System.Drawing.Size(88, 18)
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 2
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.BranchName.ToolTip = "الفرع"
        Me.BranchName.Visible = True
        '
        'ChFullLoadedScope
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ChFullLoadedScope)
        Me.ChFullLoadedScope.Dock = System.Windows.Forms.DockStyle.None
        Me.ChFullLoadedScope.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ChFullLoadedScope.TabIndex = 3
        DirectCast(Me.ChFullLoadedScope, DevExpress.XtraEditors.BaseEdit).TabStop = True
        '
        'ReportLayoutChFullLoadedScope
        '
        Me.ReportLayoutChFullLoadedScope.Name = "ReportLayoutChFullLoadedScope"
        Me.ReportLayoutChFullLoadedScope.Control = Me.ChFullLoadedScope
        Me.ReportLayoutChFullLoadedScope.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChFullLoadedScope.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChFullLoadedScope.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChFullLoadedScope.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChFullLoadedScope.Text = "كامل النطاق المحمّل :"
        Me.ReportLayoutChFullLoadedScope.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChFullLoadedScope.TextVisible = False
        Me.ChFullLoadedScope.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChFullLoadedScope.Properties.Caption = "كامل النطاق المحمّل"
        DirectCast(Me.ChFullLoadedScope.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        DirectCast(Me.ChFullLoadedScope.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        DirectCast(Me.ChFullLoadedScope.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).AutoWidth = False
        Me.ReportLayoutChFullLoadedScope.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChFullLoadedScope.OptionsTableLayoutItem.RowIndex = 3
        Me.ReportLayoutChFullLoadedScope.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ChFullLoadedScope.ToolTip = "كامل النطاق المحمّل"
        '
        'ChSubLedgerCollapse
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ChSubLedgerCollapse)
        Me.ChSubLedgerCollapse.Dock = System.Windows.Forms.DockStyle.None
        Me.ChSubLedgerCollapse.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ChSubLedgerCollapse.TabIndex = 4
        DirectCast(Me.ChSubLedgerCollapse, DevExpress.XtraEditors.BaseEdit).TabStop = True
        '
        'ReportLayoutChSubLedgerCollapse
        '
        Me.ReportLayoutChSubLedgerCollapse.Name = "ReportLayoutChSubLedgerCollapse"
        Me.ReportLayoutChSubLedgerCollapse.Control = Me.ChSubLedgerCollapse
        Me.ReportLayoutChSubLedgerCollapse.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChSubLedgerCollapse.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChSubLedgerCollapse.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChSubLedgerCollapse.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChSubLedgerCollapse.Text = "طي الأستاذ المساعد :"
        Me.ReportLayoutChSubLedgerCollapse.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChSubLedgerCollapse.TextVisible = False
        Me.ChSubLedgerCollapse.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChSubLedgerCollapse.Properties.Caption = "طي الأستاذ المساعد"
        DirectCast(Me.ChSubLedgerCollapse.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        DirectCast(Me.ChSubLedgerCollapse.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        DirectCast(Me.ChSubLedgerCollapse.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).AutoWidth = False
        Me.ReportLayoutChSubLedgerCollapse.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChSubLedgerCollapse.OptionsTableLayoutItem.RowIndex = 4
        Me.ReportLayoutChSubLedgerCollapse.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutChSubLedgerCollapse.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ChSubLedgerCollapse.ToolTip = "طي الأستاذ المساعد"
        '
        'ChSubLedgerByParty
        '
        Me.ReportDrawerLayout.Controls.Add(Me.ChSubLedgerByParty)
        Me.ChSubLedgerByParty.Dock = System.Windows.Forms.DockStyle.None
        Me.ChSubLedgerByParty.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ChSubLedgerByParty.TabIndex = 5
        DirectCast(Me.ChSubLedgerByParty, DevExpress.XtraEditors.BaseEdit).TabStop = True
        '
        'ReportLayoutChSubLedgerByParty
        '
        Me.ReportLayoutChSubLedgerByParty.Name = "ReportLayoutChSubLedgerByParty"
        Me.ReportLayoutChSubLedgerByParty.Control = Me.ChSubLedgerByParty
        Me.ReportLayoutChSubLedgerByParty.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutChSubLedgerByParty.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutChSubLedgerByParty.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutChSubLedgerByParty.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutChSubLedgerByParty.Text = "طي حسب البطاقة :"
        Me.ReportLayoutChSubLedgerByParty.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutChSubLedgerByParty.TextVisible = False
        Me.ChSubLedgerByParty.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChSubLedgerByParty.Properties.Caption = "طي حسب البطاقة"
        DirectCast(Me.ChSubLedgerByParty.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        DirectCast(Me.ChSubLedgerByParty.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        DirectCast(Me.ChSubLedgerByParty.Properties, DevExpress.XtraEditors.Repository.BaseRepositoryItemCheckEdit).AutoWidth = False
        Me.ReportLayoutChSubLedgerByParty.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutChSubLedgerByParty.OptionsTableLayoutItem.RowIndex = 5
        Me.ReportLayoutChSubLedgerByParty.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutChSubLedgerByParty.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        Me.ChSubLedgerByParty.ToolTip = "طي حسب البطاقة"
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTreeCostName, Me.ReportLayoutProjectName, Me.ReportLayoutBranchName, Me.ReportLayoutChFullLoadedScope, Me.ReportLayoutChSubLedgerCollapse, Me.ReportLayoutChSubLedgerByParty})
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportDrawerSpace})
        '
        'ReportDrawerLayout
        '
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
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        '
        'ReportDrawerTitle
        '
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BtnPinReportFilters
        '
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
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        '
        'ReportDrawerHeaderLayout
        '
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
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ReportResultsHost.Controls.Add(Me.Tabs)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        Me.ScopeGroup.Visible = False
        Me.ScopeGroup.Dock = System.Windows.Forms.DockStyle.None
        Me.ScopeGroup.Size = New System.Drawing.Size(1, 1)
        Me.HeaderPanel.Visible = False
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.None
        Me.HeaderPanel.Size = New System.Drawing.Size(1, 1)
        Me.HeaderLayout.Controls.Add(Me.ReportFilterLayout, 0, 1)
        Me.ReportFilterLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.RootLayout.Controls.Add(Me.ReportResultsHost, 0, 1)
        Me.ReportResultsHost.Margin = New System.Windows.Forms.Padding(0)
        Me.Controls.SetChildIndex(Me.RootLayout, 0)
        Me.FooterCommands.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        CType(Me.ReportLayoutChSubLedgerByParty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChSubLedgerCollapse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutChFullLoadedScope, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutMezanType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).EndInit()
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
        Me.HeaderLayout.Controls.Remove(Me.ScopeGroup)
        Me.Controls.Add(Me.ScopeGroup)
        Me.HeaderLayout.RowStyles(0).Height = 0.0!
        Me.HeaderLayout.RowStyles(1).SizeType = System.Windows.Forms.SizeType.AutoSize
        Me.HeaderLayout.AutoSize = True
        Me.HeaderLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.RootLayout.RowStyles(0).Height = 206.0!
        Me.ResumeLayout(False)
    End Sub

#End Region

End Class
