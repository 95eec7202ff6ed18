<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMainDeviceServices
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMainDeviceServices))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Pages = New DevExpress.XtraTab.XtraTabControl()
        Me.StateTab = New DevExpress.XtraTab.XtraTabPage()
        Me.WorkersTab = New DevExpress.XtraTab.XtraTabPage()
        Me.JobsTab = New DevExpress.XtraTab.XtraTabPage()
        Me.BackupTab = New DevExpress.XtraTab.XtraTabPage()
        Me.DeviceGroup = New DevExpress.XtraEditors.GroupControl()
        Me.DeviceGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.MainDeviceValue = New DevExpress.XtraEditors.TextEdit()
        Me.HostModeValue = New DevExpress.XtraEditors.TextEdit()
        Me.HeartbeatValue = New DevExpress.XtraEditors.TextEdit()
        Me.ThisDeviceValue = New DevExpress.XtraEditors.TextEdit()
        Me.ServiceStateValue = New DevExpress.XtraEditors.TextEdit()
        Me.LicenseValue = New DevExpress.XtraEditors.TextEdit()
        Me.WebServerValue = New DevExpress.XtraEditors.TextEdit()
        Me.DeviceNote = New DevExpress.XtraEditors.LabelControl()
        Me.CompaniesGrid = New DevExpress.XtraGrid.GridControl()
        Me.CompaniesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColCompany = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCompanyState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCompanyDetail = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCompanyUpdated = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CompanyWrapText = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.WorkersMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.JobsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.JobsPairsGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.ServiceJobsCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.DeskSlimmingCheck = New DevExpress.XtraEditors.CheckEdit()
        Me.WorkerStateValue = New DevExpress.XtraEditors.TextEdit()
        Me.JobsNote = New DevExpress.XtraEditors.LabelControl()
        Me.JobsGrid = New DevExpress.XtraGrid.GridControl()
        Me.JobsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColJobKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColJobEnabled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColJobInterval = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColJobHours = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColJobLastRun = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColJobResult = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColJobPending = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.JobsEnabledCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.JobsIntervalEdit = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.JobsCommands = New System.Windows.Forms.FlowLayoutPanel()
        Me.SaveJobsButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RunJobNowButton = New DevExpress.XtraEditors.SimpleButton()
        Me.BackupGroup = New DevExpress.XtraEditors.GroupControl()
        Me.BackupGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.LastBackupValue = New DevExpress.XtraEditors.TextEdit()
        Me.BackupStateValue = New DevExpress.XtraEditors.TextEdit()
        Me.DailyValue = New DevExpress.XtraEditors.TextEdit()
        Me.IntervalValue = New DevExpress.XtraEditors.TextEdit()
        Me.KeepValue = New DevExpress.XtraEditors.TextEdit()
        Me.SecondPathValue = New DevExpress.XtraEditors.TextEdit()
        Me.BackupFolderValue = New DevExpress.XtraEditors.TextEdit()
        Me.BackupNote = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.MakeMainButton = New DevExpress.XtraEditors.SimpleButton()
        Me.WebServerButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ConfigureButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OpenFolderButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SaveStatus = New SilaSaveStatusBar()
        CType(Me.Pages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pages.SuspendLayout()
        CType(Me.CompaniesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompaniesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeviceGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JobsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JobsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JobsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkersMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceJobsCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeskSlimmingCheck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerStateValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JobsEnabledCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JobsIntervalEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BackupGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.HeaderLabel.Text = "الجهاز الرئيسي | خدمات سيلا"
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DescriptionLabel.Text = "خدمات سيلا تشغّل سيلا ويب والمتجر وسيلا AI وواتساب والنسخ الاحتياطي والمعالجة ال" & _
    "ثقيلة على الجهاز الرئيسي حتى لو كان البرنامج مغلقًا."
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'Pages
        '
        Me.Pages.Name = "Pages"
        Me.Pages.Dock = System.Windows.Forms.DockStyle.Fill
        ConfigurePage(Me.StateTab, "StateTab", "الجهاز الرئيسي", "TabStateSvg", resources)
        ConfigurePage(Me.WorkersTab, "WorkersTab", "الخدمات", "TabWorkersSvg", resources)
        ConfigurePage(Me.JobsTab, "JobsTab", "المعالجة", "TabJobsSvg", resources)
        ConfigurePage(Me.BackupTab, "BackupTab", "النسخ الاحتياطي", "TabBackupSvg", resources)
        Me.Pages.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.StateTab, Me.WorkersTab, Me.JobsTab, Me.BackupTab})
        Me.Pages.SelectedTabPage = Me.StateTab
        '
        'DeviceGroup
        '
        Dim deviceRows() As Integer = New Integer() {34, 34, 34, 34, 44}
        ConfigureGroup(Me.DeviceGroup, "DeviceGroup", "الشركة المفتوحة وهذا الجهاز", deviceRows)
        ConfigurePairs(Me.DeviceGrid, "DeviceGrid", deviceRows)
        PlaceValue(Me.DeviceGrid, "الجهاز الرئيسي :", Me.MainDeviceValue, "MainDeviceValue", 0, 0, 1)
        PlaceValue(Me.DeviceGrid, "طريقة التشغيل :", Me.HostModeValue, "HostModeValue", 1, 0, 1)
        PlaceValue(Me.DeviceGrid, "آخر نبض :", Me.HeartbeatValue, "HeartbeatValue", 0, 1, 1)
        PlaceValue(Me.DeviceGrid, "هذا الجهاز :", Me.ThisDeviceValue, "ThisDeviceValue", 1, 1, 1)
        PlaceValue(Me.DeviceGrid, "خدمات سيلا هنا :", Me.ServiceStateValue, "ServiceStateValue", 0, 2, 1)
        PlaceValue(Me.DeviceGrid, "الترخيص :", Me.LicenseValue, "LicenseValue", 1, 2, 1)
        PlaceValue(Me.DeviceGrid, "خادم سيلا ويب :", Me.WebServerValue, "WebServerValue", 0, 3, 2)
        ConfigureNote(Me.DeviceNote, "DeviceNote", "الجهاز الرئيسي غالبًا هو الجهاز الذي عليه قاعدة البيانات. «اجعله الرئيسي» يطلب من الجهاز الحالي" & _
    " التنحي خلال نصف دقيقة، ثم تنتقل الخدمات إلى هذا الجهاز؛ وحين يصير هذا الجهاز هو الرئيسي يصير الزر «إصلاح" & _
    " وتشغيل»: يصلح ما تعطل ويشغّل خدمات سيلا وسيلا ويب ثم يتأكد أن كل شيء جاهز.")
        PlaceWide(Me.DeviceGrid, Me.DeviceNote, 4)
        Me.DeviceGroup.Controls.Add(Me.DeviceGrid)
        '
        'CompaniesGrid
        '
        ConfigureGrid(Me.CompaniesGrid, Me.CompaniesView, "CompaniesGrid", "CompaniesView")
        ConfigureColumn(Me.ColCompany, "ColCompany", "Company", "الشركة", 0, 170)
        ConfigureColumn(Me.ColCompanyState, "ColCompanyState", "State", "الجهاز الرئيسي", 1, 220)
        ConfigureColumn(Me.ColCompanyDetail, "ColCompanyDetail", "Detail", "التفاصيل", 2, 330)
        ConfigureColumn(Me.ColCompanyUpdated, "ColCompanyUpdated", "Updated", "آخر تحديث", 3, 130)
        Me.CompaniesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColCompany, Me.ColCompanyState, Me.ColCompanyDetail, Me.ColCompanyUpdated})
        CenterGrid(Me.CompaniesView)
        Me.ColCompanyDetail.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CompanyWrapText.Name = "CompanyWrapText"
        Me.CompanyWrapText.WordWrap = True
        Me.CompaniesGrid.RepositoryItems.Add(Me.CompanyWrapText)
        Me.ColCompanyDetail.ColumnEdit = Me.CompanyWrapText
        Me.StateTab.Controls.Add(Me.CompaniesGrid)
        Me.StateTab.Controls.Add(Me.DeviceGroup)
        '
        'WorkersMemo
        '
        Me.WorkersMemo.Name = "WorkersMemo"
        Me.WorkersMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorkersMemo.Properties.ReadOnly = True
        Me.WorkersMemo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.WorkersMemo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.WorkersMemo.Properties.Appearance.Options.UseFont = True
        Me.WorkersMemo.TabStop = False
        Me.WorkersTab.Controls.Add(Me.WorkersMemo)
        '
        'JobsGroup
        '
        Dim jobsRows() As Integer = New Integer() {34, 34, 60}
        ConfigureGroup(Me.JobsGroup, "JobsGroup", "المعالجة على الجهاز الرئيسي", jobsRows)
        ConfigurePairs(Me.JobsPairsGrid, "JobsPairsGrid", jobsRows)
        '
        'ServiceJobsCheck
        '
        Me.ServiceJobsCheck.Name = "ServiceJobsCheck"
        Me.ServiceJobsCheck.Text = "تنفيذ المعالجة الثقيلة على الجهاز الرئيسي"
        Me.ServiceJobsCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServiceJobsCheck.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.JobsPairsGrid.Controls.Add(Me.ServiceJobsCheck, 0, 0)
        Me.JobsPairsGrid.SetColumnSpan(Me.ServiceJobsCheck, 2)
        '
        'DeskSlimmingCheck
        '
        Me.DeskSlimmingCheck.Name = "DeskSlimmingCheck"
        Me.DeskSlimmingCheck.Text = "تخفيف الأجهزة الفرعية"
        Me.DeskSlimmingCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeskSlimmingCheck.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DeskSlimmingCheck.ToolTip = "الشارة لا تتحدث والنافذة مصغرة، ونسخة الخروج تُتخطى إذا نسخ الجهاز الرئيسي حديثًا"
        Me.JobsPairsGrid.Controls.Add(Me.DeskSlimmingCheck, 2, 0)
        Me.JobsPairsGrid.SetColumnSpan(Me.DeskSlimmingCheck, 2)
        PlaceValue(Me.JobsPairsGrid, "عامل المعالجة :", Me.WorkerStateValue, "WorkerStateValue", 0, 1, 2)
        ConfigureNote(Me.JobsNote, "JobsNote", "عند التفعيل ينفذ الجهاز الرئيسي إعادة ترصيد الأصناف ومزامنة التذكيرات بدل الأجهزة الفرعية. إذا تو" & _
    "قف الجهاز الرئيسي تعود الأجهزة للتنفيذ بنفسها تلقائيًا. الاعتماد والحفظ والطباعة ت" & _
    "بقى على كل جهاز.")
        PlaceWide(Me.JobsPairsGrid, Me.JobsNote, 2)
        Me.JobsGroup.Controls.Add(Me.JobsPairsGrid)
        '
        'JobsGrid
        '
        ConfigureGrid(Me.JobsGrid, Me.JobsView, "JobsGrid", "JobsView")
        Me.JobsView.OptionsBehavior.Editable = True
        Me.JobsView.OptionsBehavior.ReadOnly = False
        ConfigureColumn(Me.ColJobKind, "ColJobKind", "KindCaption", "النوع", 0, 210)
        ConfigureColumn(Me.ColJobEnabled, "ColJobEnabled", "Enabled", "مفعّل", 1, 70)
        ConfigureColumn(Me.ColJobInterval, "ColJobInterval", "IntervalText", "كل (دقيقة)", 2, 90)
        ConfigureColumn(Me.ColJobHours, "ColJobHours", "AllowedHours", "الساعات المسموحة", 3, 110)
        ConfigureColumn(Me.ColJobLastRun, "ColJobLastRun", "LastRunText", "آخر تشغيل", 4, 130)
        ConfigureColumn(Me.ColJobResult, "ColJobResult", "Result", "النتيجة", 5, 260)
        ConfigureColumn(Me.ColJobPending, "ColJobPending", "Pending", "في الانتظار", 6, 90)
        Me.JobsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColJobKind, Me.ColJobEnabled, Me.ColJobInterval, Me.ColJobHours, Me.ColJobLastRun, Me.ColJobResult, Me.ColJobPending})
        Me.JobsEnabledCheck.Name = "JobsEnabledCheck"
        Me.JobsEnabledCheck.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.JobsIntervalEdit.Name = "JobsIntervalEdit"
        Me.JobsGrid.RepositoryItems.Add(Me.JobsEnabledCheck)
        Me.JobsGrid.RepositoryItems.Add(Me.JobsIntervalEdit)
        Me.ColJobEnabled.ColumnEdit = Me.JobsEnabledCheck
        Me.ColJobInterval.ColumnEdit = Me.JobsIntervalEdit
        Me.ColJobKind.OptionsColumn.ReadOnly = True
        Me.ColJobHours.OptionsColumn.ReadOnly = True
        Me.ColJobLastRun.OptionsColumn.ReadOnly = True
        Me.ColJobResult.OptionsColumn.ReadOnly = True
        Me.ColJobPending.OptionsColumn.ReadOnly = True
        CenterGrid(Me.JobsView)
        Me.ColJobKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColJobResult.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'JobsCommands
        '
        Me.JobsCommands.Name = "JobsCommands"
        Me.JobsCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.JobsCommands.Height = 49
        Me.JobsCommands.Padding = New System.Windows.Forms.Padding(4)
        Me.JobsCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.JobsCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.JobsCommands.WrapContents = False
        ConfigureCommand(Me.SaveJobsButton, "SaveJobsButton", "حفظ", "حفظ مفتاحي المعالجة وجدولة الأنواع للشركة المفتوحة (للمسؤول)", "SaveJobsSvg", resources, 128)
        ConfigureCommand(Me.RunJobNowButton, "RunJobNowButton", "تشغيل الآن", "إرسال النوع المحدد إلى طابور الجهاز الرئيسي فورًا؛ للأنواع التي تخص الشركة كلها ف" & _
    "قط", "RunJobSvg", resources, 128)
        Me.JobsCommands.Controls.Add(Me.SaveJobsButton)
        Me.JobsCommands.Controls.Add(Me.RunJobNowButton)
        Me.JobsTab.Controls.Add(Me.JobsGrid)
        Me.JobsTab.Controls.Add(Me.JobsCommands)
        Me.JobsTab.Controls.Add(Me.JobsGroup)
        '
        'BackupGroup
        '
        Dim backupRows() As Integer = New Integer() {34, 34, 34, 34, 60}
        ConfigureGroup(Me.BackupGroup, "BackupGroup", "النسخ الاحتياطي التلقائي على الجهاز الرئيسي", backupRows)
        ConfigurePairs(Me.BackupGrid, "BackupGrid", backupRows)
        PlaceValue(Me.BackupGrid, "آخر نسخة :", Me.LastBackupValue, "LastBackupValue", 0, 0, 1)
        PlaceValue(Me.BackupGrid, "الحالة :", Me.BackupStateValue, "BackupStateValue", 1, 0, 1)
        PlaceValue(Me.BackupGrid, "النسخة اليومية :", Me.DailyValue, "DailyValue", 0, 1, 1)
        PlaceValue(Me.BackupGrid, "نسخة دورية كل :", Me.IntervalValue, "IntervalValue", 1, 1, 1)
        PlaceValue(Me.BackupGrid, "الاحتفاظ :", Me.KeepValue, "KeepValue", 0, 2, 1)
        PlaceValue(Me.BackupGrid, "المسار الثاني :", Me.SecondPathValue, "SecondPathValue", 1, 2, 1)
        PlaceValue(Me.BackupGrid, "مجلد النسخ :", Me.BackupFolderValue, "BackupFolderValue", 0, 3, 2)
        ConfigureNote(Me.BackupNote, "BackupNote", "المواعيد والمسار الثاني (فلاش أو مسار شبكي) من الإعدادات ← عام ← التشغيل والنسخ الاحتياطي. لا نس" & _
    "خ تلقائي للنسخة التجريبية أو المجانية، والأجهزة الفرعية والشركات الأونلاين تأخذ ن" & _
    "سختها يدويًا من شاشة النسخ الاحتياطي.")
        PlaceWide(Me.BackupGrid, Me.BackupNote, 4)
        Me.BackupGroup.Controls.Add(Me.BackupGrid)
        Me.BackupTab.Controls.Add(Me.BackupGroup)
        Me.Body.Controls.Add(Me.Pages)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RowCount = 1
        Me.Commands.ColumnCount = 6
        For i As Integer = 0 To 4
            Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureCommand(Me.MakeMainButton, "MakeMainButton", "اجعله الرئيسي", MainTakeoverHint, "MakeMainSvg", resources, 128)
        ConfigureCommand(Me.WebServerButton, "WebServerButton", "خادم سيلا ويب", "تنزيل خادم سيلا ويب وتثبيته أو تحديثه على هذا الجهاز الرئيسي (يطلب صلاحية المسؤول م" & _
    "رة واحدة). استعمله إذا تخطيت التنزيل في ملف التثبيت أو تعذر هناك", "WebServerSvg", resources, 128)
        ConfigureCommand(Me.ConfigureButton, "ConfigureButton", "إعدادات الاتصال", "فتح إعدادات الاتصال بقاعدة البيانات؛ بعد الحفظ مع «الجهاز الرئيسي» تُنقل إلى خد" & _
    "مات سيلا (يطلب صلاحية المسؤول)", "ConfigureSvg", resources, 128)
        ConfigureCommand(Me.OpenFolderButton, "OpenFolderButton", "مجلد النسخ", "فتح مجلد النسخ الاحتياطية التلقائية", "OpenFolderSvg", resources, 128)
        ConfigureCommand(Me.RefreshButton, "RefreshButton", "تحديث", "تحديث الحالة (F5)", "RefreshSvg", resources, 128)
        Me.Commands.Controls.Add(Me.MakeMainButton, 0, 0)
        Me.Commands.Controls.Add(Me.WebServerButton, 1, 0)
        Me.Commands.Controls.Add(Me.ConfigureButton, 2, 0)
        Me.Commands.Controls.Add(Me.OpenFolderButton, 3, 0)
        Me.Commands.Controls.Add(Me.RefreshButton, 4, 0)
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 5000
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.IsSettings = True
        Me.SaveStatus.TrackedInputControlNames = "JobsGrid;ServiceJobsCheck;DeskSlimmingCheck"
        '
        'FrmMainDeviceServices
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1250, 630)
        Me.MinimumSize = New System.Drawing.Size(1230, 590)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "FrmMainDeviceServices"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الجهاز الرئيسي | خدمات سيلا"
        CType(Me.CompaniesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompaniesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeviceGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JobsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JobsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JobsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JobsEnabledCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JobsIntervalEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BackupGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkersMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceJobsCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeskSlimmingCheck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerStateValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pages.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Pages As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents StateTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents WorkersTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents JobsTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents BackupTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DeviceGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DeviceGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainDeviceValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HostModeValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HeartbeatValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ThisDeviceValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ServiceStateValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LicenseValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WebServerValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DeviceNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CompaniesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CompaniesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColCompany As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCompanyState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCompanyDetail As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCompanyUpdated As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CompanyWrapText As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents WorkersMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents JobsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents JobsPairsGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ServiceJobsCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DeskSlimmingCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents WorkerStateValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents JobsNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents JobsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents JobsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColJobKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColJobEnabled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColJobInterval As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColJobHours As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColJobLastRun As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColJobResult As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColJobPending As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents JobsEnabledCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents JobsIntervalEdit As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents JobsCommands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SaveJobsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RunJobNowButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BackupGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BackupGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LastBackupValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BackupStateValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DailyValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents IntervalValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents KeepValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SecondPathValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BackupFolderValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BackupNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MakeMainButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WebServerButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ConfigureButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OpenFolderButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
