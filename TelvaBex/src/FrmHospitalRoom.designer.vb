<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHospitalRoom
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
        Dim res As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHospitalRoom))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.RoomNoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RoomNo = New DevExpress.XtraEditors.TextEdit()
        Me.ItemNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.TextEdit()
        Me.RoomFloorLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RoomFloor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RoomCountLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RoomCount = New DevExpress.XtraEditors.SpinEdit()
        Me.ItemSarLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSar = New DevExpress.XtraEditors.TextEdit()
        Me.HideItemLabel = New DevExpress.XtraEditors.LabelControl()
        Me.HideItem = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ItemAlwasfLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAlwasf = New DevExpress.XtraEditors.MemoEdit()
        Me.ItemNoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemNote = New DevExpress.XtraEditors.MemoEdit()
        Me.RoomCareTypeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RoomCareType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RoomCareHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AttachedGroup = New DevExpress.XtraEditors.GroupControl()
        Me.AttachedBar = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAttachedAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAttachedDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.AttachedGrid = New DevExpress.XtraGrid.GridControl()
        Me.AttachedView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colAttachedName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAttachedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAttachedItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.QtySpin = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.RegisterTitle = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colRoomNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRoomFloor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRoomCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOccupied = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFree = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRoomTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StatusMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.RoomType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RoomStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemSarJ = New DevExpress.XtraEditors.TextEdit()
        Me.ItemGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemAltasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemType = New DevExpress.XtraEditors.LabelControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.ItemFullName = New DevExpress.XtraEditors.LabelControl()
        Me.IsRoom = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPick = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.RoomNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomFloor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HideItem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAlwasf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomCareType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AttachedGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AttachedGroup.SuspendLayout()
        Me.AttachedBar.SuspendLayout()
        CType(Me.AttachedGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AttachedView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QtySpin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HiddenFields.SuspendLayout()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemSarJ.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "الغرف والأسرّة"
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
        Me.DescriptionLabel.Text = "عرّف الغرفة وعدد أسرّتها وسعر الليلة؛ القائمة تعرض الأسرّة المشغولة والشاغرة و" & _
            "المقيمين الآن من ملفات الدخول المفتوحة."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        Me.ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات الغرفة")
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 196
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 6
        Me.Editors.RowCount = 5
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'RoomNoLabel
        '
        Me.ConfigureLabel(Me.RoomNoLabel, "RoomNoLabel", "رقم الغرفة :")
        Me.ConfigureEditor(Me.RoomNo, "RoomNo")
        Me.RoomNo.Properties.NullValuePrompt = "تلقائي عند الفراغ"
        Me.RoomNo.ToolTip = "رقم الغرفة على الباب؛ يُقترح الرقم التالي إذا تركته فارغًا"
        '
        'ItemNameLabel
        '
        Me.ConfigureLabel(Me.ItemNameLabel, "ItemNameLabel", "اسم الغرفة :")
        Me.ConfigureEditor(Me.ItemName, "ItemName")
        Me.ItemName.Tag = "*"
        Me.ItemName.Properties.NullValuePrompt = "مثل: غرفة مزدوجة 101"
        '
        'RoomFloorLabel
        '
        Me.ConfigureLabel(Me.RoomFloorLabel, "RoomFloorLabel", "الطابق :")
        Me.ConfigureEditor(Me.RoomFloor, "RoomFloor")
        Me.RoomFloor.Properties.Buttons.Clear()
        Me.RoomFloor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.RoomFloor.ToolTip = "اكتب الطابق أو اختره من الطوابق المسجلة"
        '
        'RoomCountLabel
        '
        Me.ConfigureLabel(Me.RoomCountLabel, "RoomCountLabel", "الأسرّة :")
        Me.ConfigureEditor(Me.RoomCount, "RoomCount")
        Me.RoomCount.Properties.Buttons.Clear()
        Me.RoomCount.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.RoomCount.Properties.IsFloatValue = False
        Me.RoomCount.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.RoomCount.Properties.MaxValue = New Decimal(New Integer() {10, 0, 0, 0})
        Me.RoomCount.Properties.MaskSettings.Set("mask", "d")
        Me.RoomCount.Properties.UseMaskAsDisplayFormat = True
        Me.RoomCount.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.RoomCount.ToolTip = "عدد أسرّة الغرفة (1 إلى 10)"
        '
        'ItemSarLabel
        '
        Me.ConfigureLabel(Me.ItemSarLabel, "ItemSarLabel", "سعر الليلة :")
        Me.ConfigureEditor(Me.ItemSar, "ItemSar")
        Me.ItemSar.Properties.NullValuePrompt = "0.000"
        Me.ItemSar.ToolTip = "سعر الليلة الواحدة؛ فاتورة الإيواء = الأيام × هذا السعر"
        '
        'HideItemLabel
        '
        Me.ConfigureLabel(Me.HideItemLabel, "HideItemLabel", "إخفاء الغرفة :")
        Me.HideItem.Name = "HideItem"
        Me.HideItem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HideItem.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.HideItem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HideItem.Properties.OnText = "مخفية"
        Me.HideItem.Properties.OffText = "ظاهرة"
        Me.HideItem.TabStop = False
        Me.HideItem.ToolTip = "الغرفة المخفية لا تظهر في اختيار الأصناف"
        '
        'ItemAlwasfLabel
        '
        Me.ConfigureLabel(Me.ItemAlwasfLabel, "ItemAlwasfLabel", "الوصف :")
        Me.ItemAlwasfLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.ItemAlwasf.Name = "ItemAlwasf"
        Me.ItemAlwasf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemAlwasf.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ItemAlwasf.Properties.NullValuePrompt = "مثل: سريران، حمام خاص، أكسجين مركزي"
        '
        'ItemNoteLabel
        '
        Me.ConfigureLabel(Me.ItemNoteLabel, "ItemNoteLabel", "ملاحظة :")
        Me.ItemNoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.ItemNote.Name = "ItemNote"
        Me.ItemNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemNote.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        '
        'Editors layout
        '
        Me.Editors.Controls.Add(Me.RoomNoLabel, 0, 0)
        Me.Editors.Controls.Add(Me.RoomNo, 1, 0)
        Me.Editors.Controls.Add(Me.ItemNameLabel, 2, 0)
        Me.Editors.Controls.Add(Me.ItemName, 3, 0)
        Me.Editors.Controls.Add(Me.RoomFloorLabel, 4, 0)
        Me.Editors.Controls.Add(Me.RoomFloor, 5, 0)
        Me.Editors.Controls.Add(Me.RoomCountLabel, 0, 1)
        Me.Editors.Controls.Add(Me.RoomCount, 1, 1)
        Me.Editors.Controls.Add(Me.ItemSarLabel, 2, 1)
        Me.Editors.Controls.Add(Me.ItemSar, 3, 1)
        Me.Editors.Controls.Add(Me.HideItemLabel, 4, 1)
        Me.Editors.Controls.Add(Me.HideItem, 5, 1)
        Me.Editors.Controls.Add(Me.ItemAlwasfLabel, 0, 2)
        Me.Editors.Controls.Add(Me.ItemAlwasf, 1, 2)
        Me.Editors.SetColumnSpan(Me.ItemAlwasf, 3)
        Me.Editors.Controls.Add(Me.ItemNoteLabel, 4, 2)
        Me.Editors.Controls.Add(Me.ItemNote, 5, 2)
        '
        'RoomCareTypeLabel
        '
        Me.ConfigureLabel(Me.RoomCareTypeLabel, "RoomCareTypeLabel", "نوع الإيواء :")
        Me.ConfigureEditor(Me.RoomCareType, "RoomCareType")
        Me.RoomCareType.Tag = "index"
        Me.RoomCareType.Properties.Buttons.Clear()
        Me.RoomCareType.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.RoomCareType.Properties.Items.AddRange(New Object() {"غرفة عادية (باليوم)", "سرير (بالساعة)", "VIP (باليوم)", "عناية أطفال (باليوم)", "عناية كبار (باليوم)"})
        Me.RoomCareType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.RoomCareType.SelectedIndex = 0
        Me.RoomCareType.ToolTip = "نوع الإيواء يحدد وحدة سعر الغرفة: السرير بالساعة وكل ما عداه باليوم كما كان"
        '
        'RoomCareHintLabel
        '
        Me.RoomCareHintLabel.Name = "RoomCareHintLabel"
        Me.RoomCareHintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RoomCareHintLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.RoomCareHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.RoomCareHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RoomCareHintLabel.Appearance.Options.UseTextOptions = True
        Me.RoomCareHintLabel.Text = "سعر الليلة يُستعمل كما هو؛ الخدمات المرفقة أدناه تُحسب باليوم."
        '
        'Editors row 4
        '
        Me.Editors.Controls.Add(Me.RoomCareTypeLabel, 0, 3)
        Me.Editors.Controls.Add(Me.RoomCareType, 1, 3)
        Me.Editors.Controls.Add(Me.RoomCareHintLabel, 2, 3)
        Me.Editors.SetColumnSpan(Me.RoomCareHintLabel, 4)
        Me.EditorsGroup.Controls.Add(Me.Editors)
        '
        'AttachedGroup
        '
        Me.ConfigureGroup(Me.AttachedGroup, "AttachedGroup", "خدمات تُضاف تلقائيًا مع الإيواء (لكل يوم)")
        Me.AttachedGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.AttachedGroup.Height = 138
        '
        'AttachedBar
        '
        Me.AttachedBar.Name = "AttachedBar"
        Me.AttachedBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.AttachedBar.Height = 45
        Me.AttachedBar.Padding = New System.Windows.Forms.Padding(4)
        Me.AttachedBar.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.AttachedBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AttachedBar.WrapContents = False
        '
        'BtnAttachedAdd
        '
        Me.ConfigureCommand(Me.BtnAttachedAdd, "BtnAttachedAdd", "إضافة خدمة", "اختيار خدمة من خدمات المستشفى لتُضاف تلقائيًا إلى فاتورة إيواء هذه الغرفة لكل يوم", _
                            "AddSvg", res, 120)
        '
        'BtnAttachedDelete
        '
        Me.ConfigureCommand(Me.BtnAttachedDelete, "BtnAttachedDelete", "حذف الخدمة", "إزالة الخدمة المحددة من قائمة هذه الغرفة (Del)", "DeleteSvg", _
                            res, 120)
        '
        'AttachedBar
        '
        Me.AttachedBar.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnAttachedAdd, Me.BtnAttachedDelete})
        '
        'AttachedGrid
        '
        Me.AttachedGrid.Name = "AttachedGrid"
        Me.AttachedGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AttachedGrid.MainView = Me.AttachedView
        Me.AttachedGrid.ViewCollection.Add(Me.AttachedView)
        Me.AttachedGrid.RepositoryItems.Add(Me.QtySpin)
        Me.AttachedGrid.TabStop = False
        '
        'QtySpin
        '
        Me.QtySpin.Name = "QtySpin"
        Me.QtySpin.IsFloatValue = True
        Me.QtySpin.MinValue = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.QtySpin.MaxValue = New Decimal(New Integer() {999999999, 0, 0, 0})
        Me.QtySpin.EditMask = "N3"
        Me.QtySpin.UseMaskAsDisplayFormat = True
        '
        'AttachedView
        '
        Me.AttachedView.Name = "AttachedView"
        Me.AttachedView.GridControl = Me.AttachedGrid
        Me.AttachedView.OptionsBehavior.Editable = True
        Me.AttachedView.OptionsView.ShowGroupPanel = False
        Me.AttachedView.OptionsView.ShowIndicator = False
        Me.AttachedView.OptionsView.ColumnAutoWidth = True
        Me.AttachedView.OptionsCustomization.AllowGroup = False
        Me.AttachedView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.AttachedView.RowHeight = 28
        '
        'Attached-service columns; only the quantity is editable
        '
        Me.ConfigureColumn(Me.colAttachedName, "colAttachedName", "ServiceItemName", "الخدمة", 0, 300)
        Me.ConfigureColumn(Me.colAttachedQty, "colAttachedQty", "QtyPerDay", "الكمية لليوم", 1, 110)
        Me.colAttachedQty.ColumnEdit = Me.QtySpin
        Me.colAttachedQty.OptionsColumn.AllowFocus = True
        Me.colAttachedQty.OptionsColumn.ReadOnly = False
        Me.ConfigureHiddenColumn(Me.colAttachedItemID, "colAttachedItemID", "ServiceItemID", "رقم الخدمة")
        Me.AttachedView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAttachedName, Me.colAttachedQty, Me.colAttachedItemID})
        '
        'AttachedGroup layout
        '
        Me.AttachedGroup.Controls.Add(Me.AttachedGrid)
        Me.AttachedGroup.Controls.Add(Me.AttachedBar)
        '
        'StatusMemo
        '
        Me.StatusMemo.Name = "StatusMemo"
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 30
        '
        'ItemID
        '
        Me.ConfigureHidden(Me.ItemID, "ItemID")
        Me.ItemID.Properties.ReadOnly = True
        '
        'RoomType
        '
        Me.RoomType.Name = "RoomType"
        Me.RoomType.Tag = "index"
        Me.RoomType.Properties.Buttons.Clear()
        Me.RoomType.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.RoomType.Properties.Items.AddRange(New Object() {"غرفة مفردة (Single Item)", "غرفة زوجية(Double Item)", "غرفة مزدوجة (Twin Item)", "غرفة ثلاثية (Triple Item)", "غرفة رباعية (Quad Item)", "غرفة عائلية (Family Item)", "جناح خاص (Suite)", "غرفة ديلوكس (Deluxe Item)", "غرفة استوديو (Studio Item)", "غرف ذوي الاحتياجات الخاصة (Accessible Item)", "غرفة مطلة على البحر/المدينة (Sea View / City View)"})
        Me.RoomType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'RoomStatus
        '
        Me.RoomStatus.Name = "RoomStatus"
        Me.RoomStatus.Tag = "index"
        Me.RoomStatus.Properties.Buttons.Clear()
        Me.RoomStatus.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.RoomStatus.Properties.Items.AddRange(New Object() {"كل الحالات", "متـاحـة", "حجز مبدئي", "محـجـوزة", "قيد التنظيف", "تحت الصيانة", "خارج الخدمة"})
        Me.RoomStatus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ItemSarJ
        '
        Me.ConfigureHidden(Me.ItemSarJ, "ItemSarJ")
        '
        'ItemGroup
        '
        Me.ItemGroup.Name = "ItemGroup"
        Me.ItemGroup.Properties.Buttons.Clear()
        Me.ItemGroup.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        '
        'ItemAltasnef
        '
        Me.ItemAltasnef.Name = "ItemAltasnef"
        Me.ItemAltasnef.Properties.Buttons.Clear()
        Me.ItemAltasnef.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        '
        'ItemType
        '
        Me.ItemType.Name = "ItemType"
        Me.ItemType.Text = "ItemType"
        '
        'Del
        '
        Me.Del.Name = "Del"
        Me.Del.Text = "Del"
        '
        'ItemFullName
        '
        Me.ItemFullName.Name = "ItemFullName"
        Me.ItemFullName.Text = "ItemFullName"
        '
        'IsRoom
        '
        Me.IsRoom.Name = "IsRoom"
        Me.IsRoom.Text = "IsRoom"
        '
        'SaveUser
        '
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Text = "SaveUser"
        '
        'SaveTime
        '
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Text = "SaveTime"
        '
        'SaveDate
        '
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Text = "SaveDate"
        '
        'HiddenFields contents
        '
        Me.HiddenFields.Controls.AddRange(New System.Windows.Forms.Control() {Me.ItemID, Me.RoomType, Me.RoomStatus, Me.ItemSarJ, Me.ItemGroup, Me.ItemAltasnef, Me.ItemType, Me.Del, Me.ItemFullName, Me.IsRoom, Me.SaveUser, Me.SaveTime, Me.SaveDate})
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
        Me.RegisterTitle.Text = "الغرف"
        '
        'GridControl1
        '
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.Add(Me.GridView1)
        Me.GridControl1.RepositoryItems.Add(Me.StatusMemo)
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
        Me.GridView1.OptionsView.RowAutoHeight = True
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.RowHeight = 28
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.GridView1.OptionsFind.FindNullPrompt = "بحث بالغرفة أو الطابق أو المريض المقيم"
        Me.GridView1.OptionsFind.ShowClearButton = True
        Me.GridView1.OptionsFind.ShowFindButton = False
        For Each item As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.GridView1.Appearance.HeaderPanel, Me.GridView1.Appearance.Row}
            item.Options.UseTextOptions = True
            item.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            item.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        '
        'grid columns
        '
        Me.ConfigureColumn(Me.colRoomNo, "colRoomNo", "RoomNo", "رقم الغرفة", 0, 85)
        Me.ConfigureColumn(Me.colItemName, "colItemName", "ItemName", "الغرفة", 1, 170)
        Me.ConfigureColumn(Me.colRoomFloor, "colRoomFloor", "RoomFloor", "الطابق", 2, 80)
        Me.ConfigureColumn(Me.colRoomCount, "colRoomCount", "RoomCount", "الأسرّة", 3, 65)
        Me.ConfigureColumn(Me.colOccupied, "colOccupied", "Occupied", "المشغولة", 4, 70)
        Me.ConfigureColumn(Me.colFree, "colFree", "FreeBeds", "الشاغرة", 5, 65)
        Me.ConfigureColumn(Me.colItemSar, "colItemSar", "ItemSar", "سعر الليلة", 6, 95)
        Me.ConfigureColumn(Me.colStatus, "colStatus", "Status", "المقيمون الآن (القسم | السرير : المريض)", 7, 280)
        Me.colStatus.ColumnEdit = Me.StatusMemo
        Me.colStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ConfigureColumn(Me.colItemAlwasf, "colItemAlwasf", "ItemAlwasf", "الوصف", 8, 150)
        Me.ConfigureHiddenColumn(Me.colItemID, "colItemID", "ItemID", "رقم الصنف")
        Me.ConfigureHiddenColumn(Me.colItemSarJ, "colItemSarJ", "ItemSarJ", "السعر الثاني")
        Me.ConfigureHiddenColumn(Me.colRoomTypeName, "colRoomTypeName", "RoomTypeName", "نوع الغرفة")
        Me.ConfigureHiddenColumn(Me.colItemGroup, "colItemGroup", "ItemGroup", "المجموعة")
        Me.ConfigureHiddenColumn(Me.colItemAltasnef, "colItemAltasnef", "ItemAltasnef", "التصنيف")
        Me.ConfigureHiddenColumn(Me.colItemNote, "colItemNote", "ItemNote", "ملاحظة")
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colRoomNo, Me.colItemName, Me.colRoomFloor, Me.colRoomCount, Me.colOccupied, Me.colFree, Me.colItemSar, Me.colStatus, Me.colItemAlwasf, Me.colItemID, Me.colItemSarJ, Me.colRoomTypeName, Me.colItemGroup, Me.colItemAltasnef, Me.colItemNote})
        '
        'Body layout
        '
        Me.Body.Controls.Add(Me.GridControl1)
        Me.Body.Controls.Add(Me.RegisterTitle)
        Me.Body.Controls.Add(Me.AttachedGroup)
        Me.Body.Controls.Add(Me.EditorsGroup)
        Me.Body.Controls.Add(Me.HiddenFields)
        '
        'BtnSave
        '
        Me.ConfigureCommand(Me.BtnSave, "BtnSave", "تخزين", "تخزين الغرفة (F10)", "SaveSvg", res, 96)
        Me.BtnSave.TabStop = True
        '
        'BtnNew
        '
        Me.ConfigureCommand(Me.BtnNew, "BtnNew", "جديد", "غرفة جديدة (F1)", "NewSvg", res, 96)
        '
        'BtnDelete
        '
        Me.ConfigureCommand(Me.BtnDelete, "BtnDelete", "حذف", "حذف الغرفة المحددة (F11)؛ لا تُحذف غرفة لها حركة أو فيها مقيمون", "DeleteSvg", _
                            res, 96)
        '
        'BtnPrint
        '
        Me.ConfigureCommand(Me.BtnPrint, "BtnPrint", "طباعة", "معاينة وطباعة قائمة الغرف (F12)", "PrintSvg", res, 96)
        '
        'BtnPick (hidden until the form opens in picker mode)
        '
        Me.ConfigureCommand(Me.BtnPick, "BtnPick", "اختيار", "اختيار الغرفة المحددة (Enter)", "PickSvg", res, 96)
        Me.BtnPick.Visible = False
        '
        'Commands
        '
        Me.ConfigureRailTable(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.BtnPick, Me.BtnSave, Me.BtnNew, Me.BtnDelete, Me.BtnPrint}, New System.Windows.Forms.Control() {})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        '
        'FrmHospitalRoom
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 640)
        Me.MinimumSize = New System.Drawing.Size(960, 600)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmHospitalRoom"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "إدارة الغرف"
        Me.Text = "المستشفى | الغرف والأسرّة"
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemSarJ.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        CType(Me.StatusMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QtySpin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AttachedView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AttachedGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AttachedBar.ResumeLayout(False)
        Me.AttachedGroup.ResumeLayout(False)
        CType(Me.AttachedGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomCareType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAlwasf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HideItem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomFloor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RoomNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RoomFloorLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomFloor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents RoomCountLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomCount As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents ItemSarLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemSar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HideItemLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HideItem As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents ItemAlwasfLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemAlwasf As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ItemNoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents RoomCareTypeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoomCareType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents RoomCareHintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AttachedGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents AttachedBar As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnAttachedAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAttachedDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AttachedGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents AttachedView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colAttachedName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttachedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttachedItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents QtySpin As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents RegisterTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colRoomNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRoomFloor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRoomCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOccupied As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFree As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlwasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSarJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRoomTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RoomType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents RoomStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemSarJ As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemAltasnef As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemFullName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IsRoom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPick As DevExpress.XtraEditors.SimpleButton
End Class
