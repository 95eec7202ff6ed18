Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmStoreHealth
    Inherits DevExpress.XtraEditors.XtraForm

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents HeaderLabel As LabelControl
    Friend WithEvents DescriptionLabel As LabelControl
    Friend WithEvents Body As Panel

    Friend WithEvents Pages As XtraTabControl
    Friend WithEvents ReadinessTab As XtraTabPage
    Friend WithEvents SqlTab As XtraTabPage
    Friend WithEvents LogTab As XtraTabPage

    Friend WithEvents ChecksGrid As GridControl
    Friend WithEvents ChecksView As GridView
    Friend WithEvents ColState As GridColumn
    Friend WithEvents ColArea As GridColumn
    Friend WithEvents ColTitle As GridColumn
    Friend WithEvents ColResult As GridColumn
    Friend WithEvents ColAction As GridColumn

    Friend WithEvents SqlGroup As GroupControl
    Friend WithEvents SqlGrid As TableLayoutPanel
    Friend WithEvents ServerEdit As TextEdit
    Friend WithEvents PortEdit As TextEdit
    Friend WithEvents DatabaseEdit As TextEdit
    Friend WithEvents LoginEdit As TextEdit
    Friend WithEvents ConnectionText As MemoEdit
    Friend WithEvents SqlNote As LabelControl

    Friend WithEvents LogGrid As GridControl
    Friend WithEvents LogView As GridView
    Friend WithEvents ColLogTime As GridColumn
    Friend WithEvents ColLogLevel As GridColumn
    Friend WithEvents ColLogSource As GridColumn
    Friend WithEvents ColLogCode As GridColumn
    Friend WithEvents ColLogMessage As GridColumn
    Friend WithEvents ColLogMachine As GridColumn

    Friend WithEvents WrapText As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents LogWrapText As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit

    Friend WithEvents StatusLabel As LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents RefreshButton As SimpleButton
    Friend WithEvents TestButton As SimpleButton
    Friend WithEvents CreateLoginButton As SimpleButton
    Friend WithEvents CopyButton As SimpleButton
    Friend WithEvents RetryButton As SimpleButton

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreHealth))

        components = New System.ComponentModel.Container()
        HeaderLabel = New LabelControl()
        DescriptionLabel = New LabelControl()
        Body = New Panel()
        Pages = New XtraTabControl()
        ReadinessTab = New XtraTabPage()
        SqlTab = New XtraTabPage()
        LogTab = New XtraTabPage()
        ChecksGrid = New GridControl()
        ChecksView = New GridView()
        ColState = New GridColumn()
        ColArea = New GridColumn()
        ColTitle = New GridColumn()
        ColResult = New GridColumn()
        ColAction = New GridColumn()
        SqlGroup = New GroupControl()
        SqlGrid = New TableLayoutPanel()
        ServerEdit = New TextEdit()
        PortEdit = New TextEdit()
        DatabaseEdit = New TextEdit()
        LoginEdit = New TextEdit()
        ConnectionText = New MemoEdit()
        SqlNote = New LabelControl()
        LogGrid = New GridControl()
        LogView = New GridView()
        ColLogTime = New GridColumn()
        ColLogLevel = New GridColumn()
        ColLogSource = New GridColumn()
        ColLogCode = New GridColumn()
        ColLogMessage = New GridColumn()
        ColLogMachine = New GridColumn()
        WrapText = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        LogWrapText = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        StatusLabel = New LabelControl()
        Commands = New TableLayoutPanel()
        RefreshButton = New SimpleButton()
        TestButton = New SimpleButton()
        CreateLoginButton = New SimpleButton()
        CopyButton = New SimpleButton()
        RetryButton = New SimpleButton()

        CType(Pages, System.ComponentModel.ISupportInitialize).BeginInit()
        Pages.SuspendLayout()
        CType(ChecksGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ChecksView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LogGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LogView, System.ComponentModel.ISupportInitialize).BeginInit()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()

        ' HeaderLabel
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 0, 10, 0)
        HeaderLabel.Text = "المتجر الإلكتروني | حالة الربط"
        HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True

        ' DescriptionLabel
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New Padding(10, 0, 10, 0)
        DescriptionLabel.Text = "كل ما يحتاجه الربط في سطر: ما الجاهز، وما ينقص، وما العمل."
        DescriptionLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True

        ' Body
        Body.Name = "Body"
        Body.Dock = DockStyle.Fill
        Body.Padding = New Padding(6, 2, 6, 2)

        ' Pages
        Pages.Name = "Pages"
        Pages.Dock = DockStyle.Fill

        ConfigurePage(ReadinessTab, "ReadinessTab", "الجاهزية", "TabReadinessSvg", resources)
        ConfigurePage(SqlTab, "SqlTab", "حساب SQL للمتجر", "TabSqlSvg", resources)
        ConfigurePage(LogTab, "LogTab", "سجل الربط", "TabLogSvg", resources)
        Pages.TabPages.AddRange(New XtraTabPage() {ReadinessTab, SqlTab, LogTab})
        Pages.SelectedTabPage = ReadinessTab

        ' ChecksGrid / ChecksView
        ConfigureGrid(ChecksGrid, ChecksView, "ChecksGrid", "ChecksView")
        ConfigureColumn(ColState, "ColState", "StateText", "الحالة", 0, 80)
        ConfigureColumn(ColArea, "ColArea", "Area", "المجال", 1, 90)
        ConfigureColumn(ColTitle, "ColTitle", "Title", "الفحص", 2, 170)
        ConfigureColumn(ColResult, "ColResult", "Result", "النتيجة", 3, 360)
        ConfigureColumn(ColAction, "ColAction", "Action", "العمل المطلوب", 4, 300)
        ChecksView.Columns.AddRange(New GridColumn() {ColState, ColArea, ColTitle, ColResult, ColAction})
        CenterGrid(ChecksView)
        ColResult.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        ColAction.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center

        ' WrapText
        WrapText.Name = "WrapText"
        WrapText.WordWrap = True
        ChecksGrid.RepositoryItems.Add(WrapText)
        ColResult.ColumnEdit = WrapText
        ColAction.ColumnEdit = WrapText

        ReadinessTab.Controls.Add(ChecksGrid)

        ' SqlGroup / SqlGrid
        Dim rowHeights As Integer() = {34, 34, 124, 52}
        SilaStoreChrome.ConfigureGroup(SqlGroup, "SqlGroup", "ما يُدخله مهندس المتجر في لوحة المتجر (Direct External SQL Server Connection)", rowHeights)
        SilaStoreChrome.ConfigurePairs(SqlGrid, "SqlGrid", 2, 120, rowHeights)

        SilaStoreChrome.ConfigureText(ServerEdit, "ServerEdit", "", True, True)
        SilaStoreChrome.PlaceField(SqlGrid, "الخادم :", ServerEdit, 0, 0, 1)
        SilaStoreChrome.ConfigureText(PortEdit, "PortEdit", "", True, True)
        SilaStoreChrome.PlaceField(SqlGrid, "المنفذ :", PortEdit, 1, 0, 1)
        SilaStoreChrome.ConfigureText(DatabaseEdit, "DatabaseEdit", "", True, True)
        SilaStoreChrome.PlaceField(SqlGrid, "قاعدة البيانات :", DatabaseEdit, 0, 1, 1)
        SilaStoreChrome.ConfigureText(LoginEdit, "LoginEdit", "", True, False)
        SilaStoreChrome.PlaceField(SqlGrid, "اسم الدخول :", LoginEdit, 1, 1, 1)

        ConnectionText.Name = "ConnectionText"
        ConnectionText.RightToLeft = RightToLeft.No
        ConnectionText.Properties.ReadOnly = True
        ConnectionText.Properties.ScrollBars = ScrollBars.Vertical
        ConnectionText.TabStop = False
        SilaStoreChrome.PlaceField(SqlGrid, "بيانات الاتصال :", ConnectionText, 0, 2, 2)
        SilaStoreChrome.ConfigureNote(SqlNote, "SqlNote", "تظهر بيانات الاتصال في الخانة بعد «إنشاء حساب SQL»، وكلمة المرور مرة واحدة فقط. الحساب يقرأ واجهات المتجر وينفذ إجراءاته فقط، ولا يكتب في الفواتير أو القيود. أرسل البيانات لمهندس المتجر عبر قناة آمنة؛ وصول خادم المتجر إلى هذا الخادم (المنفذ أو VPN) مسؤولية مهندس الشبكة.")
        SilaStoreChrome.PlaceWide(SqlGrid, SqlNote, 3)
        SqlGroup.Controls.Add(SqlGrid)
        SqlTab.Controls.Add(SqlGroup)

        ' LogGrid / LogView
        ConfigureGrid(LogGrid, LogView, "LogGrid", "LogView")
        ConfigureColumn(ColLogTime, "ColLogTime", "AtLocal", "الوقت", 0, 130)
        ConfigureColumn(ColLogLevel, "ColLogLevel", "LevelText", "المستوى", 1, 80)
        ConfigureColumn(ColLogSource, "ColLogSource", "SourceText", "المصدر", 2, 100)
        ConfigureColumn(ColLogCode, "ColLogCode", "Code", "الرمز", 3, 130)
        ConfigureColumn(ColLogMessage, "ColLogMessage", "Message", "الرسالة", 4, 420)
        ConfigureColumn(ColLogMachine, "ColLogMachine", "Machine", "الجهاز", 5, 110)
        LogView.Columns.AddRange(New GridColumn() {ColLogTime, ColLogLevel, ColLogSource, ColLogCode, ColLogMessage, ColLogMachine})
        CenterGrid(LogView)
        ColLogMessage.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center

        ' LogWrapText
        LogWrapText.Name = "LogWrapText"
        LogWrapText.WordWrap = True
        LogGrid.RepositoryItems.Add(LogWrapText)
        ColLogMessage.ColumnEdit = LogWrapText
        LogTab.Controls.Add(LogGrid)

        Body.Controls.Add(Pages)

        ' StatusLabel
        StatusLabel.Name = "StatusLabel"
        StatusLabel.AutoSizeMode = LabelAutoSizeMode.Vertical
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.Height = 32
        StatusLabel.Padding = New Padding(10, 3, 10, 3)
        StatusLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        StatusLabel.Appearance.Options.UseTextOptions = True

        ' Commands
        Commands.Name = "Commands"
        Commands.Dock = DockStyle.Bottom
        Commands.Height = 49
        Commands.Padding = New Padding(4)
        Commands.RowCount = 1
        Commands.ColumnCount = 6
        For column As Integer = 0 To 4
            Commands.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next
        Commands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Commands.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        ConfigureCommand(RefreshButton, "RefreshButton", "تحديث", "إعادة الفحص (F5)", "RefreshSvg", resources, 140)
        ConfigureCommand(TestButton, "TestButton", "اختبار الاتصال", "رسالة اختبار موقّعة إلى المتجر لا تغيّر شيئًا فيه", "TestSvg", resources, 140)
        ConfigureCommand(CreateLoginButton, "CreateLoginButton", "إنشاء حساب SQL", "إنشاء حساب دخول للمتجر في دور sila_store_connector أو تغيير كلمة مروره", "DatabaseSvg", resources, 140)
        ConfigureCommand(CopyButton, "CopyButton", "نسخ", "نسخ بيانات الاتصال أو السجل لإرسالها للمهندس", "CopySvg", resources, 140)
        ConfigureCommand(RetryButton, "RetryButton", "إعادة المتعثر", "إعادة الطلبات والإشعارات المتعثرة إلى قائمة الانتظار", "RetrySvg", resources, 140)

        Commands.Controls.Add(RefreshButton, 0, 0)
        Commands.Controls.Add(TestButton, 1, 0)
        Commands.Controls.Add(CreateLoginButton, 2, 0)
        Commands.Controls.Add(CopyButton, 3, 0)
        Commands.Controls.Add(RetryButton, 4, 0)

        ' Form
        Font = New System.Drawing.Font("Segoe UI", 9.0!)
        AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(1080, 620)
        MinimumSize = New System.Drawing.Size(900, 560)
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        KeyPreview = True
        MinimizeBox = False
        Name = "FrmStoreHealth"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        Text = "المتجر الإلكتروني | حالة الربط"

        CType(ChecksView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChecksGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LogView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LogGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Pages, System.ComponentModel.ISupportInitialize).EndInit()
        Pages.ResumeLayout(False)
        Body.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    ''' <summary>يقرأ صورة SVG بمفتاحها من موارد النموذج.</summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigurePage(page As XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(4)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGrid(grid As GridControl, view As GridView, gridName As String, viewName As String)
        grid.Name = gridName
        grid.Dock = DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.Name = viewName
        view.GridControl = grid
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsCustomization.AllowGroup = False
        view.FocusRectStyle = DrawFocusRectStyle.RowFocus
    End Sub

    Private Shared Sub ConfigureColumn(column As GridColumn, name As String, field As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = Math.Min(width, 80)
    End Sub

    Private Shared Sub CenterGrid(view As GridView)
        For Each appearance As AppearanceObject In New AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
            appearance.TextOptions.WordWrap = WordWrap.Wrap
        Next
        For Each column As GridColumn In view.Columns
            For Each appearance As AppearanceObject In New AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = HorzAlignment.Center
                appearance.TextOptions.VAlignment = VertAlignment.Center
                appearance.TextOptions.WordWrap = WordWrap.Wrap
            Next
        Next
    End Sub

    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
    End Sub

End Class
