Partial Public Class FrmSlabEditor
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CommandsResources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSlabEditor))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.PackCaption = New DevExpress.XtraEditors.LabelControl()
        Me.PackEditor = New DevExpress.XtraEditors.TextEdit()
        Me.UnitCaption = New DevExpress.XtraEditors.LabelControl()
        Me.UnitEditor = New DevExpress.XtraEditors.TextEdit()
        Me.BarcodeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.BarcodeEditor = New DevExpress.XtraEditors.TextEdit()
        Me.CountEditor = New DevExpress.XtraEditors.SpinEdit()
        Me.LengthEditor = New DevExpress.XtraEditors.TextEdit()
        Me.WidthEditor = New DevExpress.XtraEditors.TextEdit()
        Me.DimensionsStrip = New System.Windows.Forms.TableLayoutPanel()
        Me.LengthGroup = New DevExpress.XtraEditors.GroupControl()
        Me.WidthGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ThicknessGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CountGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PackStatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ShowSoldEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.BarcodeIDEditor = New DevExpress.XtraEditors.TextEdit()
        Me.UnitIDEditor = New DevExpress.XtraEditors.TextEdit()
        Me.SaleEditor = New DevExpress.XtraEditors.TextEdit()
        Me.ThicknessEditor = New DevExpress.XtraEditors.TextEdit()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.SlabView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colBarcodeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlhozma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colArea = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBarcodeSaleStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSubPackCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPrintBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PrintLabelRepository = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.PrintLabelButton = New DevExpress.XtraEditors.Controls.EditorButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAddDimensions = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewPack = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeletePack = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintPack = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnItemStatement = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSubPack = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        Me.DimensionsStrip.SuspendLayout()
        CType(Me.LengthGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LengthGroup.SuspendLayout()
        CType(Me.WidthGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WidthGroup.SuspendLayout()
        CType(Me.ThicknessGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ThicknessGroup.SuspendLayout()
        CType(Me.CountGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CountGroup.SuspendLayout()
        CType(Me.PackEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarcodeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CountEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LengthEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WidthEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowSoldEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HiddenFields.SuspendLayout()
        CType(Me.BarcodeIDEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitIDEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaleEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ThicknessEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SlabView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrintLabelRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = DialogCaption
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "كل سطر في القائمة لوح واحد بباركوده. اكتب الطول ثم Enter، والعرض والارتفاع والعدد بالطريقة نفسها؛ Enter الأخير يضيف اللوح إلى الحزمة ويعود إلى الطول."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Name = "EditorsGroup"
        Me.EditorsGroup.Text = "بيانات اللوح"
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 198
        Me.EditorsGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.EditorsGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.EditorsGroup.AppearanceCaption.Options.UseFont = True
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(4, 2, 4, 0)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 5
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 62.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'PackCaption
        '
        Me.PackCaption.Name = "PackCaption"
        Me.PackCaption.Text = "الحزمة :"
        Me.PackCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PackCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PackCaption.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PackCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PackCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PackCaption.Appearance.Options.UseTextOptions = True
        '
        'PackEditor
        '
        Me.PackEditor.Name = "PackEditor"
        Me.PackEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PackEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PackEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PackEditor.TabIndex = 4
        Me.PackEditor.ToolTip = "رقم الحزمة الحالية. اتركه فارغًا ليولَّد رقم حزمة جديدة عند أول إضافة."
        Me.PackEditor.Properties.AutoHeight = False
        Me.PackEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PackEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.PackEditor.Properties.NullValuePrompt = "تُولَّد عند أول إضافة"
        '
        'UnitCaption
        '
        Me.UnitCaption.Name = "UnitCaption"
        Me.UnitCaption.Text = "الوحدة :"
        Me.UnitCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.UnitCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnitCaption.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UnitCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.UnitCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitCaption.Appearance.Options.UseTextOptions = True
        '
        'UnitEditor
        '
        Me.UnitEditor.Name = "UnitEditor"
        Me.UnitEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnitEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UnitEditor.TabStop = False
        Me.UnitEditor.ToolTip = "الوحدة الافتراضية للصنف"
        Me.UnitEditor.Properties.AutoHeight = False
        Me.UnitEditor.Properties.ReadOnly = True
        Me.UnitEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitEditor.Properties.Appearance.Options.UseTextOptions = True
        '
        'BarcodeCaption
        '
        Me.BarcodeCaption.Name = "BarcodeCaption"
        Me.BarcodeCaption.Text = "الباركود :"
        Me.BarcodeCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.BarcodeCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BarcodeCaption.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BarcodeCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.BarcodeCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BarcodeCaption.Appearance.Options.UseTextOptions = True
        '
        'BarcodeEditor
        '
        Me.BarcodeEditor.Name = "BarcodeEditor"
        Me.BarcodeEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BarcodeEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BarcodeEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BarcodeEditor.TabIndex = 5
        Me.BarcodeEditor.ToolTip = "باركود اللوح. يولَّد تلقائيًا عند «إضافة الأبعاد»، ويمكن كتابته يدويًا ثم «حفظ»."
        Me.BarcodeEditor.Properties.AutoHeight = False
        Me.BarcodeEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BarcodeEditor.Properties.Appearance.Options.UseTextOptions = True
        '
        'CountEditor
        '
        Me.CountEditor.Name = "CountEditor"
        Me.CountEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CountEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CountEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CountEditor.TabIndex = 3
        Me.CountEditor.ToolTip = "عدد الألواح بهذه الأبعاد. Enter يضيفها مباشرة."
        Me.CountEditor.EditValue = 1D
        Me.CountEditor.Properties.AutoHeight = False
        CType(Me.CountEditor.Properties.Buttons, System.Collections.CollectionBase).Clear()
        Me.CountEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CountEditor.Properties.IsFloatValue = False
        Me.CountEditor.Properties.MinValue = 1D
        Me.CountEditor.Properties.MaxValue = 500D
        Me.CountEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CountEditor.Properties.Appearance.Options.UseTextOptions = True
        '
        'LengthEditor
        '
        Me.LengthEditor.Name = "LengthEditor"
        Me.LengthEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LengthEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LengthEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LengthEditor.TabIndex = 0
        Me.LengthEditor.ToolTip = "طول اللوح بالمتر. قيمة أكبر من 10 تُعد سنتيمترًا وتُحوَّل إلى المتر."
        Me.LengthEditor.Properties.AutoHeight = False
        Me.LengthEditor.Properties.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.NumericMaskManager))
        Me.LengthEditor.Properties.MaskSettings.Set("mask", "f2")
        Me.LengthEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LengthEditor.Properties.Appearance.Options.UseTextOptions = True
        '
        'ThicknessEditor
        '
        Me.ThicknessEditor.Name = "ThicknessEditor"
        Me.ThicknessEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ThicknessEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ThicknessEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ThicknessEditor.TabIndex = 2
        Me.ThicknessEditor.Enabled = False
        Me.ThicknessEditor.TabStop = False
        Me.ThicknessEditor.ToolTip = "ارتفاع (سمك) اللوح بالسنتيمتر، مثل 2. اتركه فارغًا إن لم يلزم."
        Me.ThicknessEditor.Properties.AutoHeight = False
        Me.ThicknessEditor.Properties.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.NumericMaskManager))
        Me.ThicknessEditor.Properties.MaskSettings.Set("mask", "f2")
        Me.ThicknessEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ThicknessEditor.Properties.Appearance.Options.UseTextOptions = True
        '
        'WidthEditor
        '
        Me.WidthEditor.Name = "WidthEditor"
        Me.WidthEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WidthEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.WidthEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WidthEditor.TabIndex = 1
        Me.WidthEditor.ToolTip = "عرض اللوح بالمتر. قيمة أكبر من 10 تُعد سنتيمترًا وتُحوَّل إلى المتر."
        Me.WidthEditor.Properties.AutoHeight = False
        Me.WidthEditor.Properties.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.NumericMaskManager))
        Me.WidthEditor.Properties.MaskSettings.Set("mask", "f2")
        Me.WidthEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WidthEditor.Properties.Appearance.Options.UseTextOptions = True
        '
        'DimensionsStrip
        '
        Me.DimensionsStrip.Name = "DimensionsStrip"
        Me.DimensionsStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DimensionsStrip.Margin = New System.Windows.Forms.Padding(0)
        Me.DimensionsStrip.ColumnCount = 4
        Me.DimensionsStrip.RowCount = 1
        Me.DimensionsStrip.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.DimensionsStrip.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.DimensionsStrip.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.DimensionsStrip.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.DimensionsStrip.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LengthGroup
        '
        Me.LengthGroup.Name = "LengthGroup"
        Me.LengthGroup.Text = "الطول (م)"
        Me.LengthGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LengthGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LengthGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.LengthGroup.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LengthGroup.AppearanceCaption.Options.UseTextOptions = True
        Me.LengthGroup.Controls.Add(Me.LengthEditor)
        '
        'WidthGroup
        '
        Me.WidthGroup.Name = "WidthGroup"
        Me.WidthGroup.Text = "العرض (م)"
        Me.WidthGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WidthGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WidthGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.WidthGroup.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WidthGroup.AppearanceCaption.Options.UseTextOptions = True
        Me.WidthGroup.Controls.Add(Me.WidthEditor)
        '
        'ThicknessGroup
        '
        Me.ThicknessGroup.Name = "ThicknessGroup"
        Me.ThicknessGroup.Text = "الارتفاع (سم)"
        Me.ThicknessGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ThicknessGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ThicknessGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.ThicknessGroup.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ThicknessGroup.AppearanceCaption.Options.UseTextOptions = True
        Me.ThicknessGroup.Controls.Add(Me.ThicknessEditor)
        '
        'CountGroup
        '
        Me.CountGroup.Name = "CountGroup"
        Me.CountGroup.Text = "العدد"
        Me.CountGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CountGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CountGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.CountGroup.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CountGroup.AppearanceCaption.Options.UseTextOptions = True
        Me.CountGroup.Controls.Add(Me.CountEditor)
        Me.DimensionsStrip.Controls.Add(Me.LengthGroup, 0, 0)
        Me.DimensionsStrip.Controls.Add(Me.WidthGroup, 1, 0)
        Me.DimensionsStrip.Controls.Add(Me.ThicknessGroup, 2, 0)
        Me.DimensionsStrip.Controls.Add(Me.CountGroup, 3, 0)
        '
        'PackStatusLabel
        '
        Me.PackStatusLabel.Name = "PackStatusLabel"
        Me.PackStatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PackStatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PackStatusLabel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PackStatusLabel.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.PackStatusLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.PackStatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PackStatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.PackStatusLabel.Appearance.Options.UseTextOptions = True
        Me.PackStatusLabel.Text = NewPackText
        '
        'ShowSoldEditor
        '
        Me.ShowSoldEditor.Name = "ShowSoldEditor"
        Me.ShowSoldEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowSoldEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ShowSoldEditor.TabIndex = 6
        Me.ShowSoldEditor.ToolTip = "عرض الألواح المباعة في القائمة أيضًا"
        Me.ShowSoldEditor.Properties.AutoHeight = False
        Me.ShowSoldEditor.Properties.Caption = "إظهار الألواح المباعة"
        '
        'Editors (تخطيط اللوحة)
        '
        Me.Editors.Controls.Add(Me.PackCaption, 0, 0)
        Me.Editors.Controls.Add(Me.PackEditor, 1, 0)
        Me.Editors.Controls.Add(Me.UnitCaption, 2, 0)
        Me.Editors.Controls.Add(Me.UnitEditor, 3, 0)
        Me.Editors.Controls.Add(Me.BarcodeCaption, 0, 1)
        Me.Editors.Controls.Add(Me.BarcodeEditor, 1, 1)
        Me.Editors.Controls.Add(Me.ShowSoldEditor, 3, 1)
        Me.Editors.Controls.Add(Me.DimensionsStrip, 0, 2)
        Me.Editors.SetColumnSpan(Me.DimensionsStrip, 4)
        Me.Editors.Controls.Add(Me.PackStatusLabel, 0, 3)
        Me.Editors.SetColumnSpan(Me.PackStatusLabel, 4)
        Me.EditorsGroup.Controls.Add(Me.Editors)
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 0
        '
        'BarcodeIDEditor
        '
        Me.BarcodeIDEditor.Name = "BarcodeIDEditor"
        Me.BarcodeIDEditor.TabStop = False
        Me.BarcodeIDEditor.Text = "0"
        '
        'UnitIDEditor
        '
        Me.UnitIDEditor.Name = "UnitIDEditor"
        Me.UnitIDEditor.TabStop = False
        Me.UnitIDEditor.Text = "0"
        '
        'SaleEditor
        '
        Me.SaleEditor.Name = "SaleEditor"
        Me.SaleEditor.TabStop = False
        Me.SaleEditor.Text = "0"
        Me.HiddenFields.Controls.Add(Me.BarcodeIDEditor)
        Me.HiddenFields.Controls.Add(Me.UnitIDEditor)
        Me.HiddenFields.Controls.Add(Me.SaleEditor)
        '
        'PrintLabelButton
        '
        Me.PrintLabelButton.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph
        Me.PrintLabelButton.ImageOptions.SvgImage = LoadSvg(CommandsResources, "PrintSvg")
        Me.PrintLabelButton.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.PrintLabelButton.ToolTip = "طباعة ملصق هذا اللوح"
        '
        'PrintLabelRepository
        '
        Me.PrintLabelRepository.Name = "PrintLabelRepository"
        Me.PrintLabelRepository.AutoHeight = False
        Me.PrintLabelRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CType(Me.PrintLabelRepository.Buttons, System.Collections.CollectionBase).Clear()
        Me.PrintLabelRepository.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {Me.PrintLabelButton})
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.MainView = Me.SlabView
        Me.Grid.TabIndex = 6
        Me.Grid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.PrintLabelRepository})
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.SlabView})
        '
        'SlabView
        '
        Me.SlabView.Name = "SlabView"
        Me.SlabView.GridControl = Me.Grid
        Me.SlabView.RowHeight = 26
        Me.SlabView.OptionsBehavior.Editable = False
        Me.SlabView.OptionsBehavior.AutoExpandAllGroups = True
        Me.SlabView.OptionsView.ShowGroupPanel = False
        Me.SlabView.OptionsView.ShowIndicator = False
        Me.SlabView.OptionsView.ColumnAutoWidth = True
        Me.SlabView.OptionsSelection.MultiSelect = True
        Me.SlabView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.SlabView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.SlabView.OptionsCustomization.AllowGroup = False
        Me.SlabView.OptionsFind.AlwaysVisible = True
        Me.SlabView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.SlabView.OptionsFind.FindNullPrompt = "ابحث بالباركود أو رقم الحزمة..."
        Me.SlabView.OptionsFind.ShowFindButton = False
        Me.SlabView.OptionsFind.FindFilterColumns = "ItemBarcode;Alhozma"
        Me.SlabView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SlabView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SlabView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.SlabView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SlabView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SlabView.Appearance.Row.Options.UseTextOptions = True
        Me.SlabView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colBarcodeID, Me.colAlhozma, Me.colItemBarcode, Me.colAltol, Me.colAlard, Me.colArea, Me.colBarcodeSaleStatus, Me.colSubPackCode, Me.colPrintBarcode})
        '
        'colBarcodeID
        '
        Me.colBarcodeID.Name = "colBarcodeID"
        Me.colBarcodeID.FieldName = "BarcodeID"
        Me.colBarcodeID.Caption = "رقم السجل"
        Me.colBarcodeID.Visible = False
        Me.colBarcodeID.OptionsColumn.ShowInCustomizationForm = False
        Me.colBarcodeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBarcodeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBarcodeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colBarcodeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBarcodeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBarcodeID.AppearanceCell.Options.UseTextOptions = True
        '
        'colAlhozma
        '
        Me.colAlhozma.Name = "colAlhozma"
        Me.colAlhozma.FieldName = "Alhozma"
        Me.colAlhozma.Caption = "الحزمة"
        Me.colAlhozma.Visible = True
        Me.colAlhozma.VisibleIndex = 0
        Me.colAlhozma.Width = 120
        Me.colAlhozma.MinWidth = 90
        Me.colAlhozma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlhozma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlhozma.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlhozma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlhozma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlhozma.AppearanceCell.Options.UseTextOptions = True
        '
        'colItemBarcode
        '
        Me.colItemBarcode.Name = "colItemBarcode"
        Me.colItemBarcode.FieldName = "ItemBarcode"
        Me.colItemBarcode.Caption = "الباركود"
        Me.colItemBarcode.Visible = True
        Me.colItemBarcode.VisibleIndex = 1
        Me.colItemBarcode.Width = 190
        Me.colItemBarcode.MinWidth = 140
        Me.colItemBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBarcode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBarcode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBarcode.AppearanceCell.Options.UseTextOptions = True
        '
        'colAltol
        '
        Me.colAltol.Name = "colAltol"
        Me.colAltol.FieldName = "Altol"
        Me.colAltol.Caption = "الطول (م)"
        Me.colAltol.Visible = True
        Me.colAltol.VisibleIndex = 2
        Me.colAltol.Width = 100
        Me.colAltol.MinWidth = 80
        Me.colAltol.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colAltol.DisplayFormat.FormatString = "0.###"
        Me.colAltol.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAltol.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAltol.AppearanceHeader.Options.UseTextOptions = True
        Me.colAltol.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAltol.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAltol.AppearanceCell.Options.UseTextOptions = True
        '
        'colAlard
        '
        Me.colAlard.Name = "colAlard"
        Me.colAlard.FieldName = "Alard"
        Me.colAlard.Caption = "العرض (م)"
        Me.colAlard.Visible = True
        Me.colAlard.VisibleIndex = 3
        Me.colAlard.Width = 100
        Me.colAlard.MinWidth = 80
        Me.colAlard.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colAlard.DisplayFormat.FormatString = "0.###"
        Me.colAlard.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlard.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlard.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlard.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlard.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlard.AppearanceCell.Options.UseTextOptions = True
        '
        'colArea
        '
        Me.colArea.Name = "colArea"
        Me.colArea.FieldName = "AreaSquareMeters"
        Me.colArea.Caption = "المساحة (م²)"
        Me.colArea.Visible = True
        Me.colArea.VisibleIndex = 4
        Me.colArea.Width = 110
        Me.colArea.MinWidth = 90
        Me.colArea.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colArea.DisplayFormat.FormatString = "0.000"
        Me.colArea.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colArea.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colArea.AppearanceHeader.Options.UseTextOptions = True
        Me.colArea.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colArea.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colArea.AppearanceCell.Options.UseTextOptions = True
        '
        'colBarcodeSaleStatus
        '
        Me.colBarcodeSaleStatus.Name = "colBarcodeSaleStatus"
        Me.colBarcodeSaleStatus.FieldName = "BarcodeSaleStatus"
        Me.colBarcodeSaleStatus.Caption = "الحالة"
        Me.colBarcodeSaleStatus.Visible = True
        Me.colBarcodeSaleStatus.VisibleIndex = 5
        Me.colBarcodeSaleStatus.Width = 100
        Me.colBarcodeSaleStatus.MinWidth = 80
        Me.colBarcodeSaleStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBarcodeSaleStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBarcodeSaleStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colBarcodeSaleStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBarcodeSaleStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBarcodeSaleStatus.AppearanceCell.Options.UseTextOptions = True
        '
        'colSubPackCode
        '
        Me.colSubPackCode.Name = "colSubPackCode"
        Me.colSubPackCode.FieldName = "SubPackCode"
        Me.colSubPackCode.Caption = "حزمة فرعية"
        Me.colSubPackCode.ToolTip = "ألواح الحزمة الفرعية الواحدة تُباع معًا"
        Me.colSubPackCode.Visible = True
        Me.colSubPackCode.VisibleIndex = 6
        Me.colSubPackCode.Width = 100
        Me.colSubPackCode.MinWidth = 80
        Me.colSubPackCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSubPackCode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSubPackCode.AppearanceHeader.Options.UseTextOptions = True
        Me.colSubPackCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSubPackCode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSubPackCode.AppearanceCell.Options.UseTextOptions = True
        '
        'colPrintBarcode
        '
        Me.colPrintBarcode.Name = "colPrintBarcode"
        Me.colPrintBarcode.Caption = "ملصق"
        Me.colPrintBarcode.ToolTip = "طباعة ملصق اللوح"
        Me.colPrintBarcode.ColumnEdit = Me.PrintLabelRepository
        Me.colPrintBarcode.Visible = True
        Me.colPrintBarcode.VisibleIndex = 7
        Me.colPrintBarcode.Width = 70
        Me.colPrintBarcode.MinWidth = 60
        Me.colPrintBarcode.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        Me.colPrintBarcode.OptionsColumn.AllowShowHide = False
        Me.colPrintBarcode.OptionsFilter.AllowFilter = False
        Me.colPrintBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrintBarcode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPrintBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colPrintBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrintBarcode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPrintBarcode.AppearanceCell.Options.UseTextOptions = True
        '
        'Body
        '
        Me.Body.Controls.Add(Me.Grid)
        Me.Body.Controls.Add(Me.EditorsGroup)
        Me.Body.Controls.Add(Me.HiddenFields)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر لوحًا بالنقر مرتين لتعديله، أو اكتب الأبعاد ثم «إضافة الأبعاد»."
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnAddDimensions
        '
        Me.BtnAddDimensions.Name = "BtnAddDimensions"
        Me.BtnAddDimensions.AccessibleName = "إضافة الأبعاد"
        Me.BtnAddDimensions.Text = "إضافة الأبعاد"
        Me.BtnAddDimensions.ToolTip = "إضافة ألواح بالطول والعرض والعدد إلى الحزمة الحالية، أو إلى حزمة جديدة إن كانت فارغة"
        Me.BtnAddDimensions.Size = New System.Drawing.Size(96, 41)
        Me.BtnAddDimensions.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAddDimensions.TabIndex = 7
        Me.BtnAddDimensions.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddDimensions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAddDimensions.Appearance.Options.UseFont = True
        Me.BtnAddDimensions.ImageOptions.SvgImage = LoadSvg(CommandsResources, "AddSvg")
        Me.BtnAddDimensions.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddDimensions.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnSave
        '
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.AccessibleName = "حفظ"
        Me.BtnSave.Text = "حفظ"
        Me.BtnSave.ToolTip = "حفظ تعديل اللوح المختار، أو باركود مكتوب يدويًا في الحزمة الحالية"
        Me.BtnSave.Size = New System.Drawing.Size(96, 41)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSave.Appearance.Options.UseFont = True
        Me.BtnSave.ImageOptions.SvgImage = LoadSvg(CommandsResources, "SaveSvg")
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnNew
        '
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.AccessibleName = "جديد"
        Me.BtnNew.Text = "جديد"
        Me.BtnNew.ToolTip = "تفريغ الخانات للوح جديد في الحزمة نفسها"
        Me.BtnNew.Size = New System.Drawing.Size(96, 41)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNew.TabIndex = 9
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNew.Appearance.Options.UseFont = True
        Me.BtnNew.ImageOptions.SvgImage = LoadSvg(CommandsResources, "NewSvg")
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnNewPack
        '
        Me.BtnNewPack.Name = "BtnNewPack"
        Me.BtnNewPack.AccessibleName = "حزمة جديدة"
        Me.BtnNewPack.Text = "حزمة جديدة"
        Me.BtnNewPack.ToolTip = "بدء حزمة جديدة؛ يولَّد رقمها عند أول «إضافة الأبعاد»"
        Me.BtnNewPack.Size = New System.Drawing.Size(96, 41)
        Me.BtnNewPack.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNewPack.TabIndex = 10
        Me.BtnNewPack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewPack.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNewPack.Appearance.Options.UseFont = True
        Me.BtnNewPack.ImageOptions.SvgImage = LoadSvg(CommandsResources, "NewPackSvg")
        Me.BtnNewPack.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNewPack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnDelete
        '
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.AccessibleName = "حذف اللوح"
        Me.BtnDelete.Text = "حذف اللوح"
        Me.BtnDelete.ToolTip = "حذف الألواح المؤشَّر عليها، أو اللوح المحدد في القائمة بنقرة واحدة (Delete). المباع والمستخدم في فواتير لا يُحذف."
        Me.BtnDelete.Size = New System.Drawing.Size(96, 41)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDelete.TabIndex = 11
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnDelete.Appearance.Options.UseFont = True
        Me.BtnDelete.ImageOptions.SvgImage = LoadSvg(CommandsResources, "DeleteSvg")
        Me.BtnDelete.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnDeletePack
        '
        Me.BtnDeletePack.Name = "BtnDeletePack"
        Me.BtnDeletePack.AccessibleName = "حذف الحزمة"
        Me.BtnDeletePack.Text = "حذف الحزمة"
        Me.BtnDeletePack.ToolTip = "حذف كل ألواح الحزمة المحددة غير المباعة وغير المستخدمة في فواتير."
        Me.BtnDeletePack.Size = New System.Drawing.Size(96, 41)
        Me.BtnDeletePack.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDeletePack.TabIndex = 15
        Me.BtnDeletePack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeletePack.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnDeletePack.Appearance.Options.UseFont = True
        Me.BtnDeletePack.ImageOptions.SvgImage = LoadSvg(CommandsResources, "DeletePackSvg")
        Me.BtnDeletePack.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDeletePack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnPrintPack
        '
        Me.BtnPrintPack.Name = "BtnPrintPack"
        Me.BtnPrintPack.AccessibleName = "طباعة الحزمة"
        Me.BtnPrintPack.Text = "طباعة الحزمة"
        Me.BtnPrintPack.ToolTip = "طباعة ملصقات الحزمة الحالية"
        Me.BtnPrintPack.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrintPack.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPrintPack.TabIndex = 12
        Me.BtnPrintPack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrintPack.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPrintPack.Appearance.Options.UseFont = True
        Me.BtnPrintPack.ImageOptions.SvgImage = LoadSvg(CommandsResources, "PrintSvg")
        Me.BtnPrintPack.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnPrintPack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnItemStatement
        '
        Me.BtnItemStatement.Name = "BtnItemStatement"
        Me.BtnItemStatement.AccessibleName = "كشف الصنف"
        Me.BtnItemStatement.Text = "كشف الصنف"
        Me.BtnItemStatement.ToolTip = "كشف أبعاد وإجمالي الصنف: كل الحزم وألواحها، المباع وغير المباع ومساحاتها"
        Me.BtnItemStatement.Size = New System.Drawing.Size(96, 41)
        Me.BtnItemStatement.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnItemStatement.TabIndex = 13
        Me.BtnItemStatement.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnItemStatement.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnItemStatement.Appearance.Options.UseFont = True
        Me.BtnItemStatement.ImageOptions.SvgImage = LoadSvg(CommandsResources, "ReportSvg")
        Me.BtnItemStatement.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnItemStatement.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnSubPack
        '
        Me.BtnSubPack.Name = "BtnSubPack"
        Me.BtnSubPack.AccessibleName = "حزمة فرعية"
        Me.BtnSubPack.Text = "حزمة فرعية"
        Me.BtnSubPack.ToolTip = "أشّر على لوحين أو أكثر من الحزمة نفسها لتُباع معًا كحزمة فرعية؛ والتأشير على ألواح حزمة فرعية قائمة يفكّها"
        Me.BtnSubPack.Size = New System.Drawing.Size(96, 41)
        Me.BtnSubPack.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSubPack.TabIndex = 16
        Me.BtnSubPack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSubPack.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSubPack.Appearance.Options.UseFont = True
        Me.BtnSubPack.ImageOptions.SvgImage = LoadSvg(CommandsResources, "SubPackSvg")
        Me.BtnSubPack.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSubPack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق النافذة (Esc)"
        Me.BtnClose.Size = New System.Drawing.Size(96, 41)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.TabIndex = 14
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = LoadSvg(CommandsResources, "CloseSvg")
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.BtnAddDimensions)
        Me.Commands.Controls.Add(Me.BtnSave)
        Me.Commands.Controls.Add(Me.BtnNew)
        Me.Commands.Controls.Add(Me.BtnNewPack)
        Me.Commands.Controls.Add(Me.BtnDelete)
        Me.Commands.Controls.Add(Me.BtnDeletePack)
        Me.Commands.Controls.Add(Me.BtnSubPack)
        Me.Commands.Controls.Add(Me.BtnPrintPack)
        Me.Commands.Controls.Add(Me.BtnItemStatement)
        Me.Commands.Controls.Add(Me.BtnClose)
        '
        'FrmSlabEditor
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1120, 720)
        Me.MinimumSize = New System.Drawing.Size(1032, 560)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimizeBox = False
        Me.Name = "FrmSlabEditor"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المخزون | ألواح الصنف"
        CType(Me.PrintLabelRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SlabView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ThicknessEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaleEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitIDEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarcodeIDEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        CType(Me.ShowSoldEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WidthEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LengthEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CountEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarcodeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PackEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        CType(Me.LengthGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LengthGroup.ResumeLayout(False)
        CType(Me.WidthGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WidthGroup.ResumeLayout(False)
        CType(Me.ThicknessGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ThicknessGroup.ResumeLayout(False)
        CType(Me.CountGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CountGroup.ResumeLayout(False)
        Me.DimensionsStrip.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
