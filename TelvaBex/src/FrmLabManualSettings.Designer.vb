<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabManualSettings
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.ContextBar = New System.Windows.Forms.TableLayoutPanel()
        Me.FilterBar = New System.Windows.Forms.TableLayoutPanel()
        Me.ClinicSelector = New DevExpress.XtraEditors.GridLookUpEdit()
        Me.ClinicSearchView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ServiceSelector = New DevExpress.XtraEditors.GridLookUpEdit()
        Me.ServiceSearchView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.FieldSelector = New DevExpress.XtraEditors.GridLookUpEdit()
        Me.FieldSearchView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ProfileSelector = New DevExpress.XtraEditors.GridLookUpEdit()
        Me.ProfileSearchView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CatalogSearch = New DevExpress.XtraEditors.TextEdit()
        Me.ActiveFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.InstrumentFilter = New DevExpress.XtraEditors.LookUpEdit()
        Me.ExpiryFilter = New DevExpress.XtraEditors.DateEdit()
        Me.BtnClearSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCloseEditor = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnToggleSelected = New DevExpress.XtraEditors.SimpleButton()
        Me.SearchTimer = New System.Windows.Forms.Timer()
        Me.InstrumentPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ProfilePage = New DevExpress.XtraTab.XtraTabPage()
        Me.LotPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ReferencePage = New DevExpress.XtraTab.XtraTabPage()
        Me.QcPage = New DevExpress.XtraTab.XtraTabPage()
        Me.InstrumentName = New DevExpress.XtraEditors.TextEdit()
        Me.InstrumentModel = New DevExpress.XtraEditors.TextEdit()
        Me.InstrumentSerial = New DevExpress.XtraEditors.TextEdit()
        Me.ProfileName = New DevExpress.XtraEditors.TextEdit()
        Me.SpecimenType = New DevExpress.XtraEditors.TextEdit()
        Me.MethodName = New DevExpress.XtraEditors.TextEdit()
        Me.UnitName = New DevExpress.XtraEditors.TextEdit()
        Me.InstrumentSelector = New DevExpress.XtraEditors.LookUpEdit()
        Me.ReagentName = New DevExpress.XtraEditors.TextEdit()
        Me.LotNumber = New DevExpress.XtraEditors.TextEdit()
        Me.LotExpiry = New DevExpress.XtraEditors.DateEdit()
        Me.ReferenceSex = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AgeFrom = New DevExpress.XtraEditors.TextEdit()
        Me.AgeTo = New DevExpress.XtraEditors.TextEdit()
        Me.ReferenceText = New DevExpress.XtraEditors.TextEdit()
        Me.NormalLow = New DevExpress.XtraEditors.TextEdit()
        Me.NormalHigh = New DevExpress.XtraEditors.TextEdit()
        Me.CriticalLow = New DevExpress.XtraEditors.TextEdit()
        Me.CriticalHigh = New DevExpress.XtraEditors.TextEdit()
        Me.ReferenceDate = New DevExpress.XtraEditors.DateEdit()
        Me.ReferenceSource = New DevExpress.XtraEditors.TextEdit()
        Me.QcLot = New DevExpress.XtraEditors.LookUpEdit()
        Me.QcControl = New DevExpress.XtraEditors.TextEdit()
        Me.QcTarget = New DevExpress.XtraEditors.TextEdit()
        Me.QcObserved = New DevExpress.XtraEditors.TextEdit()
        Me.QcPassed = New DevExpress.XtraEditors.CheckEdit()
        Me.QcNotes = New DevExpress.XtraEditors.TextEdit()
        Me.BtnAddInstrument = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddProfile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddLot = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddReference = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddQc = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnToggleInstrument = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnToggleProfile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnToggleLot = New DevExpress.XtraEditors.SimpleButton()
        Me.InstrumentGrid = New DevExpress.XtraGrid.GridControl()
        Me.InstrumentView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ProfileGrid = New DevExpress.XtraGrid.GridControl()
        Me.ProfileView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LotGrid = New DevExpress.XtraGrid.GridControl()
        Me.LotView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ReferenceGrid = New DevExpress.XtraGrid.GridControl()
        Me.ReferenceView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.QcGrid = New DevExpress.XtraGrid.GridControl()
        Me.QcView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TitleLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CurrentProfileLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        '
        'FrmLabManualSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1120, 730)
        Me.MinimumSize = New System.Drawing.Size(900, 610)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmLabManualSettings"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إعداد طرق المختبر ومراجعه"
        '
        'TitleLabel
        '
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TitleLabel.Height = 38
        Me.TitleLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TitleLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Appearance.Options.UseFont = True
        Me.TitleLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TitleLabel.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        '
        'ContextBar
        '
        Me.ContextBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ContextBar.Height = 48
        Me.ContextBar.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.ContextBar.ColumnCount = 4
        For column As Integer = 1 To 4
            Me.ContextBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Next
        '
        'ClinicSelector
        '
        ConfigureSearchLookup(Me.ClinicSelector, Me.ClinicSearchView, "اختر قسم المختبر", "EiadaName", "EiadaNo", "EiadaName;EiadaTypeName;EiadaNo")
        Me.ClinicSelector.Properties.PopupFormSize = New System.Drawing.Size(360, 160)
        '
        'ServiceSelector
        '
        ConfigureSearchLookup(Me.ServiceSelector, Me.ServiceSearchView, "خدمة التحليل (للإضافة)", "ItemName", "ItemID", "ItemName;ExamNo;ItemID")
        '
        'FieldSelector
        '
        ConfigureSearchLookup(Me.FieldSelector, Me.FieldSearchView, "حقل النتيجة (للإضافة)", "FieldLabel", "TemplateFieldID", "FieldLabel;FieldKey;TemplateFieldID")
        '
        'ProfileSelector
        '
        ConfigureSearchLookup(Me.ProfileSelector, Me.ProfileSearchView, "طريقة القياس (للإضافة)", "ProfileName", "IDNumber", "ProfileName;MethodName;InstrumentName;IDNumber")
        Me.ContextBar.Controls.Add(Me.ClinicSelector, 0, 0)
        Me.ContextBar.Controls.Add(Me.ServiceSelector, 1, 0)
        Me.ContextBar.Controls.Add(Me.FieldSelector, 2, 0)
        Me.ContextBar.Controls.Add(Me.ProfileSelector, 3, 0)
        '
        'FilterBar
        '
        Me.FilterBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterBar.Height = 88
        Me.FilterBar.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.FilterBar.ColumnCount = 4
        Me.FilterBar.RowCount = 2
        For column As Integer = 1 To 4
            Me.FilterBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Next
        Me.FilterBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        '
        'CatalogSearch
        '
        Me.CatalogSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CatalogSearch.Margin = New System.Windows.Forms.Padding(4)
        Me.CatalogSearch.Properties.AutoHeight = False
        Me.CatalogSearch.Properties.NullValuePrompt = "بحث بالاسم أو الرقم"
        Me.CatalogSearch.Properties.MaxLength = 100
        '
        'ActiveFilter
        '
        Me.ActiveFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ActiveFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ActiveFilter.Properties.AutoHeight = False
        Me.ActiveFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ActiveFilter.Properties.Items.AddRange(New Object() {"الكل", "النشط", "المعطل"})
        Me.ActiveFilter.SelectedIndex = 0
        '
        'InstrumentFilter
        '
        Me.InstrumentFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InstrumentFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.InstrumentFilter.Properties.AutoHeight = False
        Me.InstrumentFilter.Properties.DisplayMember = "InstrumentName"
        Me.InstrumentFilter.Properties.ValueMember = "IDNumber"
        Me.InstrumentFilter.Properties.NullText = "كل الأجهزة"
        Me.InstrumentFilter.Properties.PopupWidth = 320
        Me.InstrumentFilter.Properties.ShowHeader = False
        Me.InstrumentFilter.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("InstrumentName", "الجهاز", 300))
        '
        'ExpiryFilter
        '
        Me.ExpiryFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExpiryFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ExpiryFilter.Properties.AutoHeight = False
        Me.ExpiryFilter.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.ExpiryFilter.Properties.NullText = "صلاحية قبل تاريخ"
        Me.ExpiryFilter.Properties.Mask.EditMask = "dd/MM/yyyy"
        Me.ExpiryFilter.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ExpiryFilter.EditValue = Nothing
        '
        'BtnClearSearch
        '
        MakeButton(Me.BtnClearSearch, "مسح الفلاتر", "ClearSvg")
        MakeButton(Me.BtnNew, "إضافة", "NewSvg")
        MakeButton(Me.BtnCloseEditor, "إغلاق الإضافة", "CloseSvg")
        Me.BtnCloseEditor.Enabled = False
        MakeButton(Me.BtnToggleSelected, "تفعيل / تعطيل", "RefreshSvg")
        Me.BtnClearSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnClearSearch.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnCloseEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCloseEditor.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnToggleSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnToggleSelected.Margin = New System.Windows.Forms.Padding(4)
        Me.FilterBar.Controls.Add(Me.CatalogSearch, 0, 0)
        Me.FilterBar.Controls.Add(Me.ActiveFilter, 1, 0)
        Me.FilterBar.Controls.Add(Me.InstrumentFilter, 2, 0)
        Me.FilterBar.Controls.Add(Me.ExpiryFilter, 3, 0)
        Me.FilterBar.Controls.Add(Me.BtnClearSearch, 0, 1)
        Me.FilterBar.Controls.Add(Me.BtnNew, 1, 1)
        Me.FilterBar.Controls.Add(Me.BtnCloseEditor, 2, 1)
        Me.FilterBar.Controls.Add(Me.BtnToggleSelected, 3, 1)
        '
        'SearchTimer
        '
        Me.SearchTimer.Interval = 300
        '
        'CurrentProfileLabel
        '
        Me.CurrentProfileLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.CurrentProfileLabel.Height = 30
        Me.CurrentProfileLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.CurrentProfileLabel.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.CurrentProfileLabel.Text = "اختر طريقة من تبويب طرق القياس قبل إضافة كاشف أو مرجع أو ضبط جودة."
        '
        'StatusLabel
        '
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 34
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Tabs
        '
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.InstrumentPage, Me.ProfilePage, Me.LotPage, Me.ReferencePage, Me.QcPage})
        Me.InstrumentPage.Text = "الأجهزة"
        Me.ProfilePage.Text = "طرق القياس"
        Me.LotPage.Text = "دفعات الكواشف"
        Me.ReferencePage.Text = "المجالات المرجعية"
        Me.QcPage.Text = "ضبط الجودة"
        ConfigurePageIcon(Me.InstrumentPage, "SettingsSvg")
        ConfigurePageIcon(Me.ProfilePage, "MapSvg")
        ConfigurePageIcon(Me.LotPage, "LabelSvg")
        ConfigurePageIcon(Me.ReferencePage, "ResultSvg")
        ConfigurePageIcon(Me.QcPage, "ReceiveSvg")
        MakeText(Me.InstrumentName, 150)
        MakeText(Me.InstrumentModel, 100)
        MakeText(Me.InstrumentSerial, 100)
        MakeText(Me.ProfileName, 150)
        MakeText(Me.SpecimenType, 100)
        MakeText(Me.MethodName, 100)
        MakeText(Me.UnitName, 50)
        MakeText(Me.ReagentName, 150)
        MakeText(Me.LotNumber, 100)
        MakeText(Me.AgeFrom, 8)
        MakeText(Me.AgeTo, 8)
        MakeText(Me.ReferenceText, 500)
        MakeText(Me.NormalLow, 30)
        MakeText(Me.NormalHigh, 30)
        MakeText(Me.CriticalLow, 30)
        MakeText(Me.CriticalHigh, 30)
        MakeText(Me.ReferenceSource, 300)
        MakeText(Me.QcControl, 150)
        MakeText(Me.QcTarget, 150)
        MakeText(Me.QcObserved, 150)
        MakeText(Me.QcNotes, 500)
        Me.InstrumentSelector.Properties.NullText = "يدوي / دون جهاز"
        Me.InstrumentSelector.Properties.DisplayMember = "InstrumentName"
        Me.InstrumentSelector.Properties.ValueMember = "IDNumber"
        Me.InstrumentSelector.Properties.PopupWidth = 500
        Me.InstrumentSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("InstrumentName", "الجهاز", 210))
        Me.InstrumentSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ModelName", "الموديل", 120))
        Me.InstrumentSelector.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("SerialNumber", "الرقم التسلسلي", 150))
        Me.QcLot.Properties.NullText = "دون دفعة محددة"
        Me.QcLot.Properties.DisplayMember = "LotDisplay"
        Me.QcLot.Properties.ValueMember = "IDNumber"
        Me.QcLot.Properties.PopupWidth = 340
        Me.QcLot.Properties.ShowHeader = False
        Me.QcLot.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("LotDisplay", "الدفعة", 320))
        Me.ReferenceSex.Properties.Items.AddRange(New Object() {"الكل", "ذكر", "أنثى"})
        Me.ReferenceSex.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ReferenceSex.SelectedIndex = 0
        Me.LotExpiry.Properties.Mask.EditMask = "dd/MM/yyyy"
        Me.LotExpiry.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ReferenceDate.Properties.Mask.EditMask = "dd/MM/yyyy"
        Me.ReferenceDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ReferenceDate.EditValue = Date.Today
        Me.QcPassed.Text = "ضبط الجودة ناجح"
        Me.QcPassed.Checked = True
        MakeButton(Me.BtnAddInstrument, "حفظ الجهاز", "SaveSvg")
        MakeButton(Me.BtnAddProfile, "حفظ طريقة جديدة", "SaveSvg")
        MakeButton(Me.BtnAddLot, "حفظ الدفعة", "SaveSvg")
        MakeButton(Me.BtnAddReference, "اعتماد مجال جديد", "SaveSvg")
        MakeButton(Me.BtnAddQc, "تسجيل ضبط الجودة", "SaveSvg")
        MakeButton(Me.BtnToggleInstrument, "تعطيل / تفعيل", "RefreshSvg")
        MakeButton(Me.BtnToggleProfile, "تعطيل / تفعيل", "RefreshSvg")
        MakeButton(Me.BtnToggleLot, "تعطيل / تفعيل", "RefreshSvg")
        AddPage(Me.InstrumentPage, Me.InstrumentGrid, Me.InstrumentView, 135, New FieldEntry() {New FieldEntry("اسم الجهاز", Me.InstrumentName, 220), New FieldEntry("الموديل", Me.InstrumentModel, 170), New FieldEntry("الرقم التسلسلي", Me.InstrumentSerial, 170)}, Me.BtnAddInstrument, Me.BtnToggleInstrument)
        AddPage(Me.ProfilePage, Me.ProfileGrid, Me.ProfileView, 150, New FieldEntry() {New FieldEntry("اسم الطريقة", Me.ProfileName, 190), New FieldEntry("نوع العينة", Me.SpecimenType, 150), New FieldEntry("طريقة القياس", Me.MethodName, 180), New FieldEntry("الوحدة", Me.UnitName, 105), New FieldEntry("الجهاز", Me.InstrumentSelector, 190)}, Me.BtnAddProfile, Me.BtnToggleProfile)
        AddPage(Me.LotPage, Me.LotGrid, Me.LotView, 135, New FieldEntry() {New FieldEntry("الكاشف", Me.ReagentName, 210), New FieldEntry("رقم الدفعة", Me.LotNumber, 170), New FieldEntry("الصلاحية", Me.LotExpiry, 150)}, Me.BtnAddLot, Me.BtnToggleLot)
        AddPage(Me.ReferencePage, Me.ReferenceGrid, Me.ReferenceView, 215, New FieldEntry() {New FieldEntry("الجنس", Me.ReferenceSex, 100), New FieldEntry("العمر من / أيام", Me.AgeFrom, 120), New FieldEntry("العمر إلى / أيام", Me.AgeTo, 120), New FieldEntry("المرجع المعروض", Me.ReferenceText, 230), New FieldEntry("الحد الأدنى", Me.NormalLow, 110), New FieldEntry("الحد الأعلى", Me.NormalHigh, 110), New FieldEntry("حرج أدنى", Me.CriticalLow, 110), New FieldEntry("حرج أعلى", Me.CriticalHigh, 110), New FieldEntry("يسري من", Me.ReferenceDate, 125), New FieldEntry("المصدر / الاعتماد", Me.ReferenceSource, 215)}, Me.BtnAddReference, Nothing)
        AddPage(Me.QcPage, Me.QcGrid, Me.QcView, 145, New FieldEntry() {New FieldEntry("دفعة الكاشف", Me.QcLot, 180), New FieldEntry("اسم الضبط", Me.QcControl, 170), New FieldEntry("المستهدف", Me.QcTarget, 130), New FieldEntry("المرصود", Me.QcObserved, 130), New FieldEntry("الحالة", Me.QcPassed, 155), New FieldEntry("ملاحظة", Me.QcNotes, 230)}, Me.BtnAddQc, Nothing)
        Me.Controls.Add(Me.Tabs)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CurrentProfileLabel)
        Me.Controls.Add(Me.FilterBar)
        Me.Controls.Add(Me.ContextBar)
        Me.Controls.Add(Me.TitleLabel)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FilterBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ClinicSelector As DevExpress.XtraEditors.GridLookUpEdit
    Friend WithEvents ClinicSearchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ServiceSelector As DevExpress.XtraEditors.GridLookUpEdit
    Friend WithEvents ServiceSearchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents FieldSelector As DevExpress.XtraEditors.GridLookUpEdit
    Friend WithEvents FieldSearchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ProfileSelector As DevExpress.XtraEditors.GridLookUpEdit
    Friend WithEvents ProfileSearchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CatalogSearch As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ActiveFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents InstrumentFilter As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ExpiryFilter As DevExpress.XtraEditors.DateEdit
    Friend WithEvents BtnClearSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCloseEditor As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnToggleSelected As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SearchTimer As System.Windows.Forms.Timer
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents InstrumentPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ProfilePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LotPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ReferencePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents QcPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents InstrumentName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents InstrumentModel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents InstrumentSerial As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProfileName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SpecimenType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents MethodName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents InstrumentSelector As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ReagentName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LotNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LotExpiry As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ReferenceSex As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents AgeFrom As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AgeTo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ReferenceText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NormalLow As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NormalHigh As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CriticalLow As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CriticalHigh As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ReferenceDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ReferenceSource As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QcLot As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents QcControl As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QcTarget As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QcObserved As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QcPassed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents QcNotes As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnAddInstrument As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddProfile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddLot As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddReference As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddQc As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnToggleInstrument As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnToggleProfile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnToggleLot As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents InstrumentGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents InstrumentView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ProfileGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ProfileView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LotGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents LotView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ReferenceGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ReferenceView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents QcGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents QcView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TitleLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrentProfileLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

End Class
