Partial Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmSick))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.SickNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickNo = New DevExpress.XtraEditors.TextEdit()
        Me.MobileSearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.mobile_search = New DevExpress.XtraEditors.TextEdit()
        Me.SickBarcodeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.NamePartsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Grp_name = New DevExpress.XtraEditors.GroupControl()
        Me.NameParts = New System.Windows.Forms.TableLayoutPanel()
        Me.name_1 = New DevExpress.XtraEditors.TextEdit()
        Me.name_2 = New DevExpress.XtraEditors.TextEdit()
        Me.name_3 = New DevExpress.XtraEditors.TextEdit()
        Me.name_4 = New DevExpress.XtraEditors.TextEdit()
        Me.SickNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickName = New DevExpress.XtraEditors.TextEdit()
        Me.BirthDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BirthDate = New DevExpress.XtraEditors.DateEdit()
        Me.AgeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.age_yer = New DevExpress.XtraEditors.TextEdit()
        Me.SexLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Sex = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BloodGroupLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BloodGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MobileLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Mobile = New DevExpress.XtraEditors.TextEdit()
        Me.MotherNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.MotherName = New DevExpress.XtraEditors.TextEdit()
        Me.NatIDLabel = New DevExpress.XtraEditors.LabelControl()
        Me.NatID = New DevExpress.XtraEditors.TextEdit()
        Me.SickPlaceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SickPlace = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.KafilNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.KafilName = New DevExpress.XtraEditors.TextEdit()
        Me.KafilMobileLabel = New DevExpress.XtraEditors.LabelControl()
        Me.KafilMobile = New DevExpress.XtraEditors.TextEdit()
        Me.DealLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Group_2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ChPrivate = New DevExpress.XtraEditors.CheckEdit()
        Me.ChCompany = New DevExpress.XtraEditors.CheckEdit()
        Me.ComNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ComName = New DevExpress.XtraEditors.TextEdit()
        Me.EmpIDLabel = New DevExpress.XtraEditors.LabelControl()
        Me.EmpID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.AgeMonths = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName = New DevExpress.XtraEditors.TextEdit()
        Me.StopCardLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StopCard = New DevExpress.XtraEditors.ToggleSwitch()
        Me.Del = New System.Windows.Forms.Label()
        Me.RegisterTitle = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_birth_date = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_sick_place = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_mobile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_edit = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_sick_ewa = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_sick_fatora = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_esal_qabd = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_sick_esal = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_company_card = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMore = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearchSick = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.btn_allow_edit = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_search_alkhadamat = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_show_tree = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint_sick_card = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintQRCode = New DevExpress.XtraEditors.SimpleButton()
        Me.MoreManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.MoreMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.MoreAllowEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.MoreServices = New DevExpress.XtraBars.BarButtonItem()
        Me.MoreShowTree = New DevExpress.XtraBars.BarButtonItem()
        Me.MorePrintCard = New DevExpress.XtraBars.BarButtonItem()
        Me.MorePreviewCard = New DevExpress.XtraBars.BarButtonItem()
        Me.MorePrintQr = New DevExpress.XtraBars.BarButtonItem()
        Me.MorePreviewQr = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.Grp_name, ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp_name.SuspendLayout()
        Me.NameParts.SuspendLayout()
        Me.Group_2.SuspendLayout()
        CType(Me.HiddenFields, ComponentModel.ISupportInitialize).BeginInit()
        Me.HiddenFields.SuspendLayout()
        For Each initEditor As DevExpress.XtraEditors.BaseEdit In New DevExpress.XtraEditors.BaseEdit() {Me.SickNo, Me.mobile_search, Me.SickBarcode, Me.name_1, Me.name_2, Me.name_3, Me.name_4, Me.SickName, Me.BirthDate, Me.age_yer, Me.Sex, Me.BloodGroup, Me.Mobile, Me.MotherName, Me.NatID, Me.SickPlace, Me.KafilName, Me.KafilMobile, Me.ChPrivate, Me.ChCompany, Me.ComName, Me.EmpID, Me.TreeID, Me.TreeName, Me.StopCard}
            CType(initEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        Next
        CType(Me.BirthDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MoreManager, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MoreMenu, ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "بطاقة الحالة"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "ابدأ بالهاتف ثم الاسم رباعيًا؛ الحقول الأساسية مطلوبة، والرقم الوطني وفصيلة الدم اختي" &
    "ارية. Enter ينتقل للحقل التالي."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        Me.ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات المريض")
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 316
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.Editors.ColumnCount = 6
        Me.Editors.RowCount = 9
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        For rowIndex As Integer = 0 To 7
            Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Next
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SickNoLabel
        '
        Me.ConfigureLabel(Me.SickNoLabel, "SickNoLabel", "رقم الملف :")
        '
        'SickNo
        '
        Me.ConfigureEditor(Me.SickNo, "SickNo", 30)
        Me.SickNo.Tag = "CLEAR"
        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.TabStop = False
        Me.SickNo.ToolTip = "نقرتان: البحث عن مريض آخر"
        '
        'MobileSearchLabel
        '
        Me.ConfigureLabel(Me.MobileSearchLabel, "MobileSearchLabel", "هاتف للبحث :")
        '
        'mobile_search
        '
        Me.ConfigureEditor(Me.mobile_search, "mobile_search", 0)
        Me.ConfigureMobile(Me.mobile_search)
        Me.mobile_search.EnterMoveNextControl = False
        Me.mobile_search.ToolTip = "اكتب هاتف المريض واضغط Enter: يظهر المسجل به، أو يبدأ ملف جديد بالاسم."
        '
        'SickBarcodeLabel
        '
        Me.ConfigureLabel(Me.SickBarcodeLabel, "SickBarcodeLabel", "الباركود :")
        '
        'SickBarcode
        '
        Me.ConfigureEditor(Me.SickBarcode, "SickBarcode", 0)
        Me.SickBarcode.Tag = "CLEAR"
        Me.SickBarcode.EditValue = ""
        Me.SickBarcode.Properties.ReadOnly = True
        Me.SickBarcode.TabStop = False
        Me.SickBarcode.ToolTip = "رقم الباركود يُنشأ عند الحفظ"
        '
        'NamePartsLabel
        '
        Me.ConfigureLabel(Me.NamePartsLabel, "NamePartsLabel", "الاسم رباعيًا :")
        '
        'Grp_name
        '
        Me.Grp_name.Name = "Grp_name"
        Me.Grp_name.ShowCaption = False
        Me.Grp_name.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Grp_name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grp_name.Margin = New System.Windows.Forms.Padding(0)
        Me.Grp_name.Padding = New System.Windows.Forms.Padding(0)
        Me.Grp_name.TabIndex = 1
        '
        'NameParts
        '
        Me.NameParts.Name = "NameParts"
        Me.NameParts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NameParts.Margin = New System.Windows.Forms.Padding(0)
        Me.NameParts.ColumnCount = 4
        Me.NameParts.RowCount = 1
        For partIndex As Integer = 0 To 3
            Me.NameParts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Next
        Me.NameParts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'name_1
        '
        Me.ConfigureNamePart(Me.name_1, "name_1", "الاسم الأول", 0)
        '
        'name_2
        '
        Me.ConfigureNamePart(Me.name_2, "name_2", "اسم الأب", 1)
        '
        'name_3
        '
        Me.ConfigureNamePart(Me.name_3, "name_3", "اسم الجد", 2)
        '
        'name_4
        '
        Me.ConfigureNamePart(Me.name_4, "name_4", "اللقب", 3)
        '
        'NameParts
        '
        Me.NameParts.Controls.Add(Me.name_1, 0, 0)
        Me.NameParts.Controls.Add(Me.name_2, 1, 0)
        Me.NameParts.Controls.Add(Me.name_3, 2, 0)
        Me.NameParts.Controls.Add(Me.name_4, 3, 0)
        '
        'Grp_name
        '
        Me.Grp_name.Controls.Add(Me.NameParts)
        '
        'SickNameLabel
        '
        Me.ConfigureLabel(Me.SickNameLabel, "SickNameLabel", "اسم الحالة :")
        '
        'SickName
        '
        Me.ConfigureEditor(Me.SickName, "SickName", 2)
        Me.SickName.Tag = "CLEAR"
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.TabStop = False
        Me.SickName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.SickName.Properties.Appearance.Options.UseFont = True
        '
        'BirthDateLabel
        '
        Me.ConfigureLabel(Me.BirthDateLabel, "BirthDateLabel", "تاريخ الميلاد :")
        '
        'BirthDate
        '
        Me.ConfigureEditor(Me.BirthDate, "BirthDate", 4)
        Me.BirthDate.EditValue = Nothing
        Me.BirthDate.Properties.Buttons.Clear()
        Me.BirthDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.BirthDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BirthDate.ToolTip = "يُحسب من العمر تلقائيًا، أو اختر التاريخ الدقيق"
        Me.BirthDate.TabStop = False
        Me.BirthDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.BirthDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.BirthDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.BirthDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.BirthDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.BirthDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        '
        'AgeLabel
        '
        Me.ConfigureLabel(Me.AgeLabel, "AgeLabel", "العمر :")
        '
        'age_yer
        '
        Me.ConfigureEditor(Me.age_yer, "age_yer", 3)
        Me.age_yer.Properties.MaxLength = 40
        Me.age_yer.Properties.NullText = "مثال: 1.3 = سنة و3 شهور"
        Me.age_yer.ToolTip = "العمر بصيغة سنة.شهر (الشهر 0-11)، مثال: 1.3 = سنة و3 شهور و5 = خمس سنوات؛ يُحسب منه" &
    " تاريخ ميلاد تقريبي"
        '
        'SexLabel
        '
        Me.ConfigureLabel(Me.SexLabel, "SexLabel", "الجنس :")
        '
        'Sex
        '
        Me.ConfigureEditor(Me.Sex, "Sex", 5)
        Me.Sex.Tag = "CLEAR"
        Me.Sex.EditValue = "ذكـر"
        Me.Sex.Properties.Buttons.Clear()
        Me.Sex.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.Sex.Properties.Items.AddRange(New Object() {"ذكـر", "أنـثـي"})
        Me.Sex.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'BloodGroupLabel
        '
        Me.ConfigureLabel(Me.BloodGroupLabel, "BloodGroupLabel", "فصيلة الدم :")
        '
        'BloodGroup
        '
        Me.ConfigureEditor(Me.BloodGroup, "BloodGroup", 14)
        Me.BloodGroup.Tag = "CLEAR"
        Me.BloodGroup.Properties.Buttons.Clear()
        Me.BloodGroup.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.BloodGroup.Properties.Items.AddRange(New Object() {"A+", "A-", "B+", "B-", "AB+", "AB-", "O+", "O-"})
        Me.BloodGroup.Properties.MaxLength = 10
        Me.BloodGroup.Properties.NullValuePrompt = "اختياري"
        Me.BloodGroup.ToolTip = "اختيارية؛ اختر من القائمة أو اكتبها"
        Me.BloodGroup.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'MobileLabel
        '
        Me.ConfigureLabel(Me.MobileLabel, "MobileLabel", "الهاتف :")
        '
        'Mobile
        '
        Me.ConfigureEditor(Me.Mobile, "Mobile", 7)
        Me.Mobile.Tag = "CLEAR"
        Me.ConfigureMobile(Me.Mobile)
        Me.Mobile.ToolTip = "هاتف المريض (091 إلى 095)"
        '
        'MotherNameLabel
        '
        Me.ConfigureLabel(Me.MotherNameLabel, "MotherNameLabel", "اسم الأم :")
        '
        'MotherName
        '
        Me.ConfigureEditor(Me.MotherName, "MotherName", 8)
        Me.MotherName.Tag = "CLEAR"
        Me.MotherName.Properties.MaxLength = 50
        '
        'NatIDLabel
        '
        Me.ConfigureLabel(Me.NatIDLabel, "NatIDLabel", "الرقم الوطني :")
        '
        'NatID
        '
        Me.ConfigureEditor(Me.NatID, "NatID", 9)
        Me.NatID.Tag = "CLEAR"
        Me.NatID.Properties.MaxLength = 12
        Me.NatID.Properties.NullValuePrompt = "اختياري"
        Me.NatID.ToolTip = "اختياري؛ يُطبع في نموذج الدخول"
        '
        'SickPlaceLabel
        '
        Me.ConfigureLabel(Me.SickPlaceLabel, "SickPlaceLabel", "مكان الإقامة :")
        '
        'SickPlace
        '
        Me.ConfigureEditor(Me.SickPlace, "SickPlace", 10)
        Me.SickPlace.Tag = "CLEAR"
        Me.SickPlace.Properties.Buttons.Clear()
        Me.SickPlace.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.SickPlace.Properties.MaxLength = 50
        Me.SickPlace.ToolTip = "Enter في حقل فارغ أو زر القائمة: الأماكن المسجلة"
        '
        'KafilNameLabel
        '
        Me.ConfigureLabel(Me.KafilNameLabel, "KafilNameLabel", "اسم الكفيل :")
        '
        'KafilName
        '
        Me.ConfigureEditor(Me.KafilName, "KafilName", 11)
        Me.KafilName.Tag = "CLEAR"
        Me.KafilName.Properties.MaxLength = 50
        '
        'KafilMobileLabel
        '
        Me.ConfigureLabel(Me.KafilMobileLabel, "KafilMobileLabel", "هاتف الكفيل :")
        '
        'KafilMobile
        '
        Me.ConfigureEditor(Me.KafilMobile, "KafilMobile", 12)
        Me.KafilMobile.Tag = "CLEAR"
        Me.ConfigureMobile(Me.KafilMobile)
        '
        'DealLabel
        '
        Me.ConfigureLabel(Me.DealLabel, "DealLabel", "نوع المعاملة :")
        '
        'Group_2
        '
        Me.Group_2.Name = "Group_2"
        Me.Group_2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_2.Margin = New System.Windows.Forms.Padding(0)
        Me.Group_2.ColumnCount = 2
        Me.Group_2.RowCount = 1
        Me.Group_2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Group_2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Group_2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Group_2.TabIndex = 13
        '
        'ChPrivate
        '
        Me.ConfigureCheck(Me.ChPrivate, "ChPrivate", "خاص", 0)
        '
        'ChCompany
        '
        Me.ConfigureCheck(Me.ChCompany, "ChCompany", "شركة", 1)
        '
        'Group_2
        '
        Me.Group_2.Controls.Add(Me.ChPrivate, 0, 0)
        Me.Group_2.Controls.Add(Me.ChCompany, 1, 0)
        '
        'ComNameLabel
        '
        Me.ConfigureLabel(Me.ComNameLabel, "ComNameLabel", "شركة التأمين :")
        '
        'ComName
        '
        Me.ConfigureEditor(Me.ComName, "ComName", 31)
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Properties.ReadOnly = True
        Me.ComName.TabStop = False
        Me.ComName.ToolTip = "تُحدد من «بطاقة التأمين»"
        '
        'EmpIDLabel
        '
        Me.ConfigureLabel(Me.EmpIDLabel, "EmpIDLabel", "الرقم الوظيفي :")
        '
        'EmpID
        '
        Me.ConfigureEditor(Me.EmpID, "EmpID", 32)
        Me.EmpID.Tag = "CLEAR"
        Me.EmpID.Properties.ReadOnly = True
        Me.EmpID.TabStop = False
        Me.EmpID.ToolTip = "الرقم الوظيفي لدى الشركة (من بطاقة التأمين)؛ نقرتان للبحث به"
        '
        'TreeNameLabel
        '
        Me.ConfigureLabel(Me.TreeNameLabel, "TreeNameLabel", "الحساب :")
        '
        'TreeName
        '
        Me.ConfigureEditor(Me.TreeName, "TreeName", 0)
        Me.TreeName.Properties.ReadOnly = True
        Me.TreeName.TabStop = False
        Me.TreeName.ToolTip = "اسم حساب المريض في دليل الحسابات"
        '
        'StopCardLabel
        '
        Me.ConfigureLabel(Me.StopCardLabel, "StopCardLabel", "إيقاف البطاقة :")
        '
        'StopCard
        '
        Me.StopCard.Name = "StopCard"
        Me.StopCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopCard.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.StopCard.EnterMoveNextControl = True
        Me.StopCard.Properties.OffText = "تعمل"
        Me.StopCard.Properties.OnText = "موقوفة"
        Me.StopCard.TabIndex = 33
        Me.StopCard.ToolTip = "البطاقة الموقوفة لا تُقدَّم لها خدمات"
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 30
        '
        'TreeID
        '
        Me.ConfigureHiddenEdit(Me.TreeID, "TreeID")
        '
        'AgeMonths
        '
        Me.ConfigureHiddenEdit(Me.AgeMonths, "AgeMonths")
        '
        'Del
        '
        Me.Del.Name = "Del"
        Me.Del.Text = "Del"
        Me.Del.Tag = ""
        Me.Del.AutoSize = True
        '
        'HiddenFields
        '
        Me.HiddenFields.Controls.AddRange(New System.Windows.Forms.Control() {Me.TreeID, Me.AgeMonths, Me.Del})
        '
        'Editors
        '
        Me.Editors.Controls.Add(Me.SickNoLabel, 0, 0)
        Me.Editors.Controls.Add(Me.SickNo, 1, 0)
        Me.Editors.Controls.Add(Me.MobileSearchLabel, 2, 0)
        Me.Editors.Controls.Add(Me.mobile_search, 3, 0)
        Me.Editors.Controls.Add(Me.SickBarcodeLabel, 4, 0)
        Me.Editors.Controls.Add(Me.SickBarcode, 5, 0)
        Me.Editors.Controls.Add(Me.NamePartsLabel, 0, 1)
        Me.Editors.Controls.Add(Me.Grp_name, 1, 1)
        Me.Editors.SetColumnSpan(Me.Grp_name, 5)
        Me.Editors.Controls.Add(Me.SickNameLabel, 0, 2)
        Me.Editors.Controls.Add(Me.SickName, 1, 2)
        Me.Editors.SetColumnSpan(Me.SickName, 5)
        Me.Editors.Controls.Add(Me.AgeLabel, 0, 3)
        Me.Editors.Controls.Add(Me.age_yer, 1, 3)
        Me.Editors.Controls.Add(Me.BirthDateLabel, 2, 3)
        Me.Editors.Controls.Add(Me.BirthDate, 3, 3)
        Me.Editors.Controls.Add(Me.SexLabel, 4, 3)
        Me.Editors.Controls.Add(Me.Sex, 5, 3)
        Me.Editors.Controls.Add(Me.MobileLabel, 0, 4)
        Me.Editors.Controls.Add(Me.Mobile, 1, 4)
        Me.Editors.Controls.Add(Me.MotherNameLabel, 2, 4)
        Me.Editors.Controls.Add(Me.MotherName, 3, 4)
        Me.Editors.Controls.Add(Me.NatIDLabel, 4, 4)
        Me.Editors.Controls.Add(Me.NatID, 5, 4)
        Me.Editors.Controls.Add(Me.SickPlaceLabel, 0, 5)
        Me.Editors.Controls.Add(Me.SickPlace, 1, 5)
        Me.Editors.Controls.Add(Me.KafilNameLabel, 2, 5)
        Me.Editors.Controls.Add(Me.KafilName, 3, 5)
        Me.Editors.Controls.Add(Me.KafilMobileLabel, 4, 5)
        Me.Editors.Controls.Add(Me.KafilMobile, 5, 5)
        Me.Editors.Controls.Add(Me.DealLabel, 0, 6)
        Me.Editors.Controls.Add(Me.Group_2, 1, 6)
        Me.Editors.Controls.Add(Me.ComNameLabel, 2, 6)
        Me.Editors.Controls.Add(Me.ComName, 3, 6)
        Me.Editors.Controls.Add(Me.EmpIDLabel, 4, 6)
        Me.Editors.Controls.Add(Me.EmpID, 5, 6)
        Me.Editors.Controls.Add(Me.TreeNameLabel, 0, 7)
        Me.Editors.Controls.Add(Me.TreeName, 1, 7)
        Me.Editors.Controls.Add(Me.BloodGroupLabel, 2, 7)
        Me.Editors.Controls.Add(Me.BloodGroup, 3, 7)
        Me.Editors.Controls.Add(Me.StopCardLabel, 4, 7)
        Me.Editors.Controls.Add(Me.StopCard, 5, 7)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Controls.Add(Me.Editors)
        '
        'RegisterTitle
        '
        Me.RegisterTitle.Name = "RegisterTitle"
        Me.RegisterTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.RegisterTitle.Height = 28
        Me.RegisterTitle.Padding = New System.Windows.Forms.Padding(4, 6, 4, 0)
        Me.RegisterTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RegisterTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.RegisterTitle.Appearance.Options.UseFont = True
        Me.RegisterTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RegisterTitle.Appearance.Options.UseTextOptions = True
        Me.RegisterTitle.Text = "آخر المرضى المسجلين (Enter أو نقرتان لفتح المريض، و«بحث» F3 للبحث في كل المرضى)"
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
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.RowHeight = 28
        For Each gridAppearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.GridView1.Appearance.HeaderPanel, Me.GridView1.Appearance.Row}
            gridAppearance.Options.UseTextOptions = True
            gridAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            gridAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        '
        'colSickNo
        '
        Me.ConfigureColumn(Me.colSickNo, "colSickNo", "SickNo", "رقم الملف", 0, 80)
        '
        'colSickName
        '
        Me.ConfigureColumn(Me.colSickName, "colSickName", "SickName", "اسم المريض", 1, 240)
        '
        'G_mobile
        '
        Me.ConfigureColumn(Me.G_mobile, "G_mobile", "Mobile", "الهاتف", 2, 110)
        '
        'G_birth_date
        '
        Me.ConfigureColumn(Me.G_birth_date, "G_birth_date", "BirthDate", "تاريخ الميلاد", 3, 95)
        Me.G_birth_date.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.G_birth_date.DisplayFormat.FormatString = "yyyy-MM-dd"
        '
        'G_sick_place
        '
        Me.ConfigureColumn(Me.G_sick_place, "G_sick_place", "SickPlace", "مكان الإقامة", 4, 120)
        '
        'colSaveDate
        '
        Me.ConfigureColumn(Me.colSaveDate, "colSaveDate", "SaveDate", "تاريخ فتح البطاقة", 5, 105)
        Me.colSaveDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colSaveDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSickNo, Me.colSickName, Me.G_mobile, Me.G_birth_date, Me.G_sick_place, Me.colSaveDate})
        '
        'Body
        '
        Me.Body.Controls.Add(Me.GridControl1)
        Me.Body.Controls.Add(Me.RegisterTitle)
        Me.Body.Controls.Add(Me.EditorsGroup)
        Me.Body.Controls.Add(Me.HiddenFields)
        '
        'BtnSave
        '
        Me.ConfigureCommand(Me.BtnSave, "BtnSave", "تخزين", "تخزين بطاقة جديدة (F10)", "SaveSvg", resources, 106)
        Me.BtnSave.TabStop = True
        Me.BtnSave.TabIndex = 34
        '
        'btn_edit
        '
        Me.ConfigureCommand(Me.btn_edit, "btn_edit", "حفظ التعديل", "حفظ تعديل بيانات المريض (F11)", "EditSvg", resources, 106)
        '
        'BtnNew
        '
        Me.ConfigureCommand(Me.BtnNew, "BtnNew", "جديد", "بطاقة جديدة (F1)", "NewSvg", resources, 106)
        '
        'BtnDelete
        '
        Me.ConfigureCommand(Me.BtnDelete, "BtnDelete", "حذف", "حذف البطاقة إن لم تكن لها حركة (F12)", "DeleteSvg", resources, 106)
        '
        'btn_sick_ewa
        '
        Me.ConfigureCommand(Me.btn_sick_ewa, "btn_sick_ewa", "ملف الدخول", "فتح ملف دخول (إيواء) لهذا المريض", "AdmissionSvg", resources, 106)
        '
        'btn_sick_fatora
        '
        Me.ConfigureCommand(Me.btn_sick_fatora, "btn_sick_fatora", "فاتورة خدمة", "فاتورة خدمة لهذا المريض", "ServiceInvoiceSvg", resources, 106)
        '
        'btn_esal_qabd
        '
        Me.ConfigureCommand(Me.btn_esal_qabd, "btn_esal_qabd", "إيصال قبض", "إيصال قبض من المريض", "ReceiptSvg", resources, 106)
        '
        'btn_sick_esal
        '
        Me.ConfigureCommand(Me.btn_sick_esal, "btn_sick_esal", "إيصال زيارة", "إيصال زيارة لهذا المريض", "VisitReceiptSvg", resources, 106)
        '
        'btn_company_card
        '
        Me.ConfigureCommand(Me.btn_company_card, "btn_company_card", "التأمين", "بطاقة التأمين: شركة التأمين ورقم البطاقة والرقم الوظيفي (لمعاملة «شركة»)", "CompanySvg", resources, 106)
        Me.btn_company_card.Enabled = False
        '
        'BtnMore
        '
        Me.ConfigureCommand(Me.BtnMore, "BtnMore", "المزيد", "عمليات أخرى: السماح بتعديل الاسم، الخدمات والفواتير، الدليل، الطباعة", "MoreSvg", resources, 106)
        '
        'BtnSearchSick
        '
        Me.ConfigureCommand(Me.BtnSearchSick, "BtnSearchSick", "بحث", "البحث عن مريض وفتح بطاقته (F3)", "SearchSvg", resources, 106)
        '
        'Commands
        '
        Me.ConfigureRailTable(Me.Commands, "Commands", New System.Windows.Forms.Control() {
            Me.BtnSave,
            Me.btn_edit,
            Me.BtnNew,
            Me.BtnDelete,
            Me.btn_sick_ewa,
            Me.btn_sick_fatora,
            Me.btn_esal_qabd,
            Me.btn_sick_esal,
            Me.btn_company_card,
            Me.BtnMore},
                    New System.Windows.Forms.Control() {Me.BtnSearchSick})
        '
        'Hidden buttons
        '
        For Each hiddenButton As DevExpress.XtraEditors.SimpleButton In New DevExpress.XtraEditors.SimpleButton() {Me.btn_allow_edit, Me.btn_search_alkhadamat, Me.btn_show_tree, Me.BtnPrint_sick_card, Me.BtnPrintQRCode}
            hiddenButton.Visible = False
            hiddenButton.TabStop = False
            Me.components.Add(hiddenButton)
        Next
        Me.btn_allow_edit.Name = "btn_allow_edit"
        Me.btn_search_alkhadamat.Name = "btn_search_alkhadamat"
        Me.btn_show_tree.Name = "btn_show_tree"
        Me.BtnPrint_sick_card.Name = "BtnPrint_sick_card"
        Me.BtnPrintQRCode.Name = "BtnPrintQRCode"
        '
        'MoreManager
        '
        Me.MoreManager.Form = Me
        Me.MoreManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.MoreAllowEdit, Me.MoreServices, Me.MoreShowTree, Me.MorePrintCard, Me.MorePreviewCard, Me.MorePrintQr, Me.MorePreviewQr})
        Me.MoreManager.MaxItemId = 7
        '
        'MoreAllowEdit
        '
        Me.ConfigureMoreItem(Me.MoreAllowEdit, "MoreAllowEdit", "السماح بتعديل الاسم", "AllowEditSvg", resources, 0)
        '
        'MoreServices
        '
        Me.ConfigureMoreItem(Me.MoreServices, "MoreServices", "الخدمات والفواتير", "ServicesSvg", resources, 1)
        '
        'MoreShowTree
        '
        Me.ConfigureMoreItem(Me.MoreShowTree, "MoreShowTree", "عرض الحساب في الدليل", "TreeSvg", resources, 2)
        '
        'MorePrintCard
        '
        Me.ConfigureMoreItem(Me.MorePrintCard, "MorePrintCard", "طباعة بطاقة الحالة", "PrintCardSvg", resources, 3)
        '
        'MorePreviewCard
        '
        Me.ConfigureMoreItem(Me.MorePreviewCard, "MorePreviewCard", "معاينة بطاقة الحالة", "PreviewSvg", resources, 4)
        '
        'MorePrintQr
        '
        Me.ConfigureMoreItem(Me.MorePrintQr, "MorePrintQr", "طباعة رمز QR", "PrintQrSvg", resources, 5)
        '
        'MorePreviewQr
        '
        Me.ConfigureMoreItem(Me.MorePreviewQr, "MorePreviewQr", "معاينة رمز QR", "PreviewSvg", resources, 6)
        '
        'MoreMenu
        '
        Me.MoreMenu.Name = "MoreMenu"
        Me.MoreMenu.Manager = Me.MoreManager
        Me.MoreMenu.AddItems(New DevExpress.XtraBars.BarItem() {Me.MoreAllowEdit, Me.MoreServices, Me.MoreShowTree, Me.MorePrintCard, Me.MorePreviewCard, Me.MorePrintQr, Me.MorePreviewQr})
        Me.MoreMenu.ItemLinks(1).BeginGroup = True
        Me.MoreMenu.ItemLinks(3).BeginGroup = True
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "مريض جديد: اكتب الهاتف ثم Enter، ثم الاسم رباعيًا والعمر والجنس، ثم «تخزين» (F10" &
    "). لمريض مسجل: «بحث» (F3)."
        '
        'FrmSick
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1350, 720)
        Me.MinimumSize = New System.Drawing.Size(1350, 700)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmSick"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "المستشفى | بطاقة الحالة"
        CType(Me.MoreMenu, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MoreManager, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BirthDate.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        For Each initEditor As DevExpress.XtraEditors.BaseEdit In New DevExpress.XtraEditors.BaseEdit() {Me.SickNo, Me.mobile_search, Me.SickBarcode, Me.name_1, Me.name_2, Me.name_3, Me.name_4, Me.SickName, Me.BirthDate, Me.age_yer, Me.Sex, Me.BloodGroup, Me.Mobile, Me.MotherName, Me.NatID, Me.SickPlace, Me.KafilName, Me.KafilMobile, Me.ChPrivate, Me.ChCompany, Me.ComName, Me.EmpID, Me.TreeID, Me.TreeName, Me.StopCard}
            CType(initEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        Next
        CType(Me.HiddenFields, ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        Me.Group_2.ResumeLayout(False)
        Me.NameParts.ResumeLayout(False)
        CType(Me.Grp_name, ComponentModel.ISupportInitialize).EndInit()
        Me.Grp_name.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        Me.Editors.PerformLayout()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
