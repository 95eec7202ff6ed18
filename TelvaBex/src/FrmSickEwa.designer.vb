Partial Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim stringManager As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSickEwa))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.PatientCell = New System.Windows.Forms.TableLayoutPanel()
        Me.SickNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickName = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSearchSick = New DevExpress.XtraEditors.SimpleButton()
        Me.SickNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaTypeNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EiadaNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DocNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BedNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.bed_no = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AlqesmLabel = New DevExpress.XtraEditors.LabelControl()
        Me.alqesm_name = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EnterDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.enter_date = New DevExpress.XtraEditors.DateEdit()
        Me.EnterTimeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.txt_enter_time = New DevExpress.XtraEditors.TimeEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.note = New DevExpress.XtraEditors.MemoEdit()
        Me.AdmissionStrip = New DevExpress.XtraEditors.LabelControl()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.EnterNo = New DevExpress.XtraEditors.TextEdit()
        Me.exit_date = New DevExpress.XtraEditors.DateEdit()
        Me.txt_exit_time = New DevExpress.XtraEditors.TimeEdit()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.DocNo = New DevExpress.XtraEditors.TextEdit()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.room_no = New DevExpress.XtraEditors.TextEdit()
        Me.file_exit = New System.Windows.Forms.Label()
        Me.exit_time = New DevExpress.XtraEditors.LabelControl()
        Me.ComNo = New DevExpress.XtraEditors.LabelControl()
        Me.del = New System.Windows.Forms.Label()
        Me.sick_barcode = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New System.Windows.Forms.Label()
        Me.EditTime = New System.Windows.Forms.Label()
        Me.EditDate = New System.Windows.Forms.Label()
        Me.SaveTime = New System.Windows.Forms.Label()
        Me.EditUser = New System.Windows.Forms.Label()
        Me.SaveUser = New System.Windows.Forms.Label()
        Me.TreeID = New DevExpress.XtraEditors.LabelControl()
        Me.enter_time = New DevExpress.XtraEditors.LabelControl()
        Me.RegisterTitle = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colEnterNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRoom = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_enter_date = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStayDays = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_exit_date = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvoice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_note = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_file_exit = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_bad_fatora = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_sick_fatora = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_esal_qabd = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_alamalyat = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_file_enter = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.FileTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.TabRegister = New DevExpress.XtraTab.XtraTabPage()
        Me.TabNursing = New DevExpress.XtraTab.XtraTabPage()
        Me.NursingBar = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNursingNote = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintFile = New DevExpress.XtraEditors.SimpleButton()
        Me.NursingHint = New DevExpress.XtraEditors.LabelControl()
        Me.NursingGrid = New DevExpress.XtraGrid.GridControl()
        Me.NursingView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.N_At = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Nurse = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_BP = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Pulse = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Temp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Resp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_O2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.N_Text = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.FileTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FileTabs.SuspendLayout()
        Me.TabRegister.SuspendLayout()
        Me.TabNursing.SuspendLayout()
        Me.NursingBar.SuspendLayout()
        CType(Me.NursingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NursingView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        Me.PatientCell.SuspendLayout()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bed_no.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alqesm_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.enter_date.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.enter_date.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_enter_time.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.note.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HiddenFields.SuspendLayout()
        CType(Me.EnterNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.exit_date.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.exit_date.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_exit_time.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.room_no.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "ملف الدخول"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "ابحث عن المريض أو اختره، ثم القسم والطبيب والغرفة والسرير، ثم «تخزين». الخروج من «إثبات الخروج» والفواتير والإيصال والعمليات من الأزرار أسفل."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات الدخول")

        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 214
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 6
        Me.Editors.RowCount = 6
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        For row As Integer = 0 To 4
            Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Next
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SickNameLabel
        '
        ConfigureLabel(Me.SickNameLabel, "SickNameLabel", "المريض :")

        '
        'PatientCell
        '
        Me.PatientCell.Name = "PatientCell"
        Me.PatientCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PatientCell.Margin = New System.Windows.Forms.Padding(0)
        Me.PatientCell.ColumnCount = 2
        Me.PatientCell.RowCount = 1
        Me.PatientCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PatientCell.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.PatientCell.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SickName
        '
        ConfigureEditor(Me.SickName, "SickName")

        Me.SickName.Properties.ReadOnly = True
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.Properties.NullValuePrompt = "اختر المريض بزر البحث (F3)"
        Me.SickName.TabStop = False
        Me.SickName.Tag = "CLEAR"
        '
        'BtnSearchSick
        '
        Me.BtnSearchSick.Name = "BtnSearchSick"
        Me.BtnSearchSick.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnSearchSick.Margin = New System.Windows.Forms.Padding(2, 4, 3, 4)
        Me.BtnSearchSick.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchSick.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearchSick.ImageOptions.SvgImage = LoadSvg(stringManager, "SearchSvg")
        Me.BtnSearchSick.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnSearchSick.AccessibleName = "بحث عن المريض"
        Me.BtnSearchSick.ToolTip = "بحث عن المريض واختياره (F3)"
        Me.PatientCell.Controls.Add(Me.SickName, 0, 0)
        Me.PatientCell.Controls.Add(Me.BtnSearchSick, 1, 0)
        '
        'SickNoLabel
        '
        ConfigureLabel(Me.SickNoLabel, "SickNoLabel", "رقم الحالة :")

        '
        'SickNo
        '
        ConfigureEditor(Me.SickNo, "SickNo")

        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.TabStop = False
        Me.SickNo.Tag = "CLEAR"
        Me.SickNo.ToolTip = "نقرتان: البحث برقم ملف المريض"
        '
        'EiadaTypeNameLabel
        '
        ConfigureLabel(Me.EiadaTypeNameLabel, "EiadaTypeNameLabel", "نوع القسم :")

        '
        'EiadaTypeName
        '
        ConfigurePicker(Me.EiadaTypeName, "EiadaTypeName", "اختر نوع القسم")

        '
        'EiadaNameLabel
        '
        ConfigureLabel(Me.EiadaNameLabel, "EiadaNameLabel", "القسم :")

        '
        'EiadaName
        '
        ConfigurePicker(Me.EiadaName, "EiadaName", "اختر القسم")

        Me.EiadaName.Properties.MaxLength = 50
        '
        'DocNameLabel
        '
        ConfigureLabel(Me.DocNameLabel, "DocNameLabel", "الطبيب :")

        '
        'DocName
        '
        ConfigurePicker(Me.DocName, "DocName", "اختر الطبيب المعالج")

        Me.DocName.Properties.MaxLength = 50
        '
        'ItemNameLabel
        '
        ConfigureLabel(Me.ItemNameLabel, "ItemNameLabel", "الغرفة :")

        '
        'ItemName
        '
        ConfigurePicker(Me.ItemName, "ItemName", "اختر الغرفة")

        Me.ItemName.Properties.MaxLength = 50
        '
        'BedNoLabel
        '
        ConfigureLabel(Me.BedNoLabel, "BedNoLabel", "السرير :")

        '
        'bed_no
        '
        ConfigureEditor(Me.bed_no, "BedNo")

        Me.bed_no.Properties.Buttons.Clear()
        Me.bed_no.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.bed_no.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.bed_no.Properties.NullValuePrompt = "سرير شاغر"
        Me.bed_no.ToolTip = "الأسرّة الشاغرة في الغرفة المختارة فقط"
        Me.bed_no.Tag = ""
        '
        'AlqesmLabel
        '
        ConfigureLabel(Me.AlqesmLabel, "AlqesmLabel", "قسم الإيواء :")

        '
        'alqesm_name
        '
        ConfigureEditor(Me.alqesm_name, "AlqesmName")

        Me.alqesm_name.Properties.Buttons.Clear()
        Me.alqesm_name.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.alqesm_name.ToolTip = "يُملأ باسم القسم تلقائيًا، ويمكن تغييره"
        '
        'EnterDateLabel
        '
        ConfigureLabel(Me.EnterDateLabel, "EnterDateLabel", "تاريخ الدخول :")

        '
        'enter_date
        '
        ConfigureEditor(Me.enter_date, "EnterDate")

        Me.enter_date.EditValue = Nothing
        Me.enter_date.Properties.Buttons.Clear()
        Me.enter_date.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.enter_date.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'EnterTimeLabel
        '
        ConfigureLabel(Me.EnterTimeLabel, "EnterTimeLabel", "ساعة الدخول :")

        '
        'txt_enter_time
        '
        ConfigureTime(Me.txt_enter_time, "txt_enter_time")

        '
        'NoteLabel
        '
        ConfigureLabel(Me.NoteLabel, "NoteLabel", "التشخيص :")

        Me.NoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.NoteLabel.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        '
        'note
        '
        Me.note.Name = "Note"
        Me.note.Dock = System.Windows.Forms.DockStyle.Fill
        Me.note.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.note.Properties.Appearance.Options.UseTextOptions = True
        Me.note.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.note.Properties.NullValuePrompt = "التشخيص عند الدخول"
        Me.note.Tag = ""
        '
        'AdmissionStrip
        '
        Me.AdmissionStrip.Name = "AdmissionStrip"
        Me.AdmissionStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdmissionStrip.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AdmissionStrip.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.AdmissionStrip.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.AdmissionStrip.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.AdmissionStrip.Appearance.Options.UseFont = True
        Me.AdmissionStrip.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AdmissionStrip.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.AdmissionStrip.Appearance.Options.UseTextOptions = True
        Me.AdmissionStrip.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.AdmissionStrip.Text = "ملف جديد لم يُحفظ بعد"
        '
        'Editors - add labels, cells, controls
        '
        Me.Editors.Controls.Add(Me.SickNameLabel, 0, 0)
        Me.Editors.Controls.Add(Me.PatientCell, 1, 0)
        Me.Editors.SetColumnSpan(Me.PatientCell, 3)
        Me.Editors.Controls.Add(Me.SickNoLabel, 4, 0)
        Me.Editors.Controls.Add(Me.SickNo, 5, 0)
        Me.Editors.Controls.Add(Me.EiadaTypeNameLabel, 0, 1)
        Me.Editors.Controls.Add(Me.EiadaTypeName, 1, 1)
        Me.Editors.Controls.Add(Me.EiadaNameLabel, 2, 1)
        Me.Editors.Controls.Add(Me.EiadaName, 3, 1)
        Me.Editors.Controls.Add(Me.DocNameLabel, 4, 1)
        Me.Editors.Controls.Add(Me.DocName, 5, 1)
        Me.Editors.Controls.Add(Me.ItemNameLabel, 0, 2)
        Me.Editors.Controls.Add(Me.ItemName, 1, 2)
        Me.Editors.Controls.Add(Me.BedNoLabel, 2, 2)
        Me.Editors.Controls.Add(Me.bed_no, 3, 2)
        Me.Editors.Controls.Add(Me.AlqesmLabel, 4, 2)
        Me.Editors.Controls.Add(Me.alqesm_name, 5, 2)
        Me.Editors.Controls.Add(Me.EnterDateLabel, 0, 3)
        Me.Editors.Controls.Add(Me.enter_date, 1, 3)
        Me.Editors.Controls.Add(Me.EnterTimeLabel, 2, 3)
        Me.Editors.Controls.Add(Me.txt_enter_time, 3, 3)
        Me.Editors.Controls.Add(Me.NoteLabel, 4, 3)
        Me.Editors.Controls.Add(Me.note, 5, 3)
        Me.Editors.SetRowSpan(Me.note, 2)
        Me.Editors.Controls.Add(Me.AdmissionStrip, 0, 4)
        Me.Editors.SetColumnSpan(Me.AdmissionStrip, 4)
        Me.EditorsGroup.Controls.Add(Me.Editors)
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 30
        '
        'EnterNo
        '
        ConfigureHiddenEdit(Me.EnterNo, "EnterNo")

        '
        'EiadaTypeNo
        '
        ConfigureHiddenEdit(Me.EiadaTypeNo, "EiadaTypeNo")

        '
        'EiadaNo
        '
        ConfigureHiddenEdit(Me.EiadaNo, "EiadaNo")

        '
        'DocNo
        '
        ConfigureHiddenEdit(Me.DocNo, "DocNo")

        '
        'ItemID
        '
        ConfigureHiddenEdit(Me.ItemID, "ItemID")

        '
        'room_no
        '
        ConfigureHiddenEdit(Me.room_no, "RoomNo")

        '
        'exit_date
        '
        Me.exit_date.Name = "ExitDate"
        Me.exit_date.EditValue = Nothing
        Me.exit_date.Properties.ReadOnly = True
        Me.exit_date.TabStop = False
        Me.exit_date.Properties.Buttons.Clear()
        Me.exit_date.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.exit_date.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        '
        'txt_exit_time
        '
        ConfigureTime(Me.txt_exit_time, "txt_exit_time")

        Me.txt_exit_time.Properties.ReadOnly = True
        Me.txt_exit_time.TabStop = False
        '
        'file_exit
        '
        ConfigureHiddenLabel(Me.file_exit, "FileExit")

        '
        'exit_time
        '
        ConfigureHiddenLabel(Me.exit_time, "ExitTime")

        '
        'ComNo
        '
        ConfigureHiddenLabel(Me.ComNo, "ComNo")

        '
        'del
        '
        ConfigureHiddenLabel(Me.del, "Del")

        '
        'sick_barcode
        '
        ConfigureHiddenLabel(Me.sick_barcode, "SickBarcode")

        '
        'SaveDate
        '
        ConfigureHiddenLabel(Me.SaveDate, "SaveDate")

        '
        'EditTime
        '
        ConfigureHiddenLabel(Me.EditTime, "EditTime")

        '
        'EditDate
        '
        ConfigureHiddenLabel(Me.EditDate, "EditDate")

        '
        'SaveTime
        '
        ConfigureHiddenLabel(Me.SaveTime, "SaveTime")

        '
        'EditUser
        '
        ConfigureHiddenLabel(Me.EditUser, "EditUser")

        '
        'SaveUser
        '
        ConfigureHiddenLabel(Me.SaveUser, "SaveUser")

        '
        'TreeID
        '
        ConfigureHiddenLabel(Me.TreeID, "TreeID")

        '
        'enter_time
        '
        ConfigureHiddenLabel(Me.enter_time, "EnterTime")

        Me.HiddenFields.Controls.AddRange(New System.Windows.Forms.Control() {Me.EnterNo, Me.exit_date, Me.txt_exit_time, Me.EiadaTypeNo, Me.EiadaNo, Me.DocNo, Me.ItemID, Me.room_no, Me.file_exit, Me.exit_time, Me.ComNo, Me.del, Me.sick_barcode, Me.SaveDate, Me.EditTime, Me.EditDate, Me.SaveTime, Me.EditUser, Me.SaveUser, Me.TreeID, Me.enter_time})
        '
        'RegisterTitle
        '
        Me.RegisterTitle.Name = "RegisterTitle"
        Me.RegisterTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.RegisterTitle.Height = 28
        Me.RegisterTitle.Padding = New System.Windows.Forms.Padding(4, 6, 4, 0)
        Me.RegisterTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.RegisterTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.RegisterTitle.Appearance.Options.UseFont = True
        Me.RegisterTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RegisterTitle.Appearance.Options.UseTextOptions = True
        Me.RegisterTitle.Text = "ملفات الدخول المفتوحة الآن"
        '
        'GridControl1
        '
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.Add(Me.GridView1)
        Me.GridControl1.TabStop = False
        '
        'GridView1
        '
        Me.GridView1.Name = "GridView1"
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.RowHeight = 28
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.GridView1.OptionsFind.FindNullPrompt = "بحث بالمريض أو القسم أو الطبيب أو الغرفة أو السرير"
        Me.GridView1.OptionsFind.ShowClearButton = True
        Me.GridView1.OptionsFind.ShowFindButton = False
        For Each appearance As DevExpress.Utils.AppearanceObject In {Me.GridView1.Appearance.HeaderPanel, Me.GridView1.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        ConfigureColumn(Me.colEnterNo, "colEnterNo", "EnterNo", "رقم الدخول", 0, 75)
        ConfigureColumn(Me.colSickName, "colSickName", "SickName", "المريض", 1, 170)
        ConfigureColumn(Me.colEiadaName, "colEiadaName", "EiadaName", "القسم", 2, 115)
        ConfigureColumn(Me.colDocName, "colDocName", "DocName", "الطبيب", 3, 125)
        ConfigureColumn(Me.colRoom, "colRoom", "RoomName", "الغرفة", 4, 115)
        ConfigureColumn(Me.colBed, "colBed", "BedNo", "السرير", 5, 75)
        ConfigureColumn(Me.G_enter_date, "G_enter_date", "EnterDate", "الدخول", 6, 90)
        Me.G_enter_date.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.G_enter_date.DisplayFormat.FormatString = "yyyy-MM-dd"
        ConfigureColumn(Me.colStayDays, "colStayDays", "StayDays", "الأيام", 7, 55)
        ConfigureColumn(Me.colState, "colState", "StateText", "الحالة", 8, 60)
        ConfigureColumn(Me.G_exit_date, "G_exit_date", "ExitDate", "الخروج", 9, 90)
        Me.G_exit_date.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.G_exit_date.DisplayFormat.FormatString = "yyyy-MM-dd"
        ConfigureColumn(Me.colInvoice, "colInvoice", "InvoiceText", "فاتورة الإيواء", 10, 95)
        ConfigureColumn(Me.G_note, "G_note", "Note", "التشخيص", 11, 150)
        Me.colEiadaNo.Name = "colEiadaNo"
        Me.colEiadaNo.FieldName = "EiadaNo"
        Me.colEiadaNo.Caption = "رقم القسم"
        Me.colEiadaNo.Visible = False
        Me.colEiadaNo.OptionsColumn.ShowInCustomizationForm = False
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEnterNo, Me.colSickName, Me.colEiadaName, Me.colDocName, Me.colRoom, Me.colBed, Me.G_enter_date, Me.colStayDays, Me.colState, Me.G_exit_date, Me.colInvoice, Me.G_note, Me.colEiadaNo})
        ConfigureGrid(Me.NursingGrid, Me.NursingView, "NursingGrid", "NursingView")

        ConfigureColumn(Me.N_At, "N_At", "NoteAt", "الوقت", 0, 130)
        Me.N_At.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.N_At.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        ConfigureColumn(Me.N_Nurse, "N_Nurse", "NurseName", "الممرضة", 1, 120)
        ConfigureColumn(Me.N_BP, "N_BP", "BloodPressure", "الضغط", 2, 80)
        ConfigureColumn(Me.N_Pulse, "N_Pulse", "Pulse", "النبض", 3, 70)
        ConfigureColumn(Me.N_Temp, "N_Temp", "Temperature", "الحرارة", 4, 70)
        ConfigureColumn(Me.N_Resp, "N_Resp", "Respiration", "التنفس", 5, 70)
        ConfigureColumn(Me.N_O2, "N_O2", "Oxygen", "الأكسجين", 6, 75)
        ConfigureColumn(Me.N_Text, "N_Text", "NoteText", "الملاحظة", 7, 360)
        Me.N_Text.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.NursingMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.NursingMemo.Name = "NursingMemo"
        Me.NursingMemo.ReadOnly = True
        Me.NursingMemo.WordWrap = True
        Me.NursingGrid.RepositoryItems.Add(Me.NursingMemo)
        Me.N_Text.ColumnEdit = Me.NursingMemo
        Me.NursingView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.N_At, Me.N_Nurse, Me.N_BP, Me.N_Pulse, Me.N_Temp, Me.N_Resp, Me.N_O2, Me.N_Text})
        Me.NursingBar.Name = "NursingBar"
        Me.NursingBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.NursingBar.Height = 49
        Me.NursingBar.Padding = New System.Windows.Forms.Padding(4)
        Me.NursingBar.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.NursingBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NursingBar.WrapContents = False
        ConfigureCommand(Me.BtnNursingNote, "BtnNursingNote", "ملاحظة تمريض", "إضافة ملاحظة تمريض مؤرّخة بقياسات اختيارية لهذا الدخول؛ الملاحظة لا تُعدَّل", "NoteSvg", stringManager, 135)
        ConfigureCommand(Me.BtnPrintFile, "BtnPrintFile", "طباعة ملف الإيواء", "معاينة ملف الإيواء: بيانات الدخول والخروج (إن وُجد) وملاحظات التمريض", "PrintSvg", stringManager, 160)

        Me.NursingHint.Name = "NursingHint"
        Me.NursingHint.Margin = New System.Windows.Forms.Padding(8, 12, 8, 0)
        Me.NursingHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.NursingHint.Text = "ملاحظات التمريض لهذا الدخول للقراءة؛ الجديدة من «ملاحظة تمريض»."
        Me.NursingBar.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnNursingNote, Me.BtnPrintFile, Me.NursingHint})
        Me.TabNursing.Controls.Add(Me.NursingGrid)
        Me.TabNursing.Controls.Add(Me.NursingBar)
        '
        'FileTabs
        '
        Me.FileTabs.Name = "FileTabs"
        Me.FileTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileTabs.Margin = New System.Windows.Forms.Padding(0)
        Me.FileTabs.AppearancePage.Header.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.FileTabs.AppearancePage.Header.Options.UseFont = True
        Me.FileTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabRegister, Me.TabNursing})
        Me.FileTabs.SelectedTabPage = Me.TabRegister
        ConfigureTab(Me.TabRegister, "TabRegister", "سجل الملفات", "TabAdmissionsSvg", stringManager)

        ConfigureTab(Me.TabNursing, "TabNursing", "متابعة التمريض", "NursingSvg", stringManager)

        Me.TabRegister.Controls.Add(Me.GridControl1)
        Me.TabRegister.Controls.Add(Me.RegisterTitle)
        Me.Body.Controls.Add(Me.FileTabs)
        Me.Body.Controls.Add(Me.EditorsGroup)
        Me.Body.Controls.Add(Me.HiddenFields)
        '
        'BtnSave
        '
        ConfigureCommand(Me.BtnSave, "BtnSave", "تخزين", "تخزين ملف الدخول (F10)", "SaveSvg", stringManager, 112)

        Me.BtnSave.TabStop = True
        '
        'BtnNew
        '
        ConfigureCommand(Me.BtnNew, "BtnNew", "جديد", "ملف دخول جديد (F1)", "NewSvg", stringManager, 112)

        '
        'BtnDelete
        '
        ConfigureCommand(Me.BtnDelete, "BtnDelete", "حذف", "حذف ملف الدخول (F11)", "DeleteSvg", stringManager, 112)

        '
        'btn_file_exit
        '
        ConfigureCommand(Me.btn_file_exit, "btn_file_exit", "إثبات الخروج", "إثبات خروج المريض، ثم فاتورة الإيواء (F6)", "DischargeSvg", stringManager, 112)

        '
        'btn_bad_fatora
        '
        ConfigureCommand(Me.btn_bad_fatora, "btn_bad_fatora", "فاتورة الإيواء", "فاتورة الغرفة: أيام الإقامة × سعر الليلة، بعد إثبات الخروج", "RoomInvoiceSvg", stringManager, 112)

        '
        'btn_sick_fatora
        '
        ConfigureCommand(Me.btn_sick_fatora, "btn_sick_fatora", "فاتورة خدمة", "فاتورة خدمة لهذا الدخول: مختبر، أشعة، إجراءات", "ServiceInvoiceSvg", stringManager, 112)

        '
        'btn_esal_qabd
        '
        ConfigureCommand(Me.btn_esal_qabd, "btn_esal_qabd", "إيصال قبض", "إيصال قبض من المريض لهذا الدخول", "ReceiptSvg", stringManager, 112)

        '
        'btn_alamalyat
        '
        ConfigureCommand(Me.btn_alamalyat, "btn_alamalyat", "العمليات", "العمليات الجراحية لهذا الدخول", "OperationsSvg", stringManager, 112)

        '
        'btn_file_enter
        '
        ConfigureCommand(Me.btn_file_enter, "btn_file_enter", "نموذج الدخول", "طباعة نموذج دخول هذا المريض", "FormSvg", stringManager, 112)

        '
        'BtnPrint
        '
        ConfigureCommand(Me.BtnPrint, "BtnPrint", "كشف الإيواء", "كشف حالات الإيواء لفترة (F12)", "ReportSvg", stringManager, 112)

        ConfigureRailTable(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnNew, Me.BtnDelete, Me.btn_file_exit, Me.btn_bad_fatora, Me.btn_sick_fatora, Me.btn_esal_qabd, Me.btn_alamalyat, Me.btn_file_enter, Me.BtnPrint}, New System.Windows.Forms.Control() {})

        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "ملف دخول جديد: اختر المريض ثم القسم والطبيب والغرفة والسرير، ثم التخزين (F10)."
        '
        'FrmSickEwa
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1240, 700)
        Me.MinimumSize = New System.Drawing.Size(1300, 660)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmSickEwa"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "المستشفى | ملف الدخول"
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.room_no.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_exit_time.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.exit_date.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.exit_date.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        CType(Me.note.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_enter_time.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.enter_date.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.enter_date.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alqesm_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bed_no.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NursingView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NursingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NursingBar.ResumeLayout(False)
        Me.TabNursing.ResumeLayout(False)
        Me.TabRegister.ResumeLayout(False)
        CType(Me.FileTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FileTabs.ResumeLayout(False)
        Me.PatientCell.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
