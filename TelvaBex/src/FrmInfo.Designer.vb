Imports DevExpress.Utils, DevExpress.XtraEditors
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInfo
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInfo))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.RightHeading = New DevExpress.XtraEditors.LabelControl()
        Me.LeftHeading = New DevExpress.XtraEditors.LabelControl()
        Me.TitelLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Titel = New DevExpress.XtraEditors.MemoEdit()
        Me.Titel2Label = New DevExpress.XtraEditors.LabelControl()
        Me.Titel_2 = New DevExpress.XtraEditors.MemoEdit()
        Me.SubTitelLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SubTitel = New DevExpress.XtraEditors.MemoEdit()
        Me.SubTitel2Label = New DevExpress.XtraEditors.LabelControl()
        Me.SubTitel_2 = New DevExpress.XtraEditors.MemoEdit()
        Me.AdressLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Adress = New DevExpress.XtraEditors.MemoEdit()
        Me.Adress2Label = New DevExpress.XtraEditors.LabelControl()
        Me.Adress_2 = New DevExpress.XtraEditors.MemoEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Note = New DevExpress.XtraEditors.MemoEdit()
        Me.LogoLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LogoCell = New System.Windows.Forms.TableLayoutPanel()
        Me.ImagePath = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSelectImage = New DevExpress.XtraEditors.SimpleButton()
        Me.LogoPlaceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LogoSetting = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ClientNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ClientName = New DevExpress.XtraEditors.TextEdit()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.btn_save = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveStatus = New SilaSaveStatusBar()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        Me.LogoCell.SuspendLayout()
        CType(Me.Titel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Titel_2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubTitel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubTitel_2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Adress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Adress_2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Note.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImagePath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoSetting.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "بيانات الشركة"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اسم الشركة ونشاطها وعنوانها وشعارها كما تظهر في رأس الفواتير والإيصالات وكشوف الحساب والتقارير المطبوعة."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Name = "EditorsGroup"
        Me.EditorsGroup.Text = "الترويسة والشعار"
        Me.EditorsGroup.Padding = New Padding(2)
        Me.EditorsGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.EditorsGroup.AppearanceCaption.Options.UseFont = True
        Me.EditorsGroup.Dock = DockStyle.Fill
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = DockStyle.Fill
        Me.Editors.Padding = New Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 7
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0!))
        Me.Editors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 28.0!))
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 46.0!))
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 46.0!))
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 46.0!))
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        '
        'RightHeading
        '
        Me.RightHeading.Name = "RightHeading"
        Me.RightHeading.Text = "الهامش اليمين"
        Me.RightHeading.Dock = DockStyle.Fill
        Me.RightHeading.Margin = New Padding(3, 0, 3, 0)
        Me.RightHeading.AutoSizeMode = LabelAutoSizeMode.None
        Me.RightHeading.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.RightHeading.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RightHeading.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.RightHeading.Appearance.Options.UseFont = True
        Me.RightHeading.Appearance.Options.UseTextOptions = True
        '
        'LeftHeading
        '
        Me.LeftHeading.Name = "LeftHeading"
        Me.LeftHeading.Text = "الهامش اليسار"
        Me.LeftHeading.Dock = DockStyle.Fill
        Me.LeftHeading.Margin = New Padding(3, 0, 3, 0)
        Me.LeftHeading.AutoSizeMode = LabelAutoSizeMode.None
        Me.LeftHeading.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.LeftHeading.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LeftHeading.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.LeftHeading.Appearance.Options.UseFont = True
        Me.LeftHeading.Appearance.Options.UseTextOptions = True
        '
        'TitelLabel
        '
        Me.TitelLabel.Name = "TitelLabel"
        Me.TitelLabel.Text = "اسم الشركة :"
        Me.TitelLabel.Dock = DockStyle.Fill
        Me.TitelLabel.Margin = New Padding(3)
        Me.TitelLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.TitelLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TitelLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.TitelLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.TitelLabel.Appearance.Options.UseTextOptions = True
        '
        'Titel
        '
        Me.Titel.Name = "Titel"
        Me.Titel.Dock = DockStyle.Fill
        Me.Titel.Margin = New Padding(3, 4, 3, 4)
        Me.Titel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.Titel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Titel.Properties.Appearance.Options.UseTextOptions = True
        Me.Titel.Properties.ScrollBars = ScrollBars.None
        '
        'Titel2Label
        '
        Me.Titel2Label.Name = "Titel2Label"
        Me.Titel2Label.TabIndex = 4
        Me.Titel2Label.Text = "اسم الشركة :"
        Me.Titel2Label.Dock = DockStyle.Fill
        Me.Titel2Label.Margin = New Padding(3)
        Me.Titel2Label.AutoSizeMode = LabelAutoSizeMode.None
        Me.Titel2Label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Titel2Label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.Titel2Label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.Titel2Label.Appearance.Options.UseTextOptions = True
        '
        'Titel_2
        '
        Me.Titel_2.Name = "Titel_2"
        Me.Titel_2.Dock = DockStyle.Fill
        Me.Titel_2.Margin = New Padding(3, 4, 3, 4)
        Me.Titel_2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.Titel_2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Titel_2.Properties.Appearance.Options.UseTextOptions = True
        Me.Titel_2.Properties.ScrollBars = ScrollBars.None
        '
        'SubTitelLabel
        '
        Me.SubTitelLabel.Name = "SubTitelLabel"
        Me.SubTitelLabel.TabIndex = 6
        Me.SubTitelLabel.Text = "نشاط الشركة :"
        Me.SubTitelLabel.Dock = DockStyle.Fill
        Me.SubTitelLabel.Margin = New Padding(3)
        Me.SubTitelLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.SubTitelLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SubTitelLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.SubTitelLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.SubTitelLabel.Appearance.Options.UseTextOptions = True
        '
        'SubTitel
        '
        Me.SubTitel.Name = "SubTitel"
        Me.SubTitel.Dock = DockStyle.Fill
        Me.SubTitel.Margin = New Padding(3, 4, 3, 4)
        Me.SubTitel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.SubTitel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SubTitel.Properties.Appearance.Options.UseTextOptions = True
        Me.SubTitel.Properties.ScrollBars = ScrollBars.None
        '
        'SubTitel2Label
        '
        Me.SubTitel2Label.Name = "SubTitel2Label"
        Me.SubTitel2Label.TabIndex = 8
        Me.SubTitel2Label.Text = "نشاط الشركة :"
        Me.SubTitel2Label.Dock = DockStyle.Fill
        Me.SubTitel2Label.Margin = New Padding(3)
        Me.SubTitel2Label.AutoSizeMode = LabelAutoSizeMode.None
        Me.SubTitel2Label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SubTitel2Label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.SubTitel2Label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.SubTitel2Label.Appearance.Options.UseTextOptions = True
        '
        'SubTitel_2
        '
        Me.SubTitel_2.Name = "SubTitel_2"
        Me.SubTitel_2.Dock = DockStyle.Fill
        Me.SubTitel_2.Margin = New Padding(3, 4, 3, 4)
        Me.SubTitel_2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SubTitel_2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SubTitel_2.Properties.Appearance.Options.UseTextOptions = True
        Me.SubTitel_2.Properties.ScrollBars = ScrollBars.None
        '
        'AdressLabel
        '
        Me.AdressLabel.Name = "AdressLabel"
        Me.AdressLabel.TabIndex = 10
        Me.AdressLabel.Text = "العنوان والهواتف والبريد :"
        Me.AdressLabel.Dock = DockStyle.Fill
        Me.AdressLabel.Margin = New Padding(3)
        Me.AdressLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.AdressLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AdressLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.AdressLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.AdressLabel.Appearance.Options.UseTextOptions = True
        '
        'Adress
        '
        Me.Adress.Name = "Adress"
        Me.Adress.Dock = DockStyle.Fill
        Me.Adress.Margin = New Padding(3, 4, 3, 4)
        Me.Adress.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.Adress.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Default
        Me.Adress.Properties.Appearance.Options.UseTextOptions = True
        Me.Adress.ToolTip = "اكتب العنوان ثم أرقام الهواتف ثم البريد الإلكتروني، كل بند في سطر"
        '
        'Adress2Label
        '
        Me.Adress2Label.Name = "Adress2Label"
        Me.Adress2Label.TabIndex = 12
        Me.Adress2Label.Text = "العنوان والهواتف والبريد :"
        Me.Adress2Label.Dock = DockStyle.Fill
        Me.Adress2Label.Margin = New Padding(3)
        Me.Adress2Label.AutoSizeMode = LabelAutoSizeMode.None
        Me.Adress2Label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Adress2Label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.Adress2Label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.Adress2Label.Appearance.Options.UseTextOptions = True
        '
        'Adress_2
        '
        Me.Adress_2.Name = "Adress_2"
        Me.Adress_2.Dock = DockStyle.Fill
        Me.Adress_2.Margin = New Padding(3, 4, 3, 4)
        Me.Adress_2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.Adress_2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Default
        Me.Adress_2.Properties.Appearance.Options.UseTextOptions = True
        Me.Adress_2.ToolTip = "اكتب العنوان ثم أرقام الهواتف ثم البريد الإلكتروني، كل بند في سطر"
        '
        'NoteLabel
        '
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.TabIndex = 14
        Me.NoteLabel.Text = "ملاحظة في الفاتورة :"
        Me.NoteLabel.Dock = DockStyle.Fill
        Me.NoteLabel.Margin = New Padding(3)
        Me.NoteLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.NoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.NoteLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.NoteLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.NoteLabel.Appearance.Options.UseTextOptions = True
        '
        'Note
        '
        Me.Note.Name = "Note"
        Me.Note.Dock = DockStyle.Fill
        Me.Note.Margin = New Padding(3, 4, 3, 4)
        Me.Note.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Note.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Note.Properties.Appearance.Options.UseTextOptions = True
        Me.Note.Properties.ScrollBars = ScrollBars.None
        Me.Note.ToolTip = "عبارة ثابتة تظهر في الفاتورة المطبوعة، مثل شروط البيع"
        '
        'LogoLabel
        '
        Me.LogoLabel.Name = "LogoLabel"
        Me.LogoLabel.TabIndex = 16
        Me.LogoLabel.Text = "الشعار :"
        Me.LogoLabel.Dock = DockStyle.Fill
        Me.LogoLabel.Margin = New Padding(3)
        Me.LogoLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.LogoLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LogoLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LogoLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LogoLabel.Appearance.Options.UseTextOptions = True
        '
        'LogoCell
        '
        Me.LogoCell.Name = "LogoCell"
        Me.LogoCell.Dock = DockStyle.Fill
        Me.LogoCell.Margin = New Padding(3, 4, 3, 4)
        Me.LogoCell.Padding = New Padding(0)
        Me.LogoCell.ColumnCount = 2
        Me.LogoCell.RowCount = 1
        Me.LogoCell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.LogoCell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 36.0!))
        Me.LogoCell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        '
        'ImagePath
        '
        Me.ImagePath.Name = "ImagePath"
        Me.ImagePath.Dock = DockStyle.Fill
        Me.ImagePath.Properties.AutoHeight = False
        Me.ImagePath.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ImagePath.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ImagePath.Properties.Appearance.Options.UseTextOptions = True
        Me.ImagePath.Margin = New Padding(0, 0, 2, 0)
        Me.ImagePath.Properties.ReadOnly = True
        Me.ImagePath.TabStop = False
        Me.ImagePath.ToolTip = "اسم ملف الشعار المحفوظ؛ يُختار بالزر المجاور"
        '
        'BtnSelectImage
        '
        Me.BtnSelectImage.Name = "BtnSelectImage"
        Me.BtnSelectImage.AccessibleName = "اختيار الشعار"
        Me.BtnSelectImage.ToolTip = "اختيار صورة الشعار"
        Me.BtnSelectImage.Dock = DockStyle.Fill
        Me.BtnSelectImage.Margin = New Padding(2, 0, 0, 0)
        Me.BtnSelectImage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSelectImage.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSelectImage.ImageOptions.SvgImage = CType(resources.GetObject("BtnSelectImage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSelectImage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'LogoCell
        '
        Me.LogoCell.Controls.Add(Me.ImagePath, 0, 0)
        Me.LogoCell.Controls.Add(Me.BtnSelectImage, 1, 0)
        '
        'LogoPlaceLabel
        '
        Me.LogoPlaceLabel.Name = "LogoPlaceLabel"
        Me.LogoPlaceLabel.TabIndex = 18
        Me.LogoPlaceLabel.Text = "مكان الشعار :"
        Me.LogoPlaceLabel.Dock = DockStyle.Fill
        Me.LogoPlaceLabel.Margin = New Padding(3)
        Me.LogoPlaceLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.LogoPlaceLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LogoPlaceLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LogoPlaceLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LogoPlaceLabel.Appearance.Options.UseTextOptions = True
        '
        'LogoSetting
        '
        Me.LogoSetting.Name = "LogoSetting"
        Me.LogoSetting.Dock = DockStyle.Fill
        Me.LogoSetting.Margin = New Padding(3, 4, 3, 4)
        Me.LogoSetting.Properties.AutoHeight = False
        Me.LogoSetting.EditValue = "على اليسار"
        Me.LogoSetting.Properties.Buttons.Clear()
        Me.LogoSetting.Properties.Buttons.Add(New EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
        Me.LogoSetting.Properties.Items.AddRange(New Object() {"في الوسط", "على اليمين", "على اليسار"})
        Me.LogoSetting.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.LogoSetting.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LogoSetting.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LogoSetting.Properties.Appearance.Options.UseTextOptions = True
        Me.LogoSetting.Tag = "index"
        Me.LogoSetting.ToolTip = "مكان الشعار في رأس الورقة المطبوعة"
        '
        'ClientNameLabel
        '
        Me.ClientNameLabel.Name = "ClientNameLabel"
        Me.ClientNameLabel.TabIndex = 20
        Me.ClientNameLabel.Text = "اسم العميل :"
        Me.ClientNameLabel.Dock = DockStyle.Fill
        Me.ClientNameLabel.Margin = New Padding(3)
        Me.ClientNameLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.ClientNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ClientNameLabel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.ClientNameLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ClientNameLabel.Appearance.Options.UseTextOptions = True
        '
        'ClientName
        '
        Me.ClientName.Name = "ClientName"
        Me.ClientName.Dock = DockStyle.Fill
        Me.ClientName.Margin = New Padding(3, 4, 3, 4)
        Me.ClientName.Properties.AutoHeight = False
        Me.ClientName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ClientName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ClientName.Properties.Appearance.Options.UseTextOptions = True
        Me.ClientName.ToolTip = "يعدّله مدير النظام الرئيسي فقط"
        '
        'Editors
        '
        Me.Editors.Controls.Add(Me.RightHeading, 0, 0)
        Me.Editors.SetColumnSpan(Me.RightHeading, 2)
        Me.Editors.Controls.Add(Me.LeftHeading, 2, 0)
        Me.Editors.SetColumnSpan(Me.LeftHeading, 2)
        '
        'Titel
        '
        Me.Editors.Controls.Add(Me.TitelLabel, 0, 1)
        Me.Editors.Controls.Add(Me.Titel, 1, 1)
        Me.Editors.Controls.Add(Me.Titel2Label, 2, 1)
        Me.Editors.Controls.Add(Me.Titel_2, 3, 1)
        '
        'SubTitel
        '
        Me.Editors.Controls.Add(Me.SubTitelLabel, 0, 2)
        Me.Editors.Controls.Add(Me.SubTitel, 1, 2)
        Me.Editors.Controls.Add(Me.SubTitel2Label, 2, 2)
        Me.Editors.Controls.Add(Me.SubTitel_2, 3, 2)
        '
        'Adress
        '
        Me.Editors.Controls.Add(Me.AdressLabel, 0, 3)
        Me.Editors.Controls.Add(Me.Adress, 1, 3)
        Me.Editors.Controls.Add(Me.Adress2Label, 2, 3)
        Me.Editors.Controls.Add(Me.Adress_2, 3, 3)
        '
        'Note
        '
        Me.Editors.Controls.Add(Me.NoteLabel, 0, 4)
        Me.Editors.Controls.Add(Me.Note, 1, 4)
        Me.Editors.SetColumnSpan(Me.Note, 3)
        '
        'LogoCell Row
        '
        Me.Editors.Controls.Add(Me.LogoLabel, 0, 5)
        Me.Editors.Controls.Add(Me.LogoCell, 1, 5)
        Me.Editors.Controls.Add(Me.LogoPlaceLabel, 2, 5)
        Me.Editors.Controls.Add(Me.LogoSetting, 3, 5)
        '
        'ClientName Row
        '
        Me.Editors.Controls.Add(Me.ClientNameLabel, 0, 6)
        Me.Editors.Controls.Add(Me.ClientName, 1, 6)
        Me.Editors.SetColumnSpan(Me.ClientName, 3)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Controls.Add(Me.Editors)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'Titel tab order
        '
        Me.Titel.TabIndex = 0
        '
        'Titel_2 tab order
        '
        Me.Titel_2.TabIndex = 1
        '
        'SubTitel tab order
        '
        Me.SubTitel.TabIndex = 2
        '
        'SubTitel_2 tab order
        '
        Me.SubTitel_2.TabIndex = 3
        '
        'Adress tab order
        '
        Me.Adress.TabIndex = 4
        '
        'Adress_2 tab order
        '
        Me.Adress_2.TabIndex = 5
        '
        'Note tab order
        '
        Me.Note.TabIndex = 6
        '
        'LogoCell tab order
        '
        Me.LogoCell.TabIndex = 7
        '
        'BtnSelectImage tab order
        '
        Me.BtnSelectImage.TabIndex = 0
        '
        'LogoSetting tab order
        '
        Me.LogoSetting.TabIndex = 8
        '
        'ClientName tab order
        '
        Me.ClientName.TabIndex = 9
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New Size(0, 45)
        Me.CommandPanel.MaximumSize = New Size(0, 45)
        Me.CommandPanel.Size = New Size(960, 45)
        '
        'btn_save
        '
        Me.btn_save.Name = "btn_save"
        Me.btn_save.AccessibleName = "تخزين"
        Me.btn_save.ToolTip = "تخزين"
        Me.btn_save.Dock = DockStyle.Right
        Me.btn_save.Size = New Size(51, 41)
        Me.btn_save.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_save.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_save.ImageOptions.SvgImage = CType(resources.GetObject("btn_save.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_save.ImageOptions.SvgImageSize = New Size(24, 24)
        Me.btn_save.TabStop = True
        '
        'CommandPanel
        '
        Me.CommandPanel.Controls.Add(Me.btn_save)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = DockStyle.Bottom
        Me.SaveStatus.Height = 32
        Me.SaveStatus.IsSettings = True
        Me.SaveStatus.TrackedInputControlNames = "Titel;SubTitel;Adress;Titel_2;SubTitel_2;Adress_2;Note;ImagePath;LogoSetting;ClientName"
        '
        'FrmInfo
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(960, 548)
        Me.MinimumSize = New Size(716, 545)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmInfo"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "الإعدادات | بيانات الشركة"
        CType(Me.ClientName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoSetting.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImagePath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Note.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Adress_2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Adress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubTitel_2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubTitel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Titel_2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Titel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LogoCell.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As LabelControl
    Friend WithEvents DescriptionLabel As LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents EditorsGroup As GroupControl
    Friend WithEvents Editors As TableLayoutPanel
    Friend WithEvents RightHeading As LabelControl
    Friend WithEvents LeftHeading As LabelControl
    Friend WithEvents TitelLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Titel As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Titel2Label As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Titel_2 As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents SubTitelLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SubTitel As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents SubTitel2Label As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SubTitel_2 As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents AdressLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Adress As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Adress2Label As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Adress_2 As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Note As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LogoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LogoCell As TableLayoutPanel
    Friend WithEvents ImagePath As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSelectImage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LogoPlaceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LogoSetting As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ClientNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClientName As TextEdit
    Friend WithEvents CommandPanel As PanelControl
    Friend WithEvents btn_save As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
