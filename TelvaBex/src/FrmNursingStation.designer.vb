<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmNursingStation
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNursingStation))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.FilterBar = New System.Windows.Forms.FlowLayoutPanel()
        Me.SearchText = New DevExpress.XtraEditors.ButtonEdit()
        Me.ModeDue = New DevExpress.XtraEditors.CheckButton()
        Me.ModeOverdue = New DevExpress.XtraEditors.CheckButton()
        Me.ModeToday = New DevExpress.XtraEditors.CheckButton()
        Me.ModeAll = New DevExpress.XtraEditors.CheckButton()
        Me.SoundToggle = New DevExpress.XtraEditors.CheckEdit()
        Me.SummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DepartmentsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.DepartmentsGrid = New DevExpress.XtraGrid.GridControl()
        Me.DepartmentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.D_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.D_Patients = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.D_Due = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.D_Overdue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.WorkArea = New System.Windows.Forms.Panel()
        Me.PatientsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PatientsGrid = New DevExpress.XtraGrid.GridControl()
        Me.PatientsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.P_Bed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.P_Room = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.P_Sick = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.P_Barcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.P_Doctor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.P_Days = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.P_Due = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.P_Overdue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DosesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.DosesGrid = New DevExpress.XtraGrid.GridControl()
        Me.DosesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.S_At = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Sick = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Bed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Medication = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Dose = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Route = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Start = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_GivenBy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_GivenAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.S_Reason = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NotesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.NotesGrid = New DevExpress.XtraGrid.GridControl()
        Me.NotesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.N_At = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Nurse = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_BP = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Pulse = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Temp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Resp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_O2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Text = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnGiven = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSkip = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnHold = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnResume = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnUndo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddNote = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewPrescription = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintChart = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SearchDelay = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SoundToggle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepartmentsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DepartmentsGroup.SuspendLayout()
        CType(Me.DepartmentsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepartmentsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PatientsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PatientsGroup.SuspendLayout()
        CType(Me.PatientsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PatientsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DosesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DosesGroup.SuspendLayout()
        CType(Me.DosesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DosesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NotesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NotesGroup.SuspendLayout()
        CType(Me.NotesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NotesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.WorkArea.SuspendLayout()
        Me.FilterBar.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "محطة التمريض"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر القسم ثم المريض؛ الجرعات تأتي من جدول العلاج الذي يتكوّن عند حفظ الطبيب للو" & 
    "صفة. حدّد الجرعة واضغط «تم الإعطاء»."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'FilterBar
        '
        Me.FilterBar.Name = "FilterBar"
        Me.FilterBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterBar.Height = 42
        Me.FilterBar.Padding = New System.Windows.Forms.Padding(2, 4, 2, 2)
        Me.FilterBar.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FilterBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FilterBar.WrapContents = False
        '
        'SearchText
        '
        Me.SearchText.Name = "SearchText"
        Me.SearchText.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchText.Size = New System.Drawing.Size(260, 30)
        Me.SearchText.Margin = New System.Windows.Forms.Padding(4, 2, 8, 2)
        Me.SearchText.Properties.AutoHeight = False
        Me.SearchText.Properties.NullValuePrompt = "بحث بالمريض أو رقم الملف أو السرير"
        Me.SearchText.Properties.Buttons.Clear()
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search))
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        '
        'ModeDue
        '
        ConfigureMode(Me.ModeDue, "ModeDue", "المستحق الآن", "الجرعات المستحقة خلال الساعة القادمة ولم تتأخر بعد", 115)
        '
        'ModeOverdue
        '
        ConfigureMode(Me.ModeOverdue, "ModeOverdue", "المتأخر", "جرعات تجاوزت موعدها بأكثر من مهلة التأخر في إعدادات المستشفى", 90)
        '
        'ModeToday
        '
        ConfigureMode(Me.ModeToday, "ModeToday", "اليوم", "كل جرعات اليوم بحالاتها", 80)
        '
        'ModeAll
        '
        ConfigureMode(Me.ModeAll, "ModeAll", "الكل", "كل جرعات المرضى المقيمين بحالاتها", 70)
        '
        'SoundToggle
        '
        Me.SoundToggle.Name = "SoundToggle"
        Me.SoundToggle.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SoundToggle.Size = New System.Drawing.Size(110, 30)
        Me.SoundToggle.Margin = New System.Windows.Forms.Padding(12, 6, 4, 2)
        Me.SoundToggle.Properties.Caption = "تنبيه صوتي"
        Me.SoundToggle.ToolTip = "جرس مرة واحدة عند استحقاق جرعة جديدة أو تأخرها في القسم المحدد"
        '
        'SummaryLabel
        '
        Me.SummaryLabel.Name = "SummaryLabel"
        Me.SummaryLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SummaryLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.SummaryLabel.Size = New System.Drawing.Size(300, 30)
        Me.SummaryLabel.Margin = New System.Windows.Forms.Padding(12, 2, 4, 2)
        Me.SummaryLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.SummaryLabel.Appearance.Options.UseFont = True
        Me.SummaryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SummaryLabel.Appearance.Options.UseTextOptions = True
        '
        'FilterBar
        '
        Me.FilterBar.Controls.AddRange(New System.Windows.Forms.Control() {Me.SearchText, Me.ModeDue, Me.ModeOverdue, Me.ModeToday, Me.ModeAll, Me.SoundToggle, Me.SummaryLabel})
        '
        'DepartmentsGroup
        '
        ConfigureGroup(Me.DepartmentsGroup, "DepartmentsGroup", "الأقسام")
        Me.DepartmentsGroup.Dock = System.Windows.Forms.DockStyle.Right
        Me.DepartmentsGroup.Width = 250
        '
        'DepartmentsGrid
        '
        ConfigureGrid(Me.DepartmentsGrid, Me.DepartmentsView, "DepartmentsGrid", "DepartmentsView")
        '
        'DepartmentsView
        '
        ConfigureColumn(Me.D_Name, "D_Name", "EiadaName", "القسم", 0, 120)
        ConfigureColumn(Me.D_Patients, "D_Patients", "Patients", "المرضى", 1, 50)
        ConfigureColumn(Me.D_Due, "D_Due", "DueNow", "مستحق", 2, 50)
        ConfigureColumn(Me.D_Overdue, "D_Overdue", "Overdue", "متأخر", 3, 50)
        Me.DepartmentsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.D_Name, Me.D_Patients, Me.D_Due, Me.D_Overdue})
        '
        'DepartmentsGroup
        '
        Me.DepartmentsGroup.Controls.Add(Me.DepartmentsGrid)
        '
        'WorkArea
        '
        Me.WorkArea.Name = "WorkArea"
        Me.WorkArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorkArea.Padding = New System.Windows.Forms.Padding(0, 0, 6, 0)
        '
        'PatientsGroup
        '
        ConfigureGroup(Me.PatientsGroup, "PatientsGroup", "مرضى القسم")
        Me.PatientsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.PatientsGroup.Height = 230
        '
        'PatientsGrid
        '
        ConfigureGrid(Me.PatientsGrid, Me.PatientsView, "PatientsGrid", "PatientsView")
        '
        'PatientsView
        '
        ConfigureColumn(Me.P_Bed, "P_Bed", "BedNo", "السرير", 0, 80)
        ConfigureColumn(Me.P_Room, "P_Room", "RoomName", "الغرفة", 1, 110)
        ConfigureColumn(Me.P_Sick, "P_Sick", "SickName", "المريض", 2, 220)
        ConfigureColumn(Me.P_Barcode, "P_Barcode", "SickBarcode", "رقم الملف", 3, 90)
        ConfigureColumn(Me.P_Doctor, "P_Doctor", "DocName", "الطبيب", 4, 160)
        ConfigureColumn(Me.P_Days, "P_Days", "StayDays", "أيام الإقامة", 5, 80)
        ConfigureColumn(Me.P_Due, "P_Due", "DueNow", "مستحق", 6, 70)
        ConfigureColumn(Me.P_Overdue, "P_Overdue", "Overdue", "متأخر", 7, 70)
        Me.PatientsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.P_Bed, Me.P_Room, Me.P_Sick, Me.P_Barcode, Me.P_Doctor, Me.P_Days, Me.P_Due, Me.P_Overdue})
        '
        'PatientsGroup
        '
        Me.PatientsGroup.Controls.Add(Me.PatientsGrid)
        '
        'DosesGroup
        '
        ConfigureGroup(Me.DosesGroup, "DosesGroup", "الجرعات")
        Me.DosesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'DosesGrid
        '
        ConfigureGrid(Me.DosesGrid, Me.DosesView, "DosesGrid", "DosesView")
        Me.DosesView.OptionsSelection.MultiSelect = True
        Me.DosesView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
        '
        'DosesView
        '
        ConfigureColumn(Me.S_At, "S_At", "ScheduledAt", "الموعد", 0, 95)
        Me.S_At.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.S_At.DisplayFormat.FormatString = "dd/MM  HH:mm"
        ConfigureColumn(Me.S_Sick, "S_Sick", "SickName", "المريض", 1, 190)
        ConfigureColumn(Me.S_Bed, "S_Bed", "BedNo", "السرير", 2, 75)
        ConfigureColumn(Me.S_Medication, "S_Medication", "MedicationName", "الدواء", 3, 220)
        ConfigureColumn(Me.S_Dose, "S_Dose", "Dose", "الجرعة", 4, 90)
        ConfigureColumn(Me.S_Route, "S_Route", "Route", "الطريق", 5, 80)
        ConfigureColumn(Me.S_Status, "S_Status", "StatusText", "الحالة", 6, 80)
        ConfigureColumn(Me.S_Start, "S_Start", "StartAt", "تاريخ بداية الدواء", 7, 110)
        Me.S_Start.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.S_Start.DisplayFormat.FormatString = "dd/MM  HH:mm"
        ConfigureColumn(Me.S_GivenBy, "S_GivenBy", "GivenBy", "بواسطة", 8, 100)
        ConfigureColumn(Me.S_GivenAt, "S_GivenAt", "GivenAt", "وقت التنفيذ", 9, 90)
        Me.S_GivenAt.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.S_GivenAt.DisplayFormat.FormatString = "dd/MM  HH:mm"
        ConfigureColumn(Me.S_Reason, "S_Reason", "SkipReason", "السبب", 10, 140)
        Me.DosesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.S_At, Me.S_Sick, Me.S_Bed, Me.S_Medication, Me.S_Dose, Me.S_Route, Me.S_Status, Me.S_Start, Me.S_GivenBy, Me.S_GivenAt, Me.S_Reason})
        '
        'DosesGroup
        '
        Me.DosesGroup.Controls.Add(Me.DosesGrid)
        '
        'NotesGroup
        '
        ConfigureGroup(Me.NotesGroup, "NotesGroup", "ملاحظات التمريض")
        Me.NotesGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.NotesGroup.Height = 150
        '
        'NotesGrid
        '
        ConfigureGrid(Me.NotesGrid, Me.NotesView, "NotesGrid", "NotesView")
        '
        'NotesView
        '
        ConfigureColumn(Me.N_At, "N_At", "NoteAt", "الوقت", 0, 95)
        Me.N_At.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.N_At.DisplayFormat.FormatString = "dd/MM  HH:mm"
        ConfigureColumn(Me.N_Nurse, "N_Nurse", "NurseName", "بواسطة", 1, 100)
        ConfigureColumn(Me.N_BP, "N_BP", "BloodPressure", "ضغط الدم", 2, 90)
        ConfigureColumn(Me.N_Pulse, "N_Pulse", "Pulse", "النبض", 3, 70)
        ConfigureColumn(Me.N_Temp, "N_Temp", "Temperature", "الحرارة", 4, 70)
        ConfigureColumn(Me.N_Resp, "N_Resp", "Respiration", "التنفس", 5, 70)
        ConfigureColumn(Me.N_O2, "N_O2", "Oxygen", "الأكسجين", 6, 70)
        ConfigureColumn(Me.N_Text, "N_Text", "NoteText", "الملاحظة", 7, 260)
        Me.NotesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.N_At, Me.N_Nurse, Me.N_BP, Me.N_Pulse, Me.N_Temp, Me.N_Resp, Me.N_O2, Me.N_Text})
        '
        'NotesGroup
        '
        Me.NotesGroup.Controls.Add(Me.NotesGrid)
        '
        'WorkArea
        '
        Me.WorkArea.Controls.Add(Me.DosesGroup)
        Me.WorkArea.Controls.Add(Me.NotesGroup)
        Me.WorkArea.Controls.Add(Me.PatientsGroup)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.WorkArea)
        Me.Body.Controls.Add(Me.DepartmentsGroup)
        Me.Body.Controls.Add(Me.FilterBar)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 58
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnGiven
        '
        ConfigureCommand(Me.BtnGiven, "BtnGiven", "تم الإعطاء", "تسجيل إعطاء الجرعات المحددة الآن باسمك (F10)", "GivenSvg", resources, 150)
        '
        'BtnSkip
        '
        ConfigureCommand(Me.BtnSkip, "BtnSkip", "تخطي", "لم تُعطَ الجرعة؛ يُطلب السبب (رفض المريض، صيام...)", "SkipSvg", resources, 120)
        '
        'BtnHold
        '
        ConfigureCommand(Me.BtnHold, "BtnHold", "إيقاف مؤقت", "إيقاف الجرعة بتوجيه الطبيب؛ يُطلب السبب", "HoldSvg", resources, 150)
        '
        'BtnResume
        '
        ConfigureCommand(Me.BtnResume, "BtnResume", "استئناف", "استئناف جرعة موقوفة مؤقتًا لتعود مستحقة", "ResumeSvg", resources, 130)
        '
        'BtnCancel
        '
        ConfigureCommand(Me.BtnCancel, "BtnCancel", "إلغاء", "إلغاء جرعة مستحقة أو موقوفة؛ يُطلب السبب ويمكن التراجع عنه", "CancelSvg", resources, 120)
        '
        'BtnUndo
        '
        ConfigureCommand(Me.BtnUndo, "BtnUndo", "تراجع", "التراجع عن إعطاء أو تخطي أو إلغاء سُجّل بالخطأ؛ تعود الجرعة مستحقة ويبقى الأصل في السجل", "UndoSvg", resources, 120)
        '
        'BtnAddNote
        '
        ConfigureCommand(Me.BtnAddNote, "BtnAddNote", "ملاحظة تمريض", "إضافة ملاحظة مؤرّخة باسمك للمريض المحدد: نص حر وقياسات اختيارية (ضغط، نبض، حرارة، تن" & 
                "فس، أكسجين)", "NoteSvg", resources, 140)
        '
        'BtnNewPrescription
        '
        ConfigureCommand(Me.BtnNewPrescription, "BtnNewPrescription", "وصفة جديدة", "فتح وصفة المتابعة المفتوحة لهذا المريض؛ تُحفظ باسمك وبوقتها وتدخل جدول ا" & 
                "لعلاج", "PrescriptionSvg", resources, 130)
        '
        'BtnPrintChart
        '
        ConfigureCommand(Me.BtnPrintChart, "BtnPrintChart", "طباعة جدول العلاج", "معاينة وطباعة جدول العلاج للمريض أو القسم (F12)", "PrintSvg", resources, 190)
        '
        'BtnRefresh
        '
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث الأقسام والمرضى والجرعات (F5)؛ يتحدث تلقائيًا كل دقيقة", "RefreshSvg", resources, 120)
        '
        'Commands
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnGiven, Me.BtnSkip, Me.BtnHold, Me.BtnResume, Me.BtnCancel, Me.BtnUndo, Me.BtnAddNote, Me.BtnNewPrescription, Me.BtnPrintChart, Me.BtnRefresh})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 30
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 60000
        '
        'SearchDelay
        '
        Me.SearchDelay.Interval = 350
        '
        'FrmNursingStation
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 720)
        Me.MinimumSize = New System.Drawing.Size(1100, 640)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmNursingStation"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "المستشفى | محطة التمريض"
        CType(Me.DosesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DosesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DosesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DosesGroup.ResumeLayout(False)
        CType(Me.NotesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NotesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NotesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NotesGroup.ResumeLayout(False)
        CType(Me.PatientsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PatientsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PatientsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PatientsGroup.ResumeLayout(False)
        CType(Me.DepartmentsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepartmentsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepartmentsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DepartmentsGroup.ResumeLayout(False)
        CType(Me.SoundToggle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterBar.ResumeLayout(False)
        Me.WorkArea.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents FilterBar As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SearchText As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents ModeDue As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ModeOverdue As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ModeToday As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ModeAll As DevExpress.XtraEditors.CheckButton
    Friend WithEvents SoundToggle As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SummaryLabel As DevExpress.XtraEditors.LabelControl

    Friend WithEvents DepartmentsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DepartmentsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents DepartmentsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents D_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents D_Patients As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents D_Due As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents D_Overdue As DevExpress.XtraGrid.Columns.GridColumn

    Friend WithEvents WorkArea As System.Windows.Forms.Panel
    Friend WithEvents PatientsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PatientsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PatientsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents P_Bed As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents P_Room As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents P_Sick As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents P_Barcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents P_Doctor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents P_Days As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents P_Due As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents P_Overdue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DosesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DosesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents DosesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents S_At As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Sick As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Bed As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Medication As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Dose As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Route As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Status As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Start As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_GivenBy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_GivenAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents S_Reason As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NotesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents NotesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents NotesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents N_At As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Nurse As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_BP As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Pulse As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Temp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Resp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_O2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Text As DevExpress.XtraGrid.Columns.GridColumn

    'Command bar
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnGiven As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSkip As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHold As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintChart As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnResume As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnUndo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddNote As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewPrescription As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents SearchDelay As System.Windows.Forms.Timer
End Class
