' Builds two regions of the doctor's card form in code. InitializeFrame creates the header and
' identity labels, a bottom guidance label, and a command rail of fifteen buttons.
' InitializeWorklist builds one fill-docked panel holding the filter group, a three-page tab
' control with two grids and a department inbox, and a status label. Each method constructs all of
' its controls first and configures them afterwards, so the Configure helpers always receive
' existing instances. The resource manager passed in goes to ConfigureCommand and ConfigurePage
' along with a named image key for each button and tab page. Only six rail buttons, two tab pages
' and the visible grid columns are showing at the start; everything else here starts hidden.
Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Every field used below is assigned a new instance at the top, before any ConfigureCommand or
    ''' ConfigureRailTable call, so no helper is handed Nothing.
    ''' </summary>
    Private Sub InitializeFrame(resources As System.ComponentModel.ComponentResourceManager)
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WorkingIdentityLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WorkflowGuidance = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnWorklistOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearchSick = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDepartmentWorkspace = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAdmissionOlder = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnChangeWorkplace = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSettingsMenu = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWorklistRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSchemaDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_sick_fatora = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_prescription = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCompleteEncounter = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewProgress = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintMenu = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnReturnToPatients = New DevExpress.XtraEditors.SimpleButton()

        ' AutoSizeMode None lets the fixed Height of 34 take effect; with Dock Top the label spans
        ' the full width, and the padding keeps the bold text 10 px from each side.
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "عيادتي"

        ' Second top-docked band, 26 px high with the same side padding as the header, and its own
        ' AutoSizeMode None so the height is honoured; its first text is a prompt to choose a
        ' workplace.
        Me.WorkingIdentityLabel.Name = "WorkingIdentityLabel"
        Me.WorkingIdentityLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.WorkingIdentityLabel.Height = 26
        Me.WorkingIdentityLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.WorkingIdentityLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.WorkingIdentityLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkingIdentityLabel.Appearance.Options.UseTextOptions = True
        Me.WorkingIdentityLabel.Text = "اختر مكان العمل"

        ' Each call passes the button, its control name, caption, tooltip, an image key resolved
        ' through resources, and the same trailing 106 as every other button, so a different value
        ' for one button would break the uniformity. The keys named in tooltips (Enter, F3, F5,
        ' F10, Esc) are only text here; nothing in this file binds those keys.
        Me.ConfigureCommand(Me.BtnWorklistOpen, "BtnWorklistOpen", "فتح المريض", "فتح المريض المحدد لبدء المقابلة (Enter)", "MedicalOpenSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnSearchSick, "BtnSearchSick", "ملف مريض", "البحث عن أي مريض وفتح ملفه للقراءة (F3)", "MedicalSearchSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnDepartmentWorkspace, "BtnDepartmentWorkspace", "خدمات القسم", "تنفيذ خدمات القسم المطلوبة للمرضى", "MedicalDepartmentSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnAdmissionOlder, "BtnAdmissionOlder", "الأقدم", "عرض ملفات الإيواء الأقدم", "MedicalOlderSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnChangeWorkplace, "BtnChangeWorkplace", "مكان العمل", "تغيير العيادة أو القسم الذي تعمل فيه", "MedicalWorkplaceSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnSettingsMenu, "BtnSettingsMenu", "الإعدادات", "ربط القسم بالنماذج الطبية ومرفقات الفاتورة", "MedicalSettingsSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnWorklistRefresh, "BtnWorklistRefresh", "تحديث", "تحديث قائمة المرضى (F5)", "MedicalRefreshSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnSchemaDetails, "BtnSchemaDetails", "التفاصيل", "تفاصيل جاهزية قاعدة البيانات", "MedicalDetailsSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ المقابلة", "حفظ المقابلة (F10)", "MedicalSaveSvg", resources, 106)
        Me.ConfigureCommand(Me.btn_sick_fatora, "btn_sick_fatora", "طلب خدمة", "طلب تحليل أو أشعة أو إجراء للمريض", "MedicalRequestSvg", resources, 106)
        Me.ConfigureCommand(Me.btn_prescription, "btn_prescription", "الوصفة", "أدوية وصفة الزيارة", "MedicalPrescriptionSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnCompleteEncounter, "BtnCompleteEncounter", "إنهاء المقابلة", "حفظ المقابلة وإنهاؤها والعودة إلى مرضاي", "MedicalCompleteSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnNewProgress, "BtnNewProgress", "متابعة جديدة", "متابعة طبية جديدة لمريض الإيواء", "MedicalFollowUpSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnPrintMenu, "BtnPrintMenu", "طباعة", "التقرير السريري والتاريخ المرضي وملخص الملف", "MedicalPrintSvg", resources, 106)
        Me.ConfigureCommand(Me.BtnReturnToPatients, "BtnReturnToPatients", "مرضاي", "العودة إلى قائمة مرضاي (Esc)", "MedicalPatientsSvg", resources, 106)
        ' These two TabStop assignments come after ConfigureCommand, so they win over any TabStop
        ' value that call may set for BtnSave and BtnWorklistOpen.
        Me.BtnSave.TabStop = True
        Me.BtnWorklistOpen.TabStop = True
        ' Eight rail buttons and BtnReturnToPatients start hidden, which leaves BtnWorklistOpen,
        ' BtnSearchSick, BtnDepartmentWorkspace, BtnChangeWorkplace, BtnSettingsMenu and
        ' BtnWorklistRefresh as the only six visible at first.
        Me.BtnSchemaDetails.Visible = False
        Me.BtnNewProgress.Visible = False
        Me.BtnAdmissionOlder.Visible = False
        Me.BtnSave.Visible = False
        Me.btn_sick_fatora.Visible = False
        Me.btn_prescription.Visible = False
        Me.BtnCompleteEncounter.Visible = False
        Me.BtnPrintMenu.Visible = False
        Me.BtnReturnToPatients.Visible = False
        ' The rail gets two separate arrays: fourteen buttons in the first, in the order listed,
        ' and BtnReturnToPatients alone in the second. Hidden buttons keep their entries in the
        ' first array, so showing one later needs no re-layout call from this method.
        Me.ConfigureRailTable(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.BtnWorklistOpen, Me.BtnSearchSick, Me.BtnDepartmentWorkspace, Me.BtnAdmissionOlder, Me.BtnChangeWorkplace, Me.BtnSettingsMenu, Me.BtnWorklistRefresh, Me.BtnSchemaDetails, Me.BtnSave, Me.btn_sick_fatora, Me.btn_prescription, Me.BtnCompleteEncounter, Me.BtnNewProgress, Me.BtnPrintMenu}, New System.Windows.Forms.Control() {Me.BtnReturnToPatients})

        ' Bottom-docked with NoWrap inside a fixed 32 px band, so guidance text longer than the
        ' form width is cut off rather than growing the band to a second line.
        Me.WorkflowGuidance.Name = "WorkflowGuidance"
        Me.WorkflowGuidance.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WorkflowGuidance.Height = 32
        Me.WorkflowGuidance.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.WorkflowGuidance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.WorkflowGuidance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkflowGuidance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.WorkflowGuidance.Appearance.Options.UseTextOptions = True
        Me.WorkflowGuidance.Text = "افتح المريض من القائمة لبدء المقابلة."
    End Sub

    ''' <summary>
    ''' Builds the patient list side: a fill panel that stacks the filter group on top, the status
    ''' label at the bottom and the tab control in between. The filter editors share a marker Tag,
    ''' and the search box is paired with a timer.
    ''' </summary>
    Private Sub InitializeWorklist(resources As System.ComponentModel.ComponentResourceManager)
        Me.WorklistPanel = New DevExpress.XtraEditors.PanelControl()
        Me.FilterGroup = New DevExpress.XtraEditors.GroupControl()
        Me.HomeFilterGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.WorkClinicLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DoctorLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WorkDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WorklistDate = New DevExpress.XtraEditors.DateEdit()
        Me.WorkPeriodLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WorklistPeriod = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WorkStatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WorkStatusFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WorkSearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WorklistSearch = New DevExpress.XtraEditors.TextEdit()
        Me.WorklistTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.TabDailyWorklist = New DevExpress.XtraTab.XtraTabPage()
        Me.TabOpenAdmissions = New DevExpress.XtraTab.XtraTabPage()
        Me.TabDepartmentInbox = New DevExpress.XtraTab.XtraTabPage()
        Me.DailyGrid = New DevExpress.XtraGrid.GridControl()
        Me.DailyView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.AdmissionGrid = New DevExpress.XtraGrid.GridControl()
        Me.AdmissionView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DepartmentInbox = New UcMedicalServiceInbox()
        Me.WorklistStatus = New DevExpress.XtraEditors.LabelControl()
        Me.colDailyViewPatient = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewClinic = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewDoctor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewVisit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewSaveTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewWorkStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewPatient = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewEnterNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewRoom = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewDoctor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewRoomNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewBedNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAdmissionViewLastFollowUp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDailyViewDone = New DevExpress.XtraGrid.Columns.GridColumn()
        ' Passing Me.components to the Timer constructor adds the timer to that container, so
        ' disposing the container also disposes the timer.
        Me.WorklistSearchTimer = New System.Windows.Forms.Timer(Me.components)

        ' Fill docking with no border; the 6 px side padding insets the tabs, filter group and
        ' status label from the panel edges.
        Me.WorklistPanel.Name = "WorklistPanel"
        Me.WorklistPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.WorklistPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorklistPanel.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)

        Me.ConfigureGroup(Me.FilterGroup, "FilterGroup", "التصفية")
        Me.FilterGroup.Dock = System.Windows.Forms.DockStyle.Top
        ' Fixed at 112 px, of which the two 34 px filter rows use 68. The third, percent-sized row
        ' takes whatever is left after the group caption and the grid padding.
        Me.FilterGroup.Height = 112

        Me.HomeFilterGrid.Name = "HomeFilterGrid"
        Me.HomeFilterGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HomeFilterGrid.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.HomeFilterGrid.ColumnCount = 6
        Me.HomeFilterGrid.RowCount = 3
        ' Any width equal to 90 becomes an Absolute column and every other value becomes a Percent
        ' column. The three label columns are therefore 90 px each, and the editor columns split
        ' the rest 40:40:20. For an inner width of 584 px, 584 − 270 = 314 px remains, giving
        ' about 125.6, 125.6 and 62.8 px. Setting a label width to, say, 100 would silently turn
        ' it into a percent column.
        For Each columnWidth As Single In {90.0F, 40.0F, 90.0F, 40.0F, 90.0F, 20.0F}
            Me.HomeFilterGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(If(columnWidth = 90.0F, System.Windows.Forms.SizeType.Absolute, System.Windows.Forms.SizeType.Percent), columnWidth))
        Next
        ' Two fixed 34 px rows hold the six label and editor pairs; the third row fills the
        ' remainder and receives no control.
        Me.HomeFilterGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0F))
        Me.HomeFilterGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0F))
        Me.HomeFilterGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))

        Me.ConfigureLabel(Me.WorkClinicLabel, "WorkClinicLabel", "العيادة :")
        ' EiadaName and DocName get the same "CLEAR" Tag as the other five filter editors, so all
        ' seven can be picked out by that one marker string.
        Me.ConfigurePicker(Me.EiadaName, "EiadaName", "اختر العيادة")
        Me.EiadaName.Tag = "CLEAR"
        Me.ConfigureLabel(Me.DoctorLabel, "DoctorLabel", "الطبيب :")
        Me.ConfigurePicker(Me.DocName, "DocName", "اختر الطبيب")
        Me.DocName.Tag = "CLEAR"
        Me.ConfigureLabel(Me.WorkDateLabel, "WorkDateLabel", "التاريخ :")
        Me.ConfigureEditor(Me.WorklistDate, "WorklistDate")
        ' The date filter starts empty. Its default buttons are removed and replaced by a single
        ' Clear button, so the only button the editor shows is the one that empties it.
        Me.WorklistDate.EditValue = Nothing
        Me.WorklistDate.Properties.Buttons.Clear()
        Me.WorklistDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        ' A Clear button is also added to the buttons of the calendar's time part.
        Me.WorklistDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        ' Display format, edit format and mask all use yyyy-MM-dd, so the typed, edited and shown
        ' text of the date never differ in layout.
        Me.WorklistDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.WorklistDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.WorklistDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.WorklistDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.WorklistDate.Properties.MaskSettings.Set("mask", "yyyy-MM-dd")
        Me.WorklistDate.Tag = "CLEAR"
        Me.ConfigureLabel(Me.WorkPeriodLabel, "WorkPeriodLabel", "الفترة :")
        Me.ConfigureEditor(Me.WorklistPeriod, "WorklistPeriod")
        Me.WorklistPeriod.Properties.Buttons.Clear()
        Me.WorklistPeriod.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        ' The leading empty item lets the user pick "no period" from the list. DisableTextEditor
        ' allows selection only from these five items, never free typing, and NullValuePrompt
        ' supplies the text shown while no period is chosen.
        Me.WorklistPeriod.Properties.Items.AddRange(New Object() {"", "صباحية", "مسائية", "ليلية", "مناوبة"})
        Me.WorklistPeriod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.WorklistPeriod.Properties.NullValuePrompt = "كل الفترات"
        Me.WorklistPeriod.Tag = "CLEAR"
        Me.ConfigureLabel(Me.WorkStatusLabel, "WorkStatusLabel", "الحالة :")
        Me.ConfigureEditor(Me.WorkStatusFilter, "WorkStatusFilter")
        Me.WorkStatusFilter.Properties.Buttons.Clear()
        Me.WorkStatusFilter.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        ' The first item is the catch-all choice; unlike WorklistPeriod, there is no empty item
        ' and no NullValuePrompt, and typing is likewise disabled.
        Me.WorkStatusFilter.Properties.Items.AddRange(New Object() {"الكل", "بانتظار الكشف", "قيد العمل", "المنجزة"})
        Me.WorkStatusFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.WorkStatusFilter.Tag = "CLEAR"
        Me.ConfigureLabel(Me.WorkSearchLabel, "WorkSearchLabel", "بحث :")
        Me.ConfigureEditor(Me.WorklistSearch, "WorklistSearch")
        ' With EnterMoveNextControl False, pressing Enter in the search box keeps the focus there
        ' instead of moving it to the next editor.
        Me.WorklistSearch.EnterMoveNextControl = False
        Me.WorklistSearch.Properties.NullValuePrompt = "اسم المريض أو رقم الملف أو الزيارة"
        ' NullValuePromptShowForEmptyValue makes the hint appear for an empty string as well as
        ' for Nothing, so clearing the text brings the prompt back.
        Me.WorklistSearch.Properties.NullValuePromptShowForEmptyValue = True
        Me.WorklistSearch.Tag = "CLEAR"
        ' A 300 ms interval sets the delay the timer waits before each tick once started.
        Me.WorklistSearchTimer.Interval = 300
        ' Controls.Add(control, column, row) places pairs in reading order. Row 0 holds clinic,
        ' doctor and date, and row 1 holds search, status and period. Each label sits in a 90 px
        ' column, and each editor sits in the percent column after it, so the date and period
        ' editors get the narrow 20% column.
        Me.HomeFilterGrid.Controls.Add(Me.WorkClinicLabel, 0, 0)
        Me.HomeFilterGrid.Controls.Add(Me.EiadaName, 1, 0)
        Me.HomeFilterGrid.Controls.Add(Me.DoctorLabel, 2, 0)
        Me.HomeFilterGrid.Controls.Add(Me.DocName, 3, 0)
        Me.HomeFilterGrid.Controls.Add(Me.WorkDateLabel, 4, 0)
        Me.HomeFilterGrid.Controls.Add(Me.WorklistDate, 5, 0)
        Me.HomeFilterGrid.Controls.Add(Me.WorkSearchLabel, 0, 1)
        Me.HomeFilterGrid.Controls.Add(Me.WorklistSearch, 1, 1)
        Me.HomeFilterGrid.Controls.Add(Me.WorkStatusLabel, 2, 1)
        Me.HomeFilterGrid.Controls.Add(Me.WorkStatusFilter, 3, 1)
        Me.HomeFilterGrid.Controls.Add(Me.WorkPeriodLabel, 4, 1)
        Me.HomeFilterGrid.Controls.Add(Me.WorklistPeriod, 5, 1)
        Me.FilterGroup.Controls.Add(Me.HomeFilterGrid)
        ' The tab control fills whatever space the panel's top and bottom docked controls leave.
        Me.WorklistTabs.Name = "WorklistTabs"
        Me.WorklistTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorklistTabs.Margin = New System.Windows.Forms.Padding(0)
        Me.ConfigurePage(Me.TabDailyWorklist, "TabDailyWorklist", "مرضاي اليوم", "MedicalQueueSvg", resources)
        Me.ConfigurePage(Me.TabOpenAdmissions, "TabOpenAdmissions", "مرضى الإيواء", "MedicalBedSvg", resources)
        Me.ConfigurePage(Me.TabDepartmentInbox, "TabDepartmentInbox", "وارد القسم", "MedicalDepartmentSvg", resources)
        ' The department inbox page is created and added but not shown, so only the daily and
        ' admission pages appear at first.
        Me.TabDepartmentInbox.PageVisible = False
        Me.WorklistTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabDailyWorklist, Me.TabOpenAdmissions, Me.TabDepartmentInbox})
        ' The daily list is selected at start regardless of page visibility changes made
        ' elsewhere.
        Me.WorklistTabs.SelectedTabPage = Me.TabDailyWorklist
        ' Both grids go through ConfigureWorklistGrid, so settings it applies are shared. Column
        ' setup is done per view afterwards, and the numbers passed run 0 upward in the order the
        ' columns are added.
        Me.ConfigureWorklistGrid(Me.DailyGrid, Me.DailyView, "DailyGrid", "DailyView")
        Me.ConfigureColumn(Me.colDailyViewPatient, "colDailyViewPatient", "SickName", "اسم المريض", 0, 220)
        Me.ConfigureColumn(Me.colDailyViewSickNo, "colDailyViewSickNo", "SickNo", "رقم الملف", 1, 90)
        Me.ConfigureColumn(Me.colDailyViewClinic, "colDailyViewClinic", "Clinic", "العيادة", 2, 130)
        Me.ConfigureColumn(Me.colDailyViewDoctor, "colDailyViewDoctor", "Doctor", "الطبيب", 3, 150)
        Me.ConfigureColumn(Me.colDailyViewVisit, "colDailyViewVisit", "VisitType", "الزيارة", 4, 120)
        Me.ConfigureColumn(Me.colDailyViewSaveDate, "colDailyViewSaveDate", "SaveDate", "التاريخ", 5, 100)
        Me.ConfigureColumn(Me.colDailyViewSaveTime, "colDailyViewSaveTime", "SaveTime", "الوقت", 6, 90)
        Me.ConfigureColumn(Me.colDailyViewWorkStatus, "colDailyViewWorkStatus", "WorkStatus", "حالة المقابلة", 7, 120)
        ' SaveDate shows date only. The time of day appears in the separate SaveTime column.
        Me.colDailyViewSaveDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDailyViewSaveDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        ' The VisitDon column is added to the view but hidden and left out of the customization
        ' form, so users cannot show it. Its value per row stays available through the column
        ' while it is off-screen.
        Me.colDailyViewDone.Name = "colDailyViewDone"
        Me.colDailyViewDone.FieldName = "VisitDon"
        Me.colDailyViewDone.Caption = "حالة الزيارة"
        Me.colDailyViewDone.Visible = False
        Me.colDailyViewDone.OptionsColumn.ShowInCustomizationForm = False
        ' The hidden column is added last, after the eight configured columns, so it takes no
        ' place among the visible indexes 0 to 7.
        Me.DailyView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDailyViewPatient, Me.colDailyViewSickNo, Me.colDailyViewClinic, Me.colDailyViewDoctor, Me.colDailyViewVisit, Me.colDailyViewSaveDate, Me.colDailyViewSaveTime, Me.colDailyViewWorkStatus, Me.colDailyViewDone})
        Me.TabDailyWorklist.Controls.Add(Me.DailyGrid)
        Me.ConfigureWorklistGrid(Me.AdmissionGrid, Me.AdmissionView, "AdmissionGrid", "AdmissionView")
        Me.ConfigureColumn(Me.colAdmissionViewPatient, "colAdmissionViewPatient", "Patient", "اسم المريض", 0, 220)
        Me.ConfigureColumn(Me.colAdmissionViewSickNo, "colAdmissionViewSickNo", "SickNo", "رقم الملف", 1, 90)
        Me.ConfigureColumn(Me.colAdmissionViewEnterNo, "colAdmissionViewEnterNo", "EnterNo", "رقم الإيواء", 2, 90)
        ' The admission grid reuses the field names SickNo, Clinic and Doctor from the daily grid,
        ' so a data source for either list needs those three fields under the same names.
        Me.ConfigureColumn(Me.colAdmissionViewRoom, "colAdmissionViewRoom", "Clinic", "العيادة", 3, 130)
        Me.ConfigureColumn(Me.colAdmissionViewDoctor, "colAdmissionViewDoctor", "Doctor", "الطبيب", 4, 150)
        Me.ConfigureColumn(Me.colAdmissionViewDate, "colAdmissionViewDate", "Date", "الدخول", 5, 100)
        Me.ConfigureColumn(Me.colAdmissionViewTime, "colAdmissionViewTime", "Time", "الوقت", 6, 90)
        Me.ConfigureColumn(Me.colAdmissionViewRoomNo, "colAdmissionViewRoomNo", "RoomNo", "الغرفة", 7, 90)
        Me.ConfigureColumn(Me.colAdmissionViewBedNo, "colAdmissionViewBedNo", "BedNo", "السرير", 8, 90)
        Me.ConfigureColumn(Me.colAdmissionViewLastFollowUp, "colAdmissionViewLastFollowUp", "LastFollowUp", "آخر متابعة", 9, 140)
        ' The admission Date shows date only, while LastFollowUp, formatted below, shows both date
        ' and time down to the minute.
        Me.colAdmissionViewDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colAdmissionViewDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colAdmissionViewLastFollowUp.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colAdmissionViewLastFollowUp.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.AdmissionView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAdmissionViewPatient, Me.colAdmissionViewSickNo, Me.colAdmissionViewEnterNo, Me.colAdmissionViewRoom, Me.colAdmissionViewDoctor, Me.colAdmissionViewDate, Me.colAdmissionViewTime, Me.colAdmissionViewRoomNo, Me.colAdmissionViewBedNo, Me.colAdmissionViewLastFollowUp})
        Me.TabOpenAdmissions.Controls.Add(Me.AdmissionGrid)
        ' The inbox control fills its tab page; no data or options are given to it in this method.
        Me.DepartmentInbox.Name = "DepartmentInbox"
        Me.DepartmentInbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabDepartmentInbox.Controls.Add(Me.DepartmentInbox)
        ' A bottom strip, 26 px high, with no initial text, unlike the frame labels.
        Me.WorklistStatus.Name = "WorklistStatus"
        Me.WorklistStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WorklistStatus.Height = 26
        Me.WorklistStatus.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.WorklistStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.WorklistStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorklistStatus.Appearance.Options.UseTextOptions = True
        ' WinForms docks controls from the end of the Controls collection backwards. The
        ' FilterGroup, added last, takes the top first; WorklistStatus, added second, then takes
        ' the bottom; WorklistTabs, added first, fills the rest. Swapping these Add calls would
        ' let the tabs fill the whole panel under or over the other two.
        Me.WorklistPanel.Controls.Add(Me.WorklistTabs)
        Me.WorklistPanel.Controls.Add(Me.WorklistStatus)
        Me.WorklistPanel.Controls.Add(Me.FilterGroup)
    End Sub

End Class
