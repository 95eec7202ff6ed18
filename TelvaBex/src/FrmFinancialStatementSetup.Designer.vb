<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFinancialStatementSetup
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialStatementSetup))
        Me.TabSetup = New DevExpress.XtraTab.XtraTabControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.PagePeriods = New DevExpress.XtraTab.XtraTabPage()
        Me.GridPeriods = New DevExpress.XtraGrid.GridControl()
        Me.ViewPeriods = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PeriodTop = New DevExpress.XtraEditors.GroupControl()
        Me.FirstPeriod = New DevExpress.XtraEditors.CheckEdit()
        Me.PeriodScale = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PeriodProfile = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PeriodKind = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PeriodTo = New DevExpress.XtraEditors.DateEdit()
        Me.PeriodFrom = New DevExpress.XtraEditors.DateEdit()
        Me.PeriodName = New DevExpress.XtraEditors.TextEdit()
        Me.PeriodID = New DevExpress.XtraEditors.TextEdit()
        Me.LblScale = New DevExpress.XtraEditors.LabelControl()
        Me.LblProfile = New DevExpress.XtraEditors.LabelControl()
        Me.LblKind = New DevExpress.XtraEditors.LabelControl()
        Me.LblTo = New DevExpress.XtraEditors.LabelControl()
        Me.LblFrom = New DevExpress.XtraEditors.LabelControl()
        Me.LblPeriodName = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnDeletePeriod = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSavePeriod = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewPeriod = New DevExpress.XtraEditors.SimpleButton()
        Me.PageAccounts = New DevExpress.XtraTab.XtraTabPage()
        Me.TreeAccounts = New DevExpress.XtraTreeList.TreeList()
        Me.TreeNumColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeNameColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreePositionColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreePerformanceColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeConfirmedColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.AccountPanel = New DevExpress.XtraEditors.GroupControl()
        Me.EffectiveMapping = New DevExpress.XtraEditors.MemoEdit()
        Me.MappingConfirmed = New DevExpress.XtraEditors.CheckEdit()
        Me.MappingOrder = New DevExpress.XtraEditors.TextEdit()
        Me.MappingCaption = New DevExpress.XtraEditors.TextEdit()
        Me.MappingNote = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MappingEquity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MappingOci = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MappingPerformance = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MappingPosition = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SelectedTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LblOrder = New DevExpress.XtraEditors.LabelControl()
        Me.LblCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblNote = New DevExpress.XtraEditors.LabelControl()
        Me.LblEquity = New DevExpress.XtraEditors.LabelControl()
        Me.LblOci = New DevExpress.XtraEditors.LabelControl()
        Me.LblPerformance = New DevExpress.XtraEditors.LabelControl()
        Me.LblPosition = New DevExpress.XtraEditors.LabelControl()
        Me.AccountActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnClearMapping = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveMapping = New DevExpress.XtraEditors.SimpleButton()
        Me.PageNotes = New DevExpress.XtraTab.XtraTabPage()
        Me.GridNoteSetup = New DevExpress.XtraGrid.GridControl()
        Me.ViewNoteSetup = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SetupNoteCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SetupNoteTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SetupNoteRequired = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SetupNoteCompleted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SetupNoteNotApplicable = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoteEditPanel = New DevExpress.XtraEditors.GroupControl()
        Me.NoteReason = New DevExpress.XtraEditors.TextEdit()
        Me.NoteNotApplicable = New DevExpress.XtraEditors.CheckEdit()
        Me.NoteCompleted = New DevExpress.XtraEditors.CheckEdit()
        Me.NoteText = New DevExpress.XtraEditors.MemoEdit()
        Me.NoteTitleText = New DevExpress.XtraEditors.TextEdit()
        Me.NoteCodeText = New DevExpress.XtraEditors.TextEdit()
        Me.LblReason = New DevExpress.XtraEditors.LabelControl()
        Me.LblNoteText = New DevExpress.XtraEditors.LabelControl()
        Me.LblNoteTitle = New DevExpress.XtraEditors.LabelControl()
        Me.NoteActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSaveNote = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.TabSetup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabSetup.SuspendLayout()
        Me.PagePeriods.SuspendLayout()
        CType(Me.GridPeriods, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewPeriods, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PeriodTop.SuspendLayout()
        CType(Me.FirstPeriod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodScale.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodProfile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodKind.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodFrom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PeriodActions.SuspendLayout()
        Me.PageAccounts.SuspendLayout()
        CType(Me.TreeAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AccountPanel.SuspendLayout()
        CType(Me.EffectiveMapping.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingConfirmed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingOrder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingCaption.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingEquity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingOci.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingPerformance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingPosition.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SelectedTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AccountActions.SuspendLayout()
        Me.PageNotes.SuspendLayout()
        CType(Me.GridNoteSetup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewNoteSetup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteEditPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NoteEditPanel.SuspendLayout()
        CType(Me.NoteReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteNotApplicable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteCompleted.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteTitleText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteCodeText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NoteActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabSetup
        '
        Me.TabSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabSetup.Location = New System.Drawing.Point(0, 0)
        Me.TabSetup.Name = "TabSetup"
        Me.TabSetup.SelectedTabPage = Me.PagePeriods
        Me.TabSetup.Size = New System.Drawing.Size(1184, 661)
        Me.TabSetup.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PagePeriods, Me.PageAccounts, Me.PageNotes})
        '
        'PagePeriods
        '
        Me.PagePeriods.Controls.Add(Me.GridPeriods)
        Me.PagePeriods.Controls.Add(Me.PeriodActions)
        Me.PagePeriods.Controls.Add(Me.PeriodTop)
        Me.PagePeriods.Name = "PagePeriods"
        Me.PagePeriods.Size = New System.Drawing.Size(1182, 619)
        Me.PagePeriods.Text = "الفترات المالية"
        Me.PagePeriods.ImageOptions.SvgImage = LoadSvg(resources, "TabPeriodsSvg")
        Me.PagePeriods.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridPeriods
        '
        Me.GridPeriods.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPeriods.MainView = Me.ViewPeriods
        Me.GridPeriods.Name = "GridPeriods"
        Me.GridPeriods.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewPeriods})
        ConfigureReadOnlyView(Me.ViewPeriods)
        '
        'PeriodTop
        '
        Me.PeriodTop.Controls.Add(Me.FirstPeriod)
        Me.PeriodTop.Controls.Add(Me.PeriodScale)
        Me.PeriodTop.Controls.Add(Me.PeriodProfile)
        Me.PeriodTop.Controls.Add(Me.PeriodKind)
        Me.PeriodTop.Controls.Add(Me.PeriodTo)
        Me.PeriodTop.Controls.Add(Me.PeriodFrom)
        Me.PeriodTop.Controls.Add(Me.PeriodName)
        Me.PeriodTop.Controls.Add(Me.PeriodID)
        Me.PeriodTop.Controls.Add(Me.LblScale)
        Me.PeriodTop.Controls.Add(Me.LblProfile)
        Me.PeriodTop.Controls.Add(Me.LblKind)
        Me.PeriodTop.Controls.Add(Me.LblTo)
        Me.PeriodTop.Controls.Add(Me.LblFrom)
        Me.PeriodTop.Controls.Add(Me.LblPeriodName)
        Me.PeriodTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PeriodTop.Name = "PeriodTop"
        Me.PeriodTop.Size = New System.Drawing.Size(1182, 100)
        Me.PeriodTop.Text = "تعريف الفترة"
        ConfigureLabel(Me.LblPeriodName, "اسم الفترة :", 1080, 39)
        ConfigureEditor(Me.PeriodName, 824, 34, 250)
        ConfigureLabel(Me.LblFrom, "من تاريخ :", 758, 39)
        ConfigureDate(Me.PeriodFrom, 628, 34)
        ConfigureLabel(Me.LblTo, "إلى تاريخ :", 562, 39)
        ConfigureDate(Me.PeriodTo, 432, 34)
        ConfigureLabel(Me.LblKind, "نوع الفترة :", 363, 39)
        ConfigureCombo(Me.PeriodKind, 237, 34, 120)
        ConfigureLabel(Me.LblProfile, "ملف المعيار :", 1080, 72)
        ConfigureCombo(Me.PeriodProfile, 824, 67, 250)
        ConfigureLabel(Me.LblScale, "وحدة العرض :", 758, 72)
        ConfigureCombo(Me.PeriodScale, 628, 67, 124)
        Me.FirstPeriod.Location = New System.Drawing.Point(432, 67)
        Me.FirstPeriod.Name = "FirstPeriod"
        Me.FirstPeriod.Properties.Caption = "أول فترة تشغيل"
        Me.FirstPeriod.Size = New System.Drawing.Size(130, 20)
        Me.PeriodID.Visible = False
        '
        'PeriodActions
        '
        Me.PeriodActions.Controls.Add(Me.BtnDeletePeriod)
        Me.PeriodActions.Controls.Add(Me.BtnSavePeriod)
        Me.PeriodActions.Controls.Add(Me.BtnNewPeriod)
        Me.PeriodActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PeriodActions.Size = New System.Drawing.Size(1182, 45)
        ConfigureButton(Me.BtnDeletePeriod, "حذف الفترة", CType(resources.GetObject("IconClose"), DevExpress.Utils.Svg.SvgImage))
        ConfigureButton(Me.BtnSavePeriod, "حفظ الفترة", CType(resources.GetObject("IconSave"), DevExpress.Utils.Svg.SvgImage))
        ConfigureButton(Me.BtnNewPeriod, "فترة جديدة", CType(resources.GetObject("IconNew"), DevExpress.Utils.Svg.SvgImage))
        '
        'PageAccounts
        '
        Me.PageAccounts.Controls.Add(Me.TreeAccounts)
        Me.PageAccounts.Controls.Add(Me.AccountPanel)
        Me.PageAccounts.Controls.Add(Me.AccountActions)
        Me.PageAccounts.Name = "PageAccounts"
        Me.PageAccounts.Size = New System.Drawing.Size(1182, 619)
        Me.PageAccounts.Text = "تصنيف الحسابات"
        Me.PageAccounts.ImageOptions.SvgImage = LoadSvg(resources, "TabAccountsSvg")
        Me.PageAccounts.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'TreeAccounts
        '
        Me.TreeAccounts.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.TreeNumColumn, Me.TreeNameColumn, Me.TreePositionColumn, Me.TreePerformanceColumn, Me.TreeConfirmedColumn})
        Me.TreeAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeAccounts.KeyFieldName = "TreeID"
        Me.TreeAccounts.ParentFieldName = "TreeParentID"
        Me.TreeAccounts.OptionsBehavior.Editable = False
        Me.TreeAccounts.OptionsFind.AlwaysVisible = True
        Me.TreeAccounts.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.RowFocus
        Me.TreeAccounts.OptionsView.ShowAutoFilterRow = True
        Me.TreeAccounts.Name = "TreeAccounts"
        ConfigureTreeColumn(Me.TreeNumColumn, "رقم الحساب", "TreeNumDoted", 100, 0)
        ConfigureTreeColumn(Me.TreeNameColumn, "اسم الحساب", "TreeName", 230, 1)
        ConfigureTreeColumn(Me.TreePositionColumn, "تصنيف المركز المالي", "EffectivePositionCode", 170, 2)
        ConfigureTreeColumn(Me.TreePerformanceColumn, "تصنيف الأداء", "EffectivePerformanceCode", 170, 3)
        ConfigureTreeColumn(Me.TreeConfirmedColumn, "مؤكد", "EffectiveConfirmed", 60, 4)
        '
        'AccountPanel
        '
        Me.AccountPanel.Controls.Add(Me.EffectiveMapping)
        Me.AccountPanel.Controls.Add(Me.MappingConfirmed)
        Me.AccountPanel.Controls.Add(Me.MappingOrder)
        Me.AccountPanel.Controls.Add(Me.MappingCaption)
        Me.AccountPanel.Controls.Add(Me.MappingNote)
        Me.AccountPanel.Controls.Add(Me.MappingEquity)
        Me.AccountPanel.Controls.Add(Me.MappingOci)
        Me.AccountPanel.Controls.Add(Me.MappingPerformance)
        Me.AccountPanel.Controls.Add(Me.MappingPosition)
        Me.AccountPanel.Controls.Add(Me.SelectedTreeID)
        Me.AccountPanel.Controls.Add(Me.LblOrder)
        Me.AccountPanel.Controls.Add(Me.LblCaption)
        Me.AccountPanel.Controls.Add(Me.LblNote)
        Me.AccountPanel.Controls.Add(Me.LblEquity)
        Me.AccountPanel.Controls.Add(Me.LblOci)
        Me.AccountPanel.Controls.Add(Me.LblPerformance)
        Me.AccountPanel.Controls.Add(Me.LblPosition)
        Me.AccountPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.AccountPanel.Name = "AccountPanel"
        Me.AccountPanel.Size = New System.Drawing.Size(390, 574)
        Me.AccountPanel.Text = "التصنيف المباشر للحساب المحدد"
        ConfigureLabel(Me.LblPosition, "المركز المالي :", 278, 43)
        ConfigureCombo(Me.MappingPosition, 18, 38, 254)
        ConfigureLabel(Me.LblPerformance, "الربح أو الخسارة :", 278, 78)
        ConfigureCombo(Me.MappingPerformance, 18, 73, 254)
        ConfigureLabel(Me.LblOci, "الدخل الشامل الآخر :", 278, 113)
        ConfigureCombo(Me.MappingOci, 18, 108, 254)
        ConfigureLabel(Me.LblEquity, "مكون حقوق الملكية :", 278, 148)
        ConfigureCombo(Me.MappingEquity, 18, 143, 254)
        ConfigureLabel(Me.LblNote, "رقم الإيضاح :", 278, 183)
        ConfigureCombo(Me.MappingNote, 18, 178, 254)
        ConfigureLabel(Me.LblCaption, "بيان مخصص :", 278, 218)
        ConfigureEditor(Me.MappingCaption, 18, 213, 254)
        ConfigureLabel(Me.LblOrder, "الترتيب :", 278, 253)
        ConfigureEditor(Me.MappingOrder, 172, 248, 100)
        Me.MappingConfirmed.Location = New System.Drawing.Point(18, 248)
        Me.MappingConfirmed.Properties.Caption = "تمت مراجعة التصنيف وتأكيده"
        Me.MappingConfirmed.Size = New System.Drawing.Size(150, 20)
        Me.EffectiveMapping.Location = New System.Drawing.Point(18, 290)
        Me.EffectiveMapping.Properties.ReadOnly = True
        Me.EffectiveMapping.Size = New System.Drawing.Size(354, 170)
        Me.SelectedTreeID.Visible = False
        '
        'AccountActions
        '
        Me.AccountActions.Controls.Add(Me.BtnClearMapping)
        Me.AccountActions.Controls.Add(Me.BtnSaveMapping)
        Me.AccountActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AccountActions.Size = New System.Drawing.Size(1182, 45)
        ConfigureButton(Me.BtnClearMapping, "مسح التصنيف المباشر", CType(resources.GetObject("IconClose"), DevExpress.Utils.Svg.SvgImage))
        ConfigureButton(Me.BtnSaveMapping, "حفظ وتأكيد التصنيف", CType(resources.GetObject("IconSave"), DevExpress.Utils.Svg.SvgImage))
        '
        'PageNotes
        '
        Me.PageNotes.Controls.Add(Me.GridNoteSetup)
        Me.PageNotes.Controls.Add(Me.NoteEditPanel)
        Me.PageNotes.Controls.Add(Me.NoteActions)
        Me.PageNotes.Name = "PageNotes"
        Me.PageNotes.Size = New System.Drawing.Size(1182, 619)
        Me.PageNotes.Text = "الإيضاحات والسياسات"
        Me.PageNotes.ImageOptions.SvgImage = LoadSvg(resources, "TabNotesSvg")
        Me.PageNotes.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridNoteSetup
        '
        Me.GridNoteSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridNoteSetup.MainView = Me.ViewNoteSetup
        Me.GridNoteSetup.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewNoteSetup})
        Me.ViewNoteSetup.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.SetupNoteCode, Me.SetupNoteTitle, Me.SetupNoteRequired, Me.SetupNoteCompleted, Me.SetupNoteNotApplicable})
        ConfigureReadOnlyView(Me.ViewNoteSetup)
        ConfigureGridColumn(Me.SetupNoteCode, "رقم", "NoteCode", 60, 0)
        ConfigureGridColumn(Me.SetupNoteTitle, "الإيضاح", "NoteTitle", 300, 1)
        ConfigureGridColumn(Me.SetupNoteRequired, "مطلوب", "IsRequired", 70, 2)
        ConfigureGridColumn(Me.SetupNoteCompleted, "مكتمل", "IsCompleted", 70, 3)
        ConfigureGridColumn(Me.SetupNoteNotApplicable, "لا ينطبق", "IsNotApplicable", 80, 4)
        '
        'NoteEditPanel
        '
        Me.NoteEditPanel.Controls.Add(Me.NoteReason)
        Me.NoteEditPanel.Controls.Add(Me.NoteNotApplicable)
        Me.NoteEditPanel.Controls.Add(Me.NoteCompleted)
        Me.NoteEditPanel.Controls.Add(Me.NoteText)
        Me.NoteEditPanel.Controls.Add(Me.NoteTitleText)
        Me.NoteEditPanel.Controls.Add(Me.NoteCodeText)
        Me.NoteEditPanel.Controls.Add(Me.LblReason)
        Me.NoteEditPanel.Controls.Add(Me.LblNoteText)
        Me.NoteEditPanel.Controls.Add(Me.LblNoteTitle)
        Me.NoteEditPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.NoteEditPanel.Size = New System.Drawing.Size(1182, 245)
        Me.NoteEditPanel.Text = "تحرير الإيضاح المحدد"
        ConfigureLabel(Me.LblNoteTitle, "عنوان الإيضاح :", 1080, 40)
        ConfigureEditor(Me.NoteTitleText, 640, 35, 434)
        Me.NoteTitleText.Properties.ReadOnly = True
        Me.NoteCodeText.Visible = False
        ConfigureLabel(Me.LblNoteText, "النص والسياسة :", 1080, 76)
        Me.NoteText.Location = New System.Drawing.Point(18, 70)
        Me.NoteText.Size = New System.Drawing.Size(1056, 105)
        Me.NoteCompleted.Location = New System.Drawing.Point(912, 186)
        Me.NoteCompleted.Properties.Caption = "مكتمل ومراجع"
        Me.NoteNotApplicable.Location = New System.Drawing.Point(780, 186)
        Me.NoteNotApplicable.Properties.Caption = "لا ينطبق"
        ConfigureLabel(Me.LblReason, "سبب عدم الانطباق :", 660, 190)
        ConfigureEditor(Me.NoteReason, 18, 185, 636)
        '
        'NoteActions
        '
        Me.NoteActions.Controls.Add(Me.BtnSaveNote)
        Me.NoteActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.NoteActions.Size = New System.Drawing.Size(1182, 45)
        ConfigureButton(Me.BtnSaveNote, "حفظ الإيضاح", CType(resources.GetObject("IconSave"), DevExpress.Utils.Svg.SvgImage))
        '
        'FrmFinancialStatementSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 661)
        Me.PeriodID.Name = "PeriodID"
        Me.PeriodName.Name = "PeriodName"
        Me.PeriodFrom.Name = "PeriodFrom"
        Me.PeriodTo.Name = "PeriodTo"
        Me.PeriodKind.Name = "PeriodKind"
        Me.PeriodProfile.Name = "PeriodProfile"
        Me.PeriodScale.Name = "PeriodScale"
        Me.MappingPosition.Name = "MappingPosition"
        Me.MappingPerformance.Name = "MappingPerformance"
        Me.MappingOci.Name = "MappingOci"
        Me.MappingEquity.Name = "MappingEquity"
        Me.MappingNote.Name = "MappingNote"
        Me.MappingCaption.Name = "MappingCaption"
        Me.MappingOrder.Name = "MappingOrder"
        Me.MappingConfirmed.Name = "MappingConfirmed"
        Me.NoteTitleText.Name = "NoteTitleText"
        Me.NoteText.Name = "NoteText"
        Me.NoteCompleted.Name = "NoteCompleted"
        Me.NoteNotApplicable.Name = "NoteNotApplicable"
        Me.NoteReason.Name = "NoteReason"
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "PeriodID"
        Me.SaveStatus.RecordTitleControlName = "PeriodName"
        Me.SaveStatus.TrackedInputControlNames = "PeriodName;PeriodFrom;PeriodTo;PeriodKind;PeriodProfile;PeriodScale;FirstPeriod;MappingPosition;MappingPerformance;MappingOci;MappingEquity;MappingNote;MappingCaption;MappingOrder;MappingConfirmed;NoteTitleText;NoteText;NoteCompleted;NoteNotApplicable;NoteReason"
        Me.Controls.Add(Me.TabSetup)
        Me.Controls.Add(Me.SaveStatus)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.Name = "FrmFinancialStatementSetup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إعداد القوائم المالية"
        CType(Me.TabSetup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabSetup.ResumeLayout(False)
        Me.PagePeriods.ResumeLayout(False)
        CType(Me.GridPeriods, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewPeriods, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PeriodTop.ResumeLayout(False)
        Me.PeriodTop.PerformLayout()
        CType(Me.FirstPeriod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodScale.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodProfile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodKind.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodFrom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PeriodActions.ResumeLayout(False)
        Me.PageAccounts.ResumeLayout(False)
        CType(Me.TreeAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AccountPanel.ResumeLayout(False)
        Me.AccountPanel.PerformLayout()
        CType(Me.EffectiveMapping.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingConfirmed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingOrder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingCaption.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingEquity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingOci.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingPerformance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingPosition.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SelectedTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AccountActions.ResumeLayout(False)
        Me.PageNotes.ResumeLayout(False)
        CType(Me.GridNoteSetup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewNoteSetup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteEditPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NoteEditPanel.ResumeLayout(False)
        Me.NoteEditPanel.PerformLayout()
        CType(Me.NoteReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteNotApplicable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteCompleted.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteTitleText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteCodeText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NoteActions.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents TabSetup As DevExpress.XtraTab.XtraTabControl

    Friend WithEvents PagePeriods As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridPeriods As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewPeriods As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PeriodTop As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FirstPeriod As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PeriodScale As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PeriodProfile As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PeriodKind As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PeriodTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents PeriodFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents PeriodName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PeriodID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblScale As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblProfile As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblKind As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblPeriodName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PeriodActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnDeletePeriod As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSavePeriod As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewPeriod As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents PageAccounts As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TreeAccounts As DevExpress.XtraTreeList.TreeList
    Friend WithEvents TreeNumColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeNameColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreePositionColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreePerformanceColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeConfirmedColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents AccountPanel As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EffectiveMapping As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents MappingConfirmed As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents MappingOrder As DevExpress.XtraEditors.TextEdit
    Friend WithEvents MappingCaption As DevExpress.XtraEditors.TextEdit
    Friend WithEvents MappingNote As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents MappingEquity As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents MappingOci As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents MappingPerformance As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents MappingPosition As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SelectedTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblOrder As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblEquity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblOci As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblPerformance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblPosition As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AccountActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnClearMapping As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSaveMapping As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents PageNotes As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridNoteSetup As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewNoteSetup As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SetupNoteCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SetupNoteTitle As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SetupNoteRequired As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SetupNoteCompleted As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SetupNoteNotApplicable As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NoteEditPanel As DevExpress.XtraEditors.GroupControl
    Friend WithEvents NoteReason As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NoteNotApplicable As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents NoteCompleted As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents NoteText As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents NoteTitleText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NoteCodeText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblReason As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblNoteText As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblNoteTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoteActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSaveNote As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
