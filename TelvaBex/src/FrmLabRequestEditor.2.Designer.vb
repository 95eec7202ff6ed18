Partial Class FrmLabRequestEditor
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabRequestEditor))
        Me.PatientLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RequestLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.SplitContainer()
        Me.TestList = New DevExpress.XtraGrid.GridControl()
        Me.TestView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TestNameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TestStatusColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TestSearchColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TestApproveColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TestApproveCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.TestNameMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.EditorHost = New System.Windows.Forms.Panel()
        Me.GroupedHost = New System.Windows.Forms.Panel()
        Me.GroupedGrid = New DevExpress.XtraGrid.GridControl()
        Me.GroupedView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GColTest = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GColResult = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GColUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GColExpected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GColTestOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GColApprove = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GRepoApprove = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.GRepoText = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.GRepoQualitative = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.GRepoMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.GRepoDate = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.GRepoUnit = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.GroupedPrevious = New DevExpress.XtraEditors.GroupControl()
        Me.GroupedPreviousGrid = New DevExpress.XtraGrid.GridControl()
        Me.GroupedPreviousView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.BtnViewMode = New DevExpress.XtraEditors.CheckButton()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSavePrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCorrect = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFiles = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnApproveAll = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeviceInbox = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TestMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuOpenTemplate = New System.Windows.Forms.ToolStripMenuItem("فتح قالب التحليل")
        Me.MenuRefreshReference = New System.Windows.Forms.ToolStripMenuItem("تحديث المدى المرجعي من القالب")
        Me.MenuCopyPrevious = New System.Windows.Forms.ToolStripMenuItem("نسخ القيمة السابقة")
        CType(Me.Body, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupedGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupedView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupedPrevious, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupedPreviousGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupedPreviousView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.Panel1.SuspendLayout()
        Me.Body.Panel2.SuspendLayout()
        Me.Body.SuspendLayout()
        '
        'PatientLabel
        '
        SilaLabChrome.ConfigureHeader(Me.PatientLabel, "PatientLabel", "المريض")
        '
        'RequestLabel
        '
        SilaLabChrome.ConfigureDescription(Me.RequestLabel, "RequestLabel", "الطلب")
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.Body.Size = New System.Drawing.Size(1130, 560)
        Me.Body.SplitterDistance = 360
        Me.Body.Panel1MinSize = 320
        Me.Body.Panel2MinSize = 470
        Me.Body.Panel1.Padding = New System.Windows.Forms.Padding(8)
        Me.Body.Panel2.Padding = New System.Windows.Forms.Padding(4)
        '
        'TestList
        '
        Me.TestList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TestList.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TestList.MainView = Me.TestView
        Me.TestList.ViewCollection.Add(Me.TestView)
        Me.TestList.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.TestNameMemo, Me.TestApproveCheck})
        '
        'TestView
        '
        Me.TestView.GridControl = Me.TestList
        Me.TestView.OptionsBehavior.Editable = False
        Me.TestView.OptionsBehavior.AutoPopulateColumns = False
        Me.TestList.AllowDrop = True
        Me.TestView.OptionsView.ShowGroupPanel = False
        Me.TestView.OptionsView.ShowIndicator = False
        Me.TestView.OptionsView.RowAutoHeight = True
        Me.TestView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TestView.OptionsFind.AlwaysVisible = True
        Me.TestView.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        Me.TestView.OptionsFind.FindDelay = 250
        Me.TestView.OptionsFind.ShowFindButton = False
        Me.TestView.OptionsFind.ShowClearButton = False
        Me.TestView.OptionsFind.ShowCloseButton = False
        Me.TestView.OptionsFind.FindNullPrompt = "ابحث باسم التحليل أو الكود..."
        Me.TestView.OptionsFind.FindFilterColumns = "DisplayName;SearchText"
        Me.TestView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        '
        'TestApproveColumn
        '
        Me.TestApproveColumn.Name = "TestApproveColumn"
        Me.TestApproveColumn.FieldName = "Approved"
        Me.TestApproveColumn.Caption = "مصادقة"
        Me.TestApproveColumn.AppearanceCell.Options.UseTextOptions = True
        Me.TestApproveColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TestApproveColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.TestApproveColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TestApproveColumn.ToolTip = "علّم لمصادقة كل أسطر التحليل المحفوظة دفعة واحدة؛ الطباعة للمصادق فقط"
        Me.TestApproveColumn.Visible = True
        Me.TestApproveColumn.VisibleIndex = 0
        Me.TestApproveColumn.Width = 58
        Me.TestApproveColumn.OptionsColumn.FixedWidth = True
        Me.TestApproveColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        Me.TestApproveColumn.ColumnEdit = Me.TestApproveCheck
        '
        'TestApproveCheck
        '
        Me.TestApproveCheck.Name = "TestApproveCheck"
        Me.TestApproveCheck.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'TestNameColumn
        '
        Me.TestNameColumn.FieldName = "DisplayName"
        Me.TestNameColumn.Caption = "التحليل"
        Me.TestNameColumn.AppearanceCell.Options.UseTextOptions = True
        Me.TestNameColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TestNameColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.TestNameColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TestNameColumn.Visible = True
        Me.TestNameColumn.VisibleIndex = 1
        Me.TestNameColumn.Width = 218
        Me.TestNameColumn.ColumnEdit = Me.TestNameMemo
        '
        'TestStatusColumn
        '
        Me.TestStatusColumn.FieldName = "StatusText"
        Me.TestStatusColumn.Caption = "الحالة"
        Me.TestStatusColumn.AppearanceCell.Options.UseTextOptions = True
        Me.TestStatusColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TestStatusColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.TestStatusColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TestStatusColumn.Visible = True
        Me.TestStatusColumn.VisibleIndex = 2
        Me.TestStatusColumn.Width = 90
        Me.TestStatusColumn.OptionsColumn.FixedWidth = True
        Me.TestStatusColumn.ColumnEdit = Me.TestNameMemo
        '
        'TestSearchColumn
        '
        Me.TestSearchColumn.FieldName = "SearchText"
        Me.TestSearchColumn.OptionsColumn.ShowInCustomizationForm = False
        Me.TestSearchColumn.OptionsColumn.AllowShowHide = False
        Me.TestSearchColumn.OptionsFilter.AllowFilter = False
        Me.TestView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.TestApproveColumn, Me.TestNameColumn, Me.TestStatusColumn, Me.TestSearchColumn})
        Dim previousFields As String()
        Dim previousCaptions As String()
        Dim previousWidths As Integer()
        Dim menuIcons As String()
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.TestView.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next appearance
        Next column
        Me.TestNameMemo.Appearance.Options.UseTextOptions = True
        Me.TestNameMemo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TestNameMemo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TestNameMemo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        '
        'Body.Panel1
        '
        Me.Body.Panel1.Controls.Add(Me.TestList)
        '
        'EditorHost
        '
        Me.EditorHost.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Body.Panel2
        '
        Me.Body.Panel2.Controls.Add(Me.EditorHost)
        '
        'GroupedHost
        '
        Me.GroupedHost.Name = "GroupedHost"
        Me.GroupedHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupedHost.Visible = False
        '
        'GroupedGrid
        '
        Me.GroupedGrid.Name = "GroupedGrid"
        Me.GroupedGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupedGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupedGrid.MainView = Me.GroupedView
        Me.GroupedGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GroupedView})
        Me.GroupedGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.GRepoText, Me.GRepoQualitative, Me.GRepoMemo, Me.GRepoDate, Me.GRepoUnit, Me.GRepoApprove})
        '
        'GroupedView
        '
        Me.GroupedView.GridControl = Me.GroupedGrid
        Me.GroupedView.OptionsView.ShowGroupPanel = False
        Me.GroupedView.OptionsView.ShowIndicator = False
        Me.GroupedView.OptionsView.RowAutoHeight = True
        Me.GroupedView.OptionsView.ColumnAutoWidth = True
        Me.GroupedView.OptionsView.GroupDrawMode = DevExpress.XtraGrid.Views.Grid.GroupDrawMode.Office
        Me.GroupedView.OptionsBehavior.AutoExpandAllGroups = True
        Me.GroupedView.OptionsBehavior.AutoPopulateColumns = False
        Me.GroupedView.OptionsNavigation.EnterMoveNextColumn = False
        Me.GroupedView.OptionsMenu.EnableGroupRowMenu = False
        Me.GroupedView.OptionsMenu.EnableColumnMenu = False
        Me.GroupedView.OptionsSelection.EnableAppearanceFocusedCell = True
        Me.GroupedView.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupedView.Appearance.GroupRow.Options.UseFont = True
        Me.GroupedView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GroupedView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupedView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GColTest, Me.GColResult, Me.GColUnit, Me.GColExpected, Me.GColTestOrder, Me.GColApprove})
        For Each appearance2 As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.GroupedView.Appearance.HeaderPanel, Me.GroupedView.Appearance.Row, Me.GroupedView.Appearance.FooterPanel, Me.GroupedView.Appearance.GroupFooter}
            appearance2.Options.UseTextOptions = True
            appearance2.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance2.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next appearance2
        Me.GroupedView.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GroupedView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.GroupedView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'GColTest
        '
        Me.GColTest.FieldName = "FieldLabel"
        Me.GColTest.Caption = "Test | التحليل"
        Me.GColTest.Visible = True
        Me.GColTest.VisibleIndex = 0
        Me.GColTest.Width = 240
        Me.GColTest.MinWidth = 210
        Me.GColTest.OptionsColumn.AllowEdit = False
        '
        'GColResult
        '
        Me.GColResult.FieldName = "ValueText"
        Me.GColResult.Caption = "Result | النتيجة"
        Me.GColResult.Visible = True
        Me.GColResult.VisibleIndex = 1
        Me.GColResult.Width = 230
        Me.GColResult.MinWidth = 210
        '
        'GColUnit
        '
        Me.GColUnit.FieldName = "UnitLabel"
        Me.GColUnit.Caption = "Unit | الوحدة"
        Me.GColUnit.Visible = True
        Me.GColUnit.VisibleIndex = 2
        Me.GColUnit.Width = 130
        Me.GColUnit.MinWidth = 100
        Me.GColUnit.OptionsColumn.AllowEdit = True
        Me.GColUnit.ColumnEdit = Me.GRepoUnit
        '
        'GColExpected
        '
        Me.GColExpected.FieldName = "ExpectedText"
        Me.GColExpected.Caption = "Expected Value | المرجع"
        Me.GColExpected.Visible = True
        Me.GColExpected.VisibleIndex = 3
        Me.GColExpected.Width = 230
        Me.GColExpected.MinWidth = 210
        Me.GColExpected.OptionsColumn.AllowEdit = False
        Me.GColExpected.ColumnEdit = Me.GRepoMemo
        '
        'GColTestOrder
        '
        Me.GColTestOrder.FieldName = "TestOrder"
        Me.GColTestOrder.Caption = "التحليل"
        Me.GColTestOrder.Visible = False
        Me.GColTestOrder.GroupIndex = 0
        Me.GColTestOrder.GroupFormat.FormatString = "{1}"
        '
        'GColApprove
        '
        Me.GColApprove.Name = "GColApprove"
        Me.GColApprove.FieldName = "LineApproved"
        Me.GColApprove.Caption = "مصادقة"
        Me.GColApprove.Visible = True
        Me.GColApprove.VisibleIndex = 4
        Me.GColApprove.Width = 64
        Me.GColApprove.MinWidth = 58
        Me.GColApprove.ToolTip = "علّم لمصادقة هذا السطر وحده؛ يُطبع السطر المصادق فقط، ويكتمل التحليل بمصادقة كل أسطره"
        Me.GColApprove.OptionsColumn.FixedWidth = True
        Me.GColApprove.OptionsColumn.AllowEdit = False
        Me.GColApprove.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        Me.GColApprove.ColumnEdit = Me.GRepoApprove
        '
        'GRepoApprove
        '
        Me.GRepoApprove.Name = "GRepoApprove"
        Me.GRepoApprove.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GRepoApprove.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        Me.GColTestOrder.OptionsColumn.ShowInCustomizationForm = False
        Me.GColTestOrder.OptionsColumn.AllowEdit = False
        For Each column2 As DevExpress.XtraGrid.Columns.GridColumn In Me.GroupedView.Columns
            For Each appearance3 As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column2.AppearanceHeader, column2.AppearanceCell}
                appearance3.Options.UseTextOptions = True
                appearance3.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance3.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next appearance3
        Next column2
        For Each item As DevExpress.XtraEditors.Repository.RepositoryItem In Me.GroupedGrid.RepositoryItems
            item.Appearance.Options.UseTextOptions = True
            item.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            item.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next item
        Me.GRepoText.Name = "GRepoText"
        Me.GRepoQualitative.Name = "GRepoQualitative"
        Me.GRepoQualitative.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.GRepoQualitative.ImmediatePopup = True
        Me.GRepoQualitative.AutoComplete = False
        Me.GRepoQualitative.DropDownRows = 12
        Me.GColResult.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.GColUnit.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedCell
        Me.GRepoMemo.Name = "GRepoMemo"
        Me.GRepoMemo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GRepoUnit.Name = "GRepoUnit"
        Me.GRepoUnit.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.GRepoUnit.MaxLength = 50
        Me.GRepoDate.Name = "GRepoDate"
        Me.GRepoDate.Buttons.Clear()
        Me.GRepoDate.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.GRepoDate.CalendarTimeProperties.Buttons.Clear()
        Me.GRepoDate.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        '
        'GroupedPrevious
        '
        SilaLabChrome.ConfigureGroup(Me.GroupedPrevious, "GroupedPrevious", "التحاليل السابقة")
        Me.GroupedPrevious.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupedPrevious.Height = 150
        Me.GroupedPrevious.Visible = False
        Me.GroupedPrevious.Controls.Add(Me.GroupedPreviousGrid)
        '
        'GroupedPreviousGrid
        '
        Me.GroupedPreviousGrid.Name = "GroupedPreviousGrid"
        Me.GroupedPreviousGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupedPreviousGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupedPreviousGrid.MainView = Me.GroupedPreviousView
        Me.GroupedPreviousGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GroupedPreviousView})
        '
        'GroupedPreviousView
        '
        Me.GroupedPreviousView.GridControl = Me.GroupedPreviousGrid
        Me.GroupedPreviousView.OptionsBehavior.Editable = False
        Me.GroupedPreviousView.OptionsBehavior.ReadOnly = True
        Me.GroupedPreviousView.OptionsView.ShowGroupPanel = False
        Me.GroupedPreviousView.OptionsView.ShowIndicator = False
        Me.GroupedPreviousView.OptionsView.ColumnAutoWidth = True
        Me.GroupedPreviousView.OptionsSelection.EnableAppearanceFocusedCell = False
        previousFields = New String() {"TestDate", "FatoraID", "FieldLabel", "ValueText", "UnitLabel", "ExpectedText", "ResultFlag"}
        previousCaptions = New String() {"التاريخ", "الطلب", "التحليل", "النتيجة", "الوحدة", "المرجع", "العلامة"}
        previousWidths = New Integer() {90, 70, 200, 160, 90, 160, 70}
        For previousIndex As Integer = 0 To previousFields.Length - 1
            Dim previousColumn As DevExpress.XtraGrid.Columns.GridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
            previousColumn.FieldName = previousFields(previousIndex)
            previousColumn.Caption = previousCaptions(previousIndex)
            previousColumn.Name = "GPrev" & previousFields(previousIndex)
            previousColumn.Visible = True
            previousColumn.VisibleIndex = previousIndex
            previousColumn.Width = previousWidths(previousIndex)
            If previousFields(previousIndex) = "TestDate" Then
                previousColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                previousColumn.DisplayFormat.FormatString = "yyyy-MM-dd"
            End If
            For Each appearance4 As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {previousColumn.AppearanceHeader, previousColumn.AppearanceCell}
                appearance4.Options.UseTextOptions = True
                appearance4.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance4.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next appearance4
            Me.GroupedPreviousView.Columns.Add(previousColumn)
            SilaGridAlignment.CenterColumn(previousColumn)
        Next previousIndex
        Me.GroupedHost.Controls.Add(Me.GroupedGrid)
        Me.GroupedHost.Controls.Add(Me.GroupedPrevious)
        Me.Body.Panel2.Controls.Add(Me.GroupedHost)
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        '
        'BtnSave
        '
        SilaLabChrome.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ نتائج الطلب (Ctrl+S)", "SaveSvg", resources, 92)
        '
        'BtnSavePrint
        '
        SilaLabChrome.ConfigureCommand(Me.BtnSavePrint, "BtnSavePrint", "حفظ وطباعة", "حفظ نتائج الطلب ثم المصادقة عليها ومعاينتها للطباعة", "SavePrintSvg", resources, 132)
        '
        'BtnApproveAll
        '
        SilaLabChrome.ConfigureCommand(Me.BtnApproveAll, "BtnApproveAll", "مصادقة الكل", "مصادقة كل تحاليل الطلب المحفوظة باسمك؛ الطباعة للمصادق فقط", "ApproveAllSvg", resources, 120)
        '
        'BtnPrint
        '
        SilaLabChrome.ConfigureCommand(Me.BtnPrint, "BtnPrint", "طباعة", "طباعة نتائج الطلب المصادق عليها", "PrintSvg", resources, 92)
        '
        'BtnCorrect
        '
        SilaLabChrome.ConfigureCommand(Me.BtnCorrect, "BtnCorrect", "تصحيح", "تعديل نتيجة محفوظة؛ النسخة السابقة تبقى", "CorrectSvg", resources, 96)
        Me.BtnCorrect.Visible = False
        Me.components.Add(Me.BtnCorrect)
        '
        'BtnFiles
        '
        SilaLabChrome.ConfigureCommand(Me.BtnFiles, "BtnFiles", "الملفات", "ملفات نتيجة التحليل المحدد (PDF أو صورة من مختبر آخر أو طباعة جهاز): إضافة وعرض، وتُطبع مع النتيجة", "FilesSvg", resources, 100)
        '
        'BtnDeviceInbox
        '
        SilaLabChrome.ConfigureCommand(Me.BtnDeviceInbox, "BtnDeviceInbox", "وارد الجهاز", "وارد الجهاز لهذا الطلب: ربط القيم التي لم تصل أو تجاهلها", "DeviceInboxSvg", resources, 132)
        '
        'BtnRefresh
        '
        SilaLabChrome.ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث النتائج المحفوظة على القالب والمعدل الطبيعي الحاليين (F5)؛ المصادقة تبقى كما هي", "RefreshSvg", resources, 92)
        '
        'BtnViewMode
        '
        SilaLabChrome.ConfigureCommand(Me.BtnViewMode, "BtnViewMode", "مجمّع", "عرض كل تحاليل الطلب في جدول واحد؛ انقر لعرض تحليل واحد بالتفصيل", "GroupedSvg", resources, 100)
        Me.BtnViewMode.Checked = True
        For Each button As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {Me.BtnFiles, Me.BtnDeviceInbox, Me.BtnRefresh}
            button.Tag = button.Width
        Next button
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnSavePrint, Me.BtnApproveAll, Me.BtnPrint, Me.BtnFiles, Me.BtnDeviceInbox, Me.BtnRefresh, Me.BtnViewMode})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "أدخل النتائج المطلوبة، ثم احفظ الطلب.")
        '
        'TestMenu
        '
        Me.TestMenu.Name = "TestMenu"
        Me.TestMenu.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TestMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuOpenTemplate, Me.MenuRefreshReference, Me.MenuCopyPrevious})
        menuIcons = New String() {"TemplatesSvg", "RefreshSvg", "CopySvg"}
        For menuIndex As Integer = 0 To menuIcons.Length - 1
            Me.TestMenu.Items(menuIndex).Image = New DevExpress.Utils.Svg.SvgBitmap(SilaLabChrome.LoadSvg(resources, menuIcons(menuIndex))).Render(New System.Drawing.Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.False, DevExpress.Utils.DefaultBoolean.False)
        Next menuIndex
        Me.MenuOpenTemplate.Name = "MenuOpenTemplate"
        Me.MenuRefreshReference.Name = "MenuRefreshReference"
        Me.MenuCopyPrevious.Name = "MenuCopyPrevious"
        '
        'FrmLabRequestEditor
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabRequestEditor", "المختبر | نتائج الطلب", New System.Drawing.Size(1130, 720), New System.Drawing.Size(880, 550))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.RequestLabel)
        Me.Controls.Add(Me.PatientLabel)
        Me.Body.Panel1.ResumeLayout(False)
        Me.Body.Panel2.ResumeLayout(False)
        CType(Me.GroupedGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupedView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupedPrevious, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupedPreviousGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupedPreviousView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Body, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
