<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabWorklist
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmLabWorklist))
        TitleLabel = New DevExpress.XtraEditors.LabelControl()
        Header = New TableLayoutPanel()
        DepartmentSelector = New DevExpress.XtraEditors.ButtonEdit()
        SearchText = New DevExpress.XtraEditors.ButtonEdit()
        SearchTimer = New Timer(components)
        RefreshTimer = New Timer(components)
        AccessionSearch = New DevExpress.XtraEditors.TextEdit()
        StatusFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        FromDate = New DevExpress.XtraEditors.DateEdit()
        ToDate = New DevExpress.XtraEditors.DateEdit()
        Body = New Panel()
        Grid = New DevExpress.XtraGrid.GridControl()
        View = New DevExpress.XtraGrid.Views.Grid.GridView()
        ColPatient = New DevExpress.XtraGrid.Columns.GridColumn()
        ColFile = New DevExpress.XtraGrid.Columns.GridColumn()
        ColService = New DevExpress.XtraGrid.Columns.GridColumn()
        ColApproval = New DevExpress.XtraGrid.Columns.GridColumn()
        ColDoctor = New DevExpress.XtraGrid.Columns.GridColumn()
        ColSource = New DevExpress.XtraGrid.Columns.GridColumn()
        ColRequest = New DevExpress.XtraGrid.Columns.GridColumn()
        ColDate = New DevExpress.XtraGrid.Columns.GridColumn()
        ColStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        ColRejectNote = New DevExpress.XtraGrid.Columns.GridColumn()
        ColAccession = New DevExpress.XtraGrid.Columns.GridColumn()
        ColSpecimen = New DevExpress.XtraGrid.Columns.GridColumn()
        ColDevice = New DevExpress.XtraGrid.Columns.GridColumn()
        CommandBar = New Panel()
        Commands = New TableLayoutPanel()
        BtnTubes = New DevExpress.XtraEditors.SimpleButton()
        BtnNewRequest = New DevExpress.XtraEditors.SimpleButton()
        BtnShowCreated = New DevExpress.XtraEditors.SimpleButton()
        BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        BtnNewSpecimen = New DevExpress.XtraEditors.SimpleButton()
        BtnLabToLab = New DevExpress.XtraEditors.SimpleButton()
        BtnReject = New DevExpress.XtraEditors.SimpleButton()
        BtnResult = New DevExpress.XtraEditors.SimpleButton()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnApprove = New DevExpress.XtraEditors.SimpleButton()
        BtnGroupedPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnLabel = New DevExpress.XtraEditors.SimpleButton()
        BtnMore = New DevExpress.XtraEditors.SimpleButton()
        BtnTemplates = New DevExpress.XtraEditors.SimpleButton()
        BtnDevices = New Global.DevExpress.XtraEditors.SimpleButton()
        BtnActions = New Global.DevExpress.XtraEditors.SimpleButton()
        BtnSound = New Global.DevExpress.XtraEditors.CheckButton()
        ActionsMenu = New ContextMenuStrip(components)
        MenuSpecimen = New ToolStripMenuItem("تسجيل عينة لطلبات محددة")
        MenuReject = New ToolStripMenuItem("رفض العينة")
        MenuLabel = New ToolStripMenuItem("ملصق العينة")
        MenuTemplates = New ToolStripMenuItem("إعداد قوالب المختبر")
        MenuApprove = New ToolStripMenuItem("مصادقة الطلب (كل التحاليل المحفوظة)")
        MenuRevoke = New ToolStripMenuItem("إلغاء مصادقة الطلب")
        MenuExternal = New ToolStripMenuItem("Lab to Lab")
        MenuEditSeparator = New ToolStripSeparator()
        MenuEditInvoice = New ToolStripMenuItem("تعديل فاتورة الخدمة")
        MenuEditPatient = New ToolStripMenuItem("تعديل بطاقة الحالة")
        MenuEditTemplate = New ToolStripMenuItem("تعديل قالب التحليل")
        MenuEditDeviceLink = New ToolStripMenuItem("تعديل ربط التحليل بالجهاز")
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Legend = New FlowLayoutPanel()
        LegendCaption = New DevExpress.XtraEditors.LabelControl()
        LegendProgress = New DevExpress.XtraEditors.LabelControl()
        LegendDone = New DevExpress.XtraEditors.LabelControl()
        LegendRejected = New DevExpress.XtraEditors.LabelControl()
        Header.SuspendLayout()
        CType(DepartmentSelector.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SearchText.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(AccessionSearch.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(StatusFilter.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FromDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ToDate.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Grid, ComponentModel.ISupportInitialize).BeginInit()
        CType(View, ComponentModel.ISupportInitialize).BeginInit()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        CommandBar.SuspendLayout()
        Legend.SuspendLayout()
        SuspendLayout()
        '
        'TitleLabel
        '
        SilaLabChrome.ConfigureHeader(TitleLabel, "TitleLabel", "المختبر | طلبات القسم")
        '
        'Legend
        '
        Legend.Name = "Legend"
        Legend.Dock = DockStyle.Top
        Legend.Height = 28
        Legend.Padding = New Padding(6, 2, 6, 3)
        Legend.FlowDirection = FlowDirection.RightToLeft
        Legend.RightToLeft = RightToLeft.No
        Legend.WrapContents = False
        '
        'LegendCaption
        '
        LegendCaption.Name = "LegendCaption"
        LegendCaption.Text = "ألوان الصفوف:"
        LegendCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        LegendCaption.Size = New Size(96, 21)
        LegendCaption.Margin = New Padding(3, 1, 3, 1)
        LegendCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LegendCaption.Appearance.Options.UseTextOptions = True
        LegendCaption.RightToLeft = RightToLeft.Yes
        '
        ConfigureLegend(LegendProgress, "LegendProgress", "تحت الإجراء")
        ConfigureLegend(LegendDone, "LegendDone", "مصادق")
        ConfigureLegend(LegendRejected, "LegendRejected", "عينة مرفوضة")
        '
        'Legend controls (caption stays first, at the visual start)
        '
        Legend.Controls.AddRange(New Control() {LegendCaption, LegendProgress, LegendDone, LegendRejected})
        '
        'Header
        '
        Header.Name = "Header"
        Header.Dock = DockStyle.Top
        Header.Height = 44
        Header.Padding = New Padding(6, 4, 6, 4)
        Header.ColumnCount = 6
        Header.RowCount = 1
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 21F))
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 14F))
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 12F))
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 12F))
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 23F))
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18F))
        Header.RowStyles.Add(New System.Windows.Forms.RowStyle(SizeType.Percent, 100F))
        '
        'DepartmentSelector
        '
        SilaLabChrome.ConfigureEditor(DepartmentSelector, "DepartmentSelector", "اختر قسم المختبر")
        DepartmentSelector.Margin = New Padding(3)
        DepartmentSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        DepartmentSelector.Properties.Buttons.Clear()
        DepartmentSelector.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        DepartmentSelector.ToolTip = "القسم المنفذ"
        '
        'StatusFilter
        '
        SilaLabChrome.ConfigureCombo(StatusFilter, "StatusFilter", "")
        StatusFilter.Margin = New Padding(3)
        StatusFilter.Properties.Items.AddRange(New Object() {"تحت الإجراء", "مصادق", "عينة مرفوضة", "الكل"})
        StatusFilter.SelectedIndex = 0
        StatusFilter.ToolTip = "حالة الطلبات المعروضة"
        '
        'FromDate / ToDate
        '
        For Each dateEditor As DevExpress.XtraEditors.DateEdit In New DevExpress.XtraEditors.DateEdit() {FromDate, ToDate}
            SilaLabChrome.ConfigureEditor(dateEditor, If(dateEditor Is FromDate, "FromDate", "ToDate"), If(dateEditor Is FromDate, "من تاريخ", "إلى تاريخ"))
            dateEditor.Margin = New Padding(3)
            dateEditor.Properties.Mask.EditMask = "dd/MM/yyyy"
            dateEditor.Properties.Mask.UseMaskAsDisplayFormat = True
            dateEditor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
            dateEditor.Properties.Buttons.Clear()
            dateEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
            dateEditor.Properties.CalendarTimeProperties.Buttons.Clear()
            dateEditor.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Next
        '
        'SearchText
        '
        SilaLabChrome.ConfigureEditor(SearchText, "SearchText", "المريض أو رقم الطلب أو التحليل أو العينة")
        SearchText.Margin = New Padding(3)
        SearchText.Properties.MaxLength = 200
        SearchText.Properties.Buttons.Clear()
        SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        SearchText.ToolTip = "ابحث داخل اسم المريض أو التحليل؛ زر × يمسح البحث"
        '
        'AccessionSearch
        '
        SilaLabChrome.ConfigureEditor(AccessionSearch, "AccessionSearch", "امسح باركود العينة أو اكتب رقمها")
        AccessionSearch.Margin = New Padding(3)
        AccessionSearch.Properties.MaxLength = 50
        AccessionSearch.ToolTip = "باركود العينة أو رقمها ثم Enter"
        '
        'SearchTimer / RefreshTimer
        '
        SearchTimer.Interval = 300
        RefreshTimer.Interval = 30000
        '
        'Header controls
        '
        Header.Controls.Add(DepartmentSelector, 0, 0)
        Header.Controls.Add(StatusFilter, 1, 0)
        Header.Controls.Add(FromDate, 2, 0)
        Header.Controls.Add(ToDate, 3, 0)
        Header.Controls.Add(SearchText, 4, 0)
        Header.Controls.Add(AccessionSearch, 5, 0)
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Body, "Body")
        '
        'Grid / View
        '
        SilaLabChrome.ConfigureGrid(Grid, View, "Grid", "View", True)
        View.OptionsSelection.MultiSelect = True
        View.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
        View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {ColPatient, ColFile, ColService, ColApproval, ColDoctor, ColSource, ColRequest, ColDate, ColStatus, ColRejectNote, ColAccession, ColSpecimen, ColDevice})
        For Each gridColumn As DevExpress.XtraGrid.Columns.GridColumn In View.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In {gridColumn.AppearanceHeader, gridColumn.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
        ColPatient.Name = "ColPatient"
        ColPatient.FieldName = "SickName"
        ColPatient.Caption = "المريض"
        ColPatient.Visible = True
        ColPatient.VisibleIndex = 0
        ColPatient.Width = 210
        ColPatient.MinWidth = 190
        ColFile.Name = "ColFile"
        ColFile.FieldName = "SickNo"
        ColFile.Caption = "رقم الملف"
        ColFile.Visible = True
        ColFile.VisibleIndex = 1
        ColFile.Width = 90
        ColFile.MinWidth = 80
        ColService.Name = "ColService"
        ColService.FieldName = "ProgressText"
        ColService.Caption = "التحاليل المنجزة"
        ColService.Visible = True
        ColService.VisibleIndex = 2
        ColService.Width = 125
        ColService.MinWidth = 115
        ColApproval.Name = "ColApproval"
        ColApproval.FieldName = "ApprovalText"
        ColApproval.Caption = "المصادقة"
        ColApproval.Visible = False
        ColApproval.Width = 90
        ColApproval.MinWidth = 80
        ColApproval.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        ColDoctor.Name = "ColDoctor"
        ColDoctor.FieldName = "RequestingDoctorName"
        ColDoctor.Caption = "الطبيب الطالب"
        ColDoctor.Visible = True
        ColDoctor.VisibleIndex = 3
        ColDoctor.Width = 150
        ColDoctor.MinWidth = 140
        ColSource.Name = "ColSource"
        ColSource.FieldName = "SourceName"
        ColSource.Caption = "المصدر"
        ColSource.Visible = True
        ColSource.VisibleIndex = 4
        ColSource.Width = 110
        ColSource.MinWidth = 95
        ColSource.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        ColRequest.Name = "ColRequest"
        ColRequest.FieldName = "FatoraID"
        ColRequest.Caption = "الطلب"
        ColRequest.Visible = True
        ColRequest.VisibleIndex = 5
        ColRequest.Width = 85
        ColRequest.MinWidth = 75
        ColDate.Name = "ColDate"
        ColDate.FieldName = "RequestedDate"
        ColDate.Caption = "التاريخ"
        ColDate.Visible = True
        ColDate.VisibleIndex = 6
        ColDate.Width = 120
        ColDate.MinWidth = 105
        ColStatus.Name = "ColStatus"
        ColStatus.FieldName = "Status"
        ColStatus.Caption = "الحالة"
        ColStatus.Visible = True
        ColStatus.VisibleIndex = 7
        ColStatus.Width = 175
        ColStatus.MinWidth = 150
        ColStatus.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        ColRejectNote.Name = "ColRejectNote"
        ColRejectNote.FieldName = "RejectionReason"
        ColRejectNote.Caption = "ملاحظة الرفض"
        ColRejectNote.Visible = False
        ColRejectNote.Width = 190
        ColRejectNote.MinWidth = 130
        ColRejectNote.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        ColRejectNote.AppearanceCell.Options.UseTextOptions = True
        ColRejectNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColRejectNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColRejectNote.AppearanceHeader.Options.UseTextOptions = True
        ColRejectNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColRejectNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColAccession.Name = "ColAccession"
        ColAccession.FieldName = "Tubes"
        ColAccession.Caption = "الأنابيب"
        ColAccession.Visible = True
        ColAccession.VisibleIndex = 8
        ColAccession.Width = 120
        ColAccession.MinWidth = 95
        ColSpecimen.Name = "ColSpecimen"
        ColSpecimen.FieldName = "SpecimenStatus"
        ColSpecimen.Caption = "العينة"
        ColSpecimen.Visible = False
        ColSpecimen.Width = 100
        ColSpecimen.MinWidth = 90
        ColDevice.Name = "ColDevice"
        ColDevice.FieldName = "DeviceText"
        ColDevice.Caption = "الجهاز"
        ColDevice.Visible = True
        ColDevice.VisibleIndex = 9
        ColDevice.Width = 125
        ColDevice.MinWidth = 105
        ColDevice.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        View.OptionsView.ShowAutoFilterRow = True
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In {ColPatient, ColService, ColApproval, ColDoctor, ColSource, ColStatus, ColRejectNote, ColAccession, ColSpecimen, ColDevice}
            column.OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains
        Next
        Body.Controls.Add(Grid)
        '
        'CommandBar
        '
        CommandBar.Name = "CommandBar"
        CommandBar.Dock = DockStyle.Bottom
        CommandBar.Height = 49
        '
        'Commands
        '
        SilaLabChrome.ConfigureCommand(BtnNewRequest, "BtnNewRequest", "طلب جديد", "فاتورة خدمة جديدة لطلب تحليل", "NewSvg", resources, 116)
        SilaLabChrome.ConfigureCommand(BtnNewSpecimen, "BtnNewSpecimen", "العينة والملصق", "تسجيل العينة وطباعة ملصقها بضغطة واحدة؛ التحليل الذي بلا أنبوب يفتح «الأنابيب»", "SpecimenSvg", resources, 142)
        SilaLabChrome.ConfigureCommand(BtnTubes, "BtnTubes", "الأنابيب", "أنابيب الطلب: أنبوب لكل مجموعة تحاليل، وطباعة الملصق والرفض", "TubesSvg", resources, 98)
        SilaLabChrome.ConfigureCommand(BtnResult, "BtnResult", "فتح النتائج", "فتح نتائج الطلب لإدخالها أو مراجعتها", "ResultsSvg", resources, 114)
        SilaLabChrome.ConfigureCommand(BtnPrint, "BtnPrint", "طباعة", "طباعة نتائج الطلب المصادق عليها", "PrintSvg", resources, 94)
        SilaLabChrome.ConfigureCommand(BtnShowCreated, "BtnShowCreated", "الطلب المحفوظ", "إظهار الطلب المحفوظ الذي يخفيه الفلتر الحالي", "SavedRequestSvg", resources, 146)
        BtnShowCreated.Visible = False
        SilaLabChrome.ConfigureCommand(BtnLabToLab, "BtnLabToLab", "Lab to Lab", "تسجيل طلب Lab to Lab: حالة من مختبر أو جهة أخرى مع تحاليلها", "ExternalLabSvg", resources, 116)
        BtnLabToLab.Visible = False
        SilaLabChrome.ConfigureCommand(BtnActions, "BtnActions", "إجراءات أخرى", "إجراءات أخرى على العينة والطلب", "MoreSvg", resources, 130)
        SilaLabChrome.ConfigureCommand(BtnDevices, "BtnDevices", "وارد الجهاز", "وارد أجهزة التحاليل: الرسائل بلا عينة والقيم التي تحتاج تدخلًا", "DeviceInboxSvg", resources, 146)
        SilaLabChrome.ConfigureCommand(BtnMore, "BtnMore", "طلبات أقدم", "تحميل طلبات أقدم", "OlderSvg", resources, 124)
        SilaLabChrome.ConfigureCommand(BtnRefresh, "BtnRefresh", "تحديث", "تحديث الطلبات (F5)", "RefreshSvg", resources, 96)
        SilaLabChrome.ConfigureCommand(BtnSound, "BtnSound", "", "الصوت: تنبيه صوتي عند وصول طلب جديد", "SoundSvg", resources, 51)
        BtnSound.Checked = True
        SilaLabChrome.ConfigureRailTable(Commands, "Commands", New Control() {BtnNewRequest, BtnNewSpecimen, BtnTubes, BtnResult, BtnPrint, BtnShowCreated}, New Control() {BtnLabToLab, BtnActions, BtnDevices, BtnMore, BtnRefresh, BtnSound}, DockStyle.Fill)
        Commands.Padding = New Padding(3, 4, 3, 4)
        '
        'base widths for the adaptive rail (see ArrangeCommands)
        '
        For Each railButton As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {BtnNewRequest, BtnNewSpecimen, BtnTubes, BtnResult, BtnPrint, BtnShowCreated, BtnLabToLab, BtnActions, BtnDevices, BtnMore, BtnRefresh, BtnSound}
            railButton.Tag = railButton.Width
        Next
        CommandBar.Controls.Add(Commands)
        '
        'workflow buttons (kept hidden; their commands live in the action menu)
        '
        SilaLabChrome.ConfigureCommand(BtnReject, "BtnReject", "رفض العينة", "رفض العينة مع ملاحظة", "RejectSvg", resources, 110)
        SilaLabChrome.ConfigureCommand(BtnLabel, "BtnLabel", "ملصق العينة", "ملصق العينة", "LabelSvg", resources, 110)
        SilaLabChrome.ConfigureCommand(BtnApprove, "BtnApprove", "مصادقة الطلب", "مصادقة كل تحاليل الطلب المحفوظة باسمك؛ الطباعة للمصادق فقط", "ApproveSvg", resources, 128)
        SilaLabChrome.ConfigureCommand(BtnGroupedPrint, "BtnGroupedPrint", "معاينة مجمعة", "معاينة نتائج الطلب مجمعة", "GroupedPreviewSvg", resources, 120)
        SilaLabChrome.ConfigureCommand(BtnTemplates, "BtnTemplates", "قوالب المختبر", "إعداد قوالب المختبر", "TemplatesSvg", resources, 120)
        For Each hiddenButton As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {BtnReject, BtnLabel, BtnApprove, BtnGroupedPrint, BtnTemplates}
            hiddenButton.Visible = False
            components.Add(hiddenButton)
        Next
        '
        'ActionsMenu
        '
        ActionsMenu.Name = "ActionsMenu"
        ActionsMenu.RightToLeft = RightToLeft.Yes
        ActionsMenu.Items.AddRange(New ToolStripItem() {MenuSpecimen, MenuReject, MenuLabel, MenuApprove, MenuRevoke, MenuExternal, MenuEditSeparator, MenuEditInvoice, MenuEditPatient, MenuEditTemplate, MenuEditDeviceLink})
        '
        'ActionsMenu command glyphs
        '
        Dim actionItemKeys As String() = {"SpecimenSvg", "RejectSvg", "LabelSvg", "ApproveSvg", "RevokeAllSvg", "ExternalLabSvg"}
        For submenuIndex As Integer = 0 To actionItemKeys.Length - 1
            ActionsMenu.Items(submenuIndex).Image = New DevExpress.Utils.Svg.SvgBitmap(SilaLabChrome.LoadSvg(resources, actionItemKeys(submenuIndex))).Render(New Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.False, DevExpress.Utils.DefaultBoolean.False)
        Next
        '
        'Edit glyphs
        '
        Dim editEntries As ToolStripMenuItem() = {MenuEditInvoice, MenuEditPatient, MenuEditTemplate, MenuEditDeviceLink}
        Dim editKeys As String() = {"InvoiceSvg", "PatientCardSvg", "TemplatesSvg", "LinkSvg"}
        For submenuIndex As Integer = 0 To editKeys.Length - 1
            editEntries(submenuIndex).Image = New DevExpress.Utils.Svg.SvgBitmap(SilaLabChrome.LoadSvg(resources, editKeys(submenuIndex))).Render(New Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.False, DevExpress.Utils.DefaultBoolean.False)
        Next
        MenuSpecimen.Name = "MenuSpecimen"
        MenuReject.Name = "MenuReject"
        MenuLabel.Name = "MenuLabel"
        MenuApprove.Name = "MenuApprove"
        MenuRevoke.Name = "MenuRevoke"
        MenuExternal.Name = "MenuExternal"
        MenuEditSeparator.Name = "MenuEditSeparator"
        MenuEditInvoice.Name = "MenuEditInvoice"
        MenuEditPatient.Name = "MenuEditPatient"
        MenuEditTemplate.Name = "MenuEditTemplate"
        MenuEditDeviceLink.Name = "MenuEditDeviceLink"
        MenuTemplates.Name = "MenuTemplates"
        MenuTemplates.Visible = False
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(StatusLabel, "StatusLabel", "اختر قسم المختبر لعرض الطلبات.")
        '
        'Form
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabWorklist", "المختبر | طلبات القسم", New Size(1120, 700), New Size(850, 540))
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(CommandBar)
        Controls.Add(Header)
        Controls.Add(Legend)
        Controls.Add(TitleLabel)
        Header.ResumeLayout(False)
        CType(DepartmentSelector.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SearchText.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(AccessionSearch.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(StatusFilter.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Grid, ComponentModel.ISupportInitialize).EndInit()
        CType(View, ComponentModel.ISupportInitialize).EndInit()
        Body.ResumeLayout(False)
        Commands.ResumeLayout(False)
        CommandBar.ResumeLayout(False)
        Legend.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents TitleLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Header As TableLayoutPanel
    Friend WithEvents Legend As FlowLayoutPanel
    Friend WithEvents LegendCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendProgress As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendDone As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendRejected As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DepartmentSelector As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents SearchText As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents SearchTimer As Timer
    Friend WithEvents RefreshTimer As Timer
    Friend WithEvents BtnSound As Global.DevExpress.XtraEditors.CheckButton
    Friend WithEvents AccessionSearch As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StatusFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents Body As Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColPatient As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFile As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColService As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColApproval As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDoctor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRequest As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRejectNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAccession As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSpecimen As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDevice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CommandBar As Panel
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents BtnTubes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewRequest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnShowCreated As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As Global.DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewSpecimen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLabToLab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReject As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnResult As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnApprove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGroupedPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLabel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMore As Global.DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTemplates As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDevices As Global.DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnActions As Global.DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ActionsMenu As ContextMenuStrip
    Friend WithEvents MenuSpecimen As ToolStripMenuItem
    Friend WithEvents MenuReject As ToolStripMenuItem
    Friend WithEvents MenuLabel As ToolStripMenuItem
    Friend WithEvents MenuTemplates As ToolStripMenuItem
    Friend WithEvents MenuApprove As ToolStripMenuItem
    Friend WithEvents MenuRevoke As ToolStripMenuItem
    Friend WithEvents MenuExternal As ToolStripMenuItem
    Friend WithEvents MenuEditSeparator As ToolStripSeparator
    Friend WithEvents MenuEditInvoice As ToolStripMenuItem
    Friend WithEvents MenuEditPatient As ToolStripMenuItem
    Friend WithEvents MenuEditTemplate As ToolStripMenuItem
    Friend WithEvents MenuEditDeviceLink As ToolStripMenuItem
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
