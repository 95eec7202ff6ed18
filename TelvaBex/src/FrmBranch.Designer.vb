<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmBranch
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BranchNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchAddressLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchAddress As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchPhoneLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchPhone As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StoreNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DefaultStoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DefaultTreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents KhazenaNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents KhazenaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DefaultKhazenaTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents InterBranchNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InterBranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents InterBranchTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchLogoPathLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchLogoPath As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents IsMainBranch As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BranchDetailsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchDetails As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HideBranch As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GridGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMigrate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSetupBranch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArrangeBooks As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBranch))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.BranchNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.TextEdit()
        Me.BranchNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchNo = New DevExpress.XtraEditors.TextEdit()
        Me.BranchAddressLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchAddress = New DevExpress.XtraEditors.TextEdit()
        Me.BranchPhoneLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchPhone = New DevExpress.XtraEditors.TextEdit()
        Me.StoreNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DefaultStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DefaultTreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.KhazenaNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.KhazenaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DefaultKhazenaTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.InterBranchNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.InterBranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.InterBranchTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.BranchLogoPathLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchLogoPath = New DevExpress.XtraEditors.ButtonEdit()
        Me.IsMainBranch = New DevExpress.XtraEditors.CheckEdit()
        Me.BranchDetailsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchDetails = New DevExpress.XtraEditors.TextEdit()
        Me.HideBranch = New DevExpress.XtraEditors.CheckEdit()
        Me.GridGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMigrate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSetupBranch = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArrangeBooks = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        CType(Me.Grid, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.GridGroup, ComponentModel.ISupportInitialize).BeginInit()
        Me.GridGroup.SuspendLayout()
        CType(Me.CommandPanel, ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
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
        Me.HeaderLabel.Text = "الفروع"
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
        Me.DescriptionLabel.Text = "الفرع موقع عمل داخل الشركة نفسها: له عنوانه وشعاره ومخزنه وخزينته وحسابه الجاري، ود" &
    "ليل الحسابات واحد لكل الفروع."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.Add(Me.View)
        '
        'View
        '
        Me.View.Name = "View"
        Me.View.GridControl = Me.Grid
        Me.View.OptionsBehavior.Editable = False
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.OptionsFind.AlwaysVisible = True
        Me.View.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.View.OptionsFind.FindNullPrompt = "ابحث بكود الفرع أو اسمه أو عنوانه أو المخزن..."
        Me.View.OptionsFind.ShowClearButton = True
        Me.View.OptionsFind.ShowFindButton = False
        Me.View.OptionsFind.ShowSearchNavButtons = True
        Me.View.OptionsFind.FindFilterColumns = "BranchNo;BranchName;BranchAddress;StoreName"
        Me.View.RowHeight = 28
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colBranchID", .FieldName = "BranchID", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colBranchNo", .FieldName = "BranchNo", .Caption = "الكود", .Visible = True, .VisibleIndex = 0, .Width = 80, .MinWidth = 60})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colBranchName", .FieldName = "BranchName", .Caption = "الفرع", .Visible = True, .VisibleIndex = 1, .Width = 200, .MinWidth = 140})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colBranchAddress", .FieldName = "BranchAddress", .Caption = "العنوان", .Visible = True, .VisibleIndex = 2, .Width = 200, .MinWidth = 120})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colBranchPhone", .FieldName = "BranchPhone", .Caption = "الهاتف", .Visible = True, .VisibleIndex = 3, .Width = 110, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colStoreName", .FieldName = "StoreName", .Caption = "المخزن الافتراضي", .Visible = True, .VisibleIndex = 4, .Width = 140, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colKhazenaName", .FieldName = "KhazenaName", .Caption = "الخزينة الافتراضية", .Visible = True, .VisibleIndex = 5, .Width = 150, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colInterBranchName", .FieldName = "InterBranchName", .Caption = "حساب جاري الفرع", .Visible = True, .VisibleIndex = 6, .Width = 150, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeCostName", .FieldName = "TreeCostName", .Caption = "مركز التكلفة", .Visible = True, .VisibleIndex = 7, .Width = 120, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colIsMainBranch", .FieldName = "IsMainBranch", .Caption = "رئيسي", .Visible = True, .VisibleIndex = 8, .Width = 60, .MinWidth = 55})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colHideBranch", .FieldName = "HideBranch", .Caption = "مخفي", .Visible = True, .VisibleIndex = 9, .Width = 60, .MinWidth = 55})
        For Each appearance As DevExpress.Utils.AppearanceObject In {Me.View.Appearance.HeaderPanel, Me.View.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.View.Columns
            For Each columnAppearance As DevExpress.Utils.AppearanceObject In {column.AppearanceHeader, column.AppearanceCell}
                columnAppearance.Options.UseTextOptions = True
                columnAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                columnAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
        '
        'GridGroup
        '
        ConfigureGroup(Me.GridGroup, "GridGroup", "سجل الفروع")
        Me.GridGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridGroup.Controls.Add(Me.Grid)
        '
        'EditorsGroup
        '
        ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات الفرع")
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 248
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 6
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        For rowIndex As Integer = 0 To 5
            Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Next
        '
        'BranchNameLabel
        '
        ConfigureLabel(Me.BranchNameLabel, "BranchNameLabel", "اسم الفرع :")
        '
        'BranchName
        '
        ConfigureEditor(Me.BranchName, "BranchName")
        Me.BranchName.Properties.MaxLength = 200
        Me.BranchName.Properties.NullValuePrompt = "مثل فرع مصراتة"
        '
        'BranchNoLabel
        '
        ConfigureLabel(Me.BranchNoLabel, "BranchNoLabel", "الكود :")
        '
        'BranchNo
        '
        ConfigureEditor(Me.BranchNo, "BranchNo")
        Me.BranchNo.Properties.MaxLength = 50
        Me.BranchNo.Properties.NullValuePrompt = "يُولَّد تلقائيًا إن تُرك فارغًا"
        '
        'BranchAddressLabel
        '
        ConfigureLabel(Me.BranchAddressLabel, "BranchAddressLabel", "العنوان :")
        '
        'BranchAddress
        '
        ConfigureEditor(Me.BranchAddress, "BranchAddress")
        Me.BranchAddress.Properties.MaxLength = 400
        Me.BranchAddress.Properties.NullValuePrompt = "يظهر في رأس فواتير الفرع وإيصالاته"
        '
        'BranchPhoneLabel
        '
        ConfigureLabel(Me.BranchPhoneLabel, "BranchPhoneLabel", "الهاتف :")
        '
        'BranchPhone
        '
        ConfigureEditor(Me.BranchPhone, "BranchPhone")
        Me.BranchPhone.Properties.MaxLength = 100
        Me.BranchPhone.Properties.NullValuePrompt = "اختياري"
        '
        'StoreNameLabel
        '
        ConfigureLabel(Me.StoreNameLabel, "StoreNameLabel", "المخزن الافتراضي :")
        '
        'StoreName
        '
        ConfigurePicker(Me.StoreName, "StoreName", "المخزن الذي يُقترح في مستندات الفرع (اختياري)")
        '
        'DefaultStoreID
        '
        ConfigureHiddenId(Me.DefaultStoreID, "DefaultStoreID")
        '
        'TreeCostNameLabel
        '
        ConfigureLabel(Me.TreeCostNameLabel, "TreeCostNameLabel", "مركز التكلفة الافتراضي :")
        '
        'TreeCostName
        '
        ConfigurePicker(Me.TreeCostName, "TreeCostName", "يُقترح على مستندات الفرع إن كان مركز التكلفة فيها فارغًا (اختياري)")
        '
        'DefaultTreeCostID
        '
        ConfigureHiddenId(Me.DefaultTreeCostID, "DefaultTreeCostID")
        '
        'KhazenaNameLabel
        '
        ConfigureLabel(Me.KhazenaNameLabel, "KhazenaNameLabel", "الخزينة الافتراضية :")
        '
        'KhazenaName
        '
        ConfigurePicker(Me.KhazenaName, "KhazenaName", "خزينة الفرع من دليل الحسابات (اختياري)")
        '
        'DefaultKhazenaTreeID
        '
        ConfigureHiddenId(Me.DefaultKhazenaTreeID, "DefaultKhazenaTreeID")
        '
        'InterBranchNameLabel
        '
        ConfigureLabel(Me.InterBranchNameLabel, "InterBranchNameLabel", "حساب جاري الفرع :")
        '
        'InterBranchName
        '
        ConfigurePicker(Me.InterBranchName, "InterBranchName", "حساب الفرع الجاري للبيع والشراء والتحويل النقدي بين الفروع؛ زر + ينشئه تحت الحساب الأ" &
    "ب الذي تختاره")
        Me.InterBranchName.Properties.Buttons.Insert(1, New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
        Me.InterBranchName.Properties.Buttons(1).ToolTip = "إنشاء حساب جاري جديد للفرع"
        '
        'InterBranchTreeID
        '
        ConfigureHiddenId(Me.InterBranchTreeID, "InterBranchTreeID")
        '
        'BranchLogoPathLabel
        '
        ConfigureLabel(Me.BranchLogoPathLabel, "BranchLogoPathLabel", "شعار الفرع :")
        '
        'BranchLogoPath
        '
        ConfigureEditor(Me.BranchLogoPath, "BranchLogoPath")
        Me.BranchLogoPath.Properties.Buttons.Clear()
        Me.BranchLogoPath.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.BranchLogoPath.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.BranchLogoPath.Properties.MaxLength = 400
        Me.BranchLogoPath.Properties.NullValuePrompt = "بدون شعار = شعار النشاط"
        Me.BranchLogoPath.ToolTip = "صورة تُنسخ إلى مجلد rsc وتظهر في رأس طباعة الفرع بدل شعار النشاط"
        '
        'IsMainBranch
        '
        Me.IsMainBranch.Name = "IsMainBranch"
        Me.IsMainBranch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IsMainBranch.Margin = New System.Windows.Forms.Padding(4)
        Me.IsMainBranch.Properties.Caption = "الفرع الرئيسي"
        Me.IsMainBranch.ToolTip = "فرع رئيسي واحد للشركة؛ المستندات القديمة بلا فرع تُعد منه"
        '
        'BranchDetailsLabel
        '
        ConfigureLabel(Me.BranchDetailsLabel, "BranchDetailsLabel", "ملاحظات :")
        '
        'BranchDetails
        '
        ConfigureEditor(Me.BranchDetails, "BranchDetails")
        Me.BranchDetails.Properties.MaxLength = 1000
        '
        'HideBranch
        '
        Me.HideBranch.Name = "HideBranch"
        Me.HideBranch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HideBranch.Margin = New System.Windows.Forms.Padding(4)
        Me.HideBranch.Properties.Caption = "مخفي"
        Me.HideBranch.ToolTip = "الفرع المخفي لا يظهر عند الاختيار ولا عند الدخول، وتبقى مستنداته كما هي"
        '
        'Editors layout
        '
        Me.Editors.Controls.Add(Me.BranchNameLabel, 0, 0)
        Me.Editors.Controls.Add(Me.BranchName, 1, 0)
        Me.Editors.Controls.Add(Me.BranchNoLabel, 2, 0)
        Me.Editors.Controls.Add(Me.BranchNo, 3, 0)
        Me.Editors.Controls.Add(Me.BranchAddressLabel, 0, 1)
        Me.Editors.Controls.Add(Me.BranchAddress, 1, 1)
        Me.Editors.Controls.Add(Me.BranchPhoneLabel, 2, 1)
        Me.Editors.Controls.Add(Me.BranchPhone, 3, 1)
        Me.Editors.Controls.Add(Me.StoreNameLabel, 0, 2)
        Me.Editors.Controls.Add(Me.StoreName, 1, 2)
        Me.Editors.Controls.Add(Me.TreeCostNameLabel, 2, 2)
        Me.Editors.Controls.Add(Me.TreeCostName, 3, 2)
        Me.Editors.Controls.Add(Me.KhazenaNameLabel, 0, 3)
        Me.Editors.Controls.Add(Me.KhazenaName, 1, 3)
        Me.Editors.Controls.Add(Me.InterBranchNameLabel, 2, 3)
        Me.Editors.Controls.Add(Me.InterBranchName, 3, 3)
        Me.Editors.Controls.Add(Me.BranchLogoPathLabel, 0, 4)
        Me.Editors.Controls.Add(Me.BranchLogoPath, 1, 4)
        Me.Editors.Controls.Add(Me.IsMainBranch, 3, 4)
        Me.Editors.Controls.Add(Me.BranchDetailsLabel, 0, 5)
        Me.Editors.Controls.Add(Me.BranchDetails, 1, 5)
        Me.Editors.Controls.Add(Me.HideBranch, 3, 5)
        Me.EditorsGroup.Controls.Add(Me.Editors)
        Me.EditorsGroup.Controls.Add(Me.DefaultStoreID)
        Me.EditorsGroup.Controls.Add(Me.DefaultTreeCostID)
        Me.EditorsGroup.Controls.Add(Me.DefaultKhazenaTreeID)
        Me.EditorsGroup.Controls.Add(Me.InterBranchTreeID)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.GridGroup)
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(1000, 45)
        '
        'BtnSetupBranch
        '
        ConfigureIconCommand(Me.BtnSetupBranch, "BtnSetupBranch", "تهيئة الفرع: مركز تكلفته ومخزنه ودفاتره ببادئته وأدواره ومستخدموه في خطوة واحدة", resources)
        '
        'BtnMigrate
        '
        ConfigureIconCommand(Me.BtnMigrate, "BtnMigrate", "نسخ الفرع إلى المستندات القديمة من مراكز التكلفة", resources)
        '
        'BtnArrangeBooks
        '
        ConfigureIconCommand(Me.BtnArrangeBooks, "BtnArrangeBooks", "ترتيب دفاتر الفروع: دفاتر الشركة الأصلية تصير للفرع الرئيسي، مع إضافة اسم الفرع إلى أ" &
    "سمائها إن أردت", resources)
        '
        'BtnPrint
        '
        ConfigureIconCommand(Me.BtnPrint, "BtnPrint", "طباعة (F12): سجل الفروع", resources)
        '
        'BtnNew
        '
        ConfigureIconCommand(Me.BtnNew, "BtnNew", "جديد (F1)", resources)
        '
        'BtnDelete
        '
        ConfigureIconCommand(Me.BtnDelete, "BtnDelete", "حذف (F11)", resources)
        '
        'BtnSave
        '
        ConfigureIconCommand(Me.BtnSave, "BtnSave", "تخزين (F10)", resources)
        Me.BtnSave.TabStop = True
        Me.CommandPanel.Controls.Add(Me.BtnArrangeBooks)
        Me.CommandPanel.Controls.Add(Me.BtnSetupBranch)
        Me.CommandPanel.Controls.Add(Me.BtnMigrate)
        Me.CommandPanel.Controls.Add(Me.BtnPrint)
        Me.CommandPanel.Controls.Add(Me.BtnNew)
        Me.CommandPanel.Controls.Add(Me.BtnDelete)
        Me.CommandPanel.Controls.Add(Me.BtnSave)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordNumberControlName = "BranchNo"
        Me.SaveStatus.RecordTitleControlName = "BranchName"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر فرعًا من السجل لتعديله، أو «جديد» لفرع جديد. الفرع الذي عليه مستندات لا يُحذ" &
    "ف؛ يُخفى."
        '
        'FrmBranch
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 660)
        Me.MinimumSize = New System.Drawing.Size(900, 600)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmBranch"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الإعدادات | الفروع"
        CType(Me.View, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditorsGroup, ComponentModel.ISupportInitialize).EndInit()
        Me.Editors.ResumeLayout(False)
        Me.EditorsGroup.ResumeLayout(False)
        CType(Me.GridGroup, ComponentModel.ISupportInitialize).EndInit()
        Me.GridGroup.ResumeLayout(False)
        CType(Me.CommandPanel, ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Dim textEditor As DevExpress.XtraEditors.TextEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEditor IsNot Nothing Then
            textEditor.Properties.AutoHeight = False
            textEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEditor.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    Private Shared Sub ConfigurePicker(ByVal editor As DevExpress.XtraEditors.ComboBoxEdit, ByVal name As String, ByVal hint As String)
        ConfigureEditor(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        editor.ToolTip = hint
    End Sub

    Private Shared Sub ConfigureHiddenId(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String)
        editor.Name = name
        editor.Visible = False
        editor.TabStop = False
        editor.Properties.ReadOnly = True
    End Sub

    Private Shared Sub ConfigureIconCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal hint As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub

End Class
