Partial Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmArchiveRecord))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.MainSplit = New System.Windows.Forms.SplitContainer()
        Me.FilesColumn = New System.Windows.Forms.TableLayoutPanel()
        Me.FolderChips = New System.Windows.Forms.FlowLayoutPanel()
        Me.ChipAll = New DevExpress.XtraEditors.CheckButton()
        Me.ToggleView = New DevExpress.XtraEditors.SimpleButton()
        Me.FilesGrid = New DevExpress.XtraGrid.GridControl()
        Me.Tiles = New DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView(Me.FilesGrid)
        Me.FileView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.FilesGrid)
        Me.colTileText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTileDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTileImage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileSavedAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PreviewColumn = New System.Windows.Forms.TableLayoutPanel()
        Me.PreviewHost = New System.Windows.Forms.Panel()
        Me.Preview = New UcArchivePreview()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAttachment = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPaste = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnScanMulti = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnVelratoScanner = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPhoneUpload = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRecordAudio = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGroups = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMore = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.ArchiveBarManager = New DevExpress.XtraBars.BarManager(components)
        Me.GroupsMenu = New DevExpress.XtraBars.PopupMenu(components)
        Me.MenuGroupNew = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuGroupChild = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuGroupRename = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuGroupDelete = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuMoveTo = New DevExpress.XtraBars.BarSubItem()
        Me.ArchiveMenu = New DevExpress.XtraBars.PopupMenu(components)
        Me.MenuEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuVersions = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuNotes = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuPrint = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuExport = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuCopy = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuOpenExternal = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuWhatsApp = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuSelectSource = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuDelete = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuDeleteAll = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuSaveScan = New DevExpress.XtraBars.BarButtonItem()
        Me.Body.SuspendLayout()
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplit.SuspendLayout()
        Me.MainSplit.Panel1.SuspendLayout()
        Me.MainSplit.Panel2.SuspendLayout()
        Me.FilesColumn.SuspendLayout()
        Me.FolderChips.SuspendLayout()
        CType(Me.FilesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Tiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PreviewColumn.SuspendLayout()
        Me.PreviewHost.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.ArchiveBarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ArchiveMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 40
        Me.HeaderLabel.Padding = New Padding(10, 0, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Appearance.Font = New Drawing.Font("Segoe UI", 11.0!, Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "الأرشيف الإلكتروني"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 28
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 0)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Appearance.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.DescriptionLabel.Appearance.Options.UseFont = True
        Me.DescriptionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "0 ملف • يُحفظ في: الكل"
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.MainSplit)
        '
        'MainSplit
        '
        Me.MainSplit.Name = "MainSplit"
        Me.MainSplit.Dock = DockStyle.Fill
        Me.MainSplit.RightToLeft = RightToLeft.No
        Me.MainSplit.Size = New Drawing.Size(1348, 636)
        Me.MainSplit.SplitterWidth = 6
        Me.MainSplit.SplitterDistance = 912
        Me.MainSplit.Panel1MinSize = 420
        Me.MainSplit.Panel2MinSize = 260
        Me.MainSplit.FixedPanel = FixedPanel.Panel2
        Me.MainSplit.Panel1.Controls.Add(Me.PreviewColumn)
        Me.MainSplit.Panel2.Controls.Add(Me.FilesColumn)
        '
        'FilesColumn
        '
        Me.FilesColumn.Name = "FilesColumn"
        Me.FilesColumn.Dock = DockStyle.Fill
        Me.FilesColumn.Margin = New Padding(0)
        Me.FilesColumn.Padding = New Padding(0)
        Me.FilesColumn.ColumnCount = 1
        Me.FilesColumn.RowCount = 2
        Me.FilesColumn.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FilesColumn.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.FilesColumn.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.FilesColumn.Controls.Add(Me.FolderChips, 0, 0)
        Me.FilesColumn.Controls.Add(Me.FilesGrid, 0, 1)
        '
        'FolderChips
        '
        Me.FolderChips.Name = "FolderChips"
        Me.FolderChips.Dock = DockStyle.Fill
        Me.FolderChips.AutoSize = True
        Me.FolderChips.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.FolderChips.Padding = New Padding(0, 2, 0, 4)
        Me.FolderChips.FlowDirection = FlowDirection.RightToLeft
        Me.FolderChips.WrapContents = True
        '
        'ChipAll
        '
        Me.ChipAll.Name = "ChipAll"
        Me.ChipAll.Text = "الكل (0)"
        Me.ChipAll.AccessibleName = "الكل"
        Me.ChipAll.ToolTip = "كل ملفات هذا السجل"
        Me.ChipAll.Size = New Drawing.Size(96, 30)
        Me.ChipAll.Margin = New Padding(2, 0, 2, 0)
        Me.ChipAll.Checked = True
        Me.ChipAll.Appearance.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.ChipAll.Appearance.Options.UseFont = True
        '
        'ToggleView
        '
        Me.ToggleView.Name = "ToggleView"
        Me.ToggleView.Text = ""
        Me.ToggleView.AccessibleName = "طريقة العرض"
        Me.ToggleView.ToolTip = "التبديل بين البطاقات والجدول"
        Me.ToggleView.Size = New Drawing.Size(40, 30)
        Me.ToggleView.Margin = New Padding(2, 0, 2, 0)
        Me.ToggleView.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ToggleView.TabStop = False
        Me.ToggleView.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ToggleViewSvg"))))
        Me.ToggleView.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        Me.ToggleView.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        '
        'FolderChips add
        '
        Me.FolderChips.Controls.Add(Me.ChipAll)
        Me.FolderChips.Controls.Add(Me.ToggleView)
        '
        'FilesGrid
        '
        Me.FilesGrid.Name = "FilesGrid"
        Me.FilesGrid.Dock = DockStyle.Fill
        Me.FilesGrid.RightToLeft = RightToLeft.Yes
        Me.FilesGrid.AllowDrop = True
        Me.FilesGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.Tiles, Me.FileView})
        Me.FilesGrid.MainView = Me.Tiles
        '
        'colTileText
        '
        Me.colTileText.Name = "colTileText"
        Me.colTileText.FieldName = "FileName"
        Me.colTileText.Caption = "الاسم"
        Me.colTileText.Visible = True
        '
        'colTileDescription
        '
        Me.colTileDescription.Name = "colTileDescription"
        Me.colTileDescription.FieldName = "TileDescription"
        Me.colTileDescription.Caption = "التفاصيل"
        Me.colTileDescription.Visible = True
        '
        'colTileImage
        '
        Me.colTileImage.Name = "colTileImage"
        Me.colTileImage.FieldName = "Thumbnail"
        Me.colTileImage.Caption = "المصغرة"
        Me.colTileImage.Visible = True
        Me.Tiles.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colTileText, Me.colTileDescription, Me.colTileImage})
        SilaGridAlignment.CenterAllColumns(Me.Tiles)
        Me.Tiles.ColumnSet.TextColumn = Me.colTileText
        Me.Tiles.ColumnSet.DescriptionColumn = Me.colTileDescription
        Me.Tiles.ColumnSet.LargeImageColumn = Me.colTileImage
        Me.Tiles.OptionsView.Style = DevExpress.XtraGrid.Views.WinExplorer.WinExplorerViewStyle.Tiles
        Me.Tiles.OptionsViewStyles.Tiles.ItemWidth = 240
        Me.Tiles.OptionsViewStyles.Tiles.ImageSize = New Drawing.Size(72, 72)
        Me.Tiles.OptionsViewStyles.Tiles.HorizontalIndent = 8
        Me.Tiles.OptionsViewStyles.Tiles.VerticalIndent = 8
        Me.Tiles.OptionsBehavior.Editable = False
        Me.Tiles.OptionsSelection.MultiSelect = True
        Me.Tiles.OptionsView.ShowCheckBoxes = True
        Me.Tiles.Appearance.ItemNormal.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.Tiles.Appearance.ItemNormal.Options.UseFont = True
        Me.Tiles.Appearance.ItemSelected.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.Tiles.Appearance.ItemSelected.Options.UseFont = True
        Me.Tiles.Appearance.ItemHovered.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.Tiles.Appearance.ItemHovered.Options.UseFont = True
        Me.Tiles.Appearance.ItemDescriptionNormal.Font = New Drawing.Font("Segoe UI", 8.75!)
        Me.Tiles.Appearance.ItemDescriptionNormal.Options.UseFont = True
        Me.Tiles.Appearance.ItemDescriptionSelected.Font = New Drawing.Font("Segoe UI", 8.75!)
        Me.Tiles.Appearance.ItemDescriptionSelected.Options.UseFont = True
        Me.Tiles.Appearance.ItemDescriptionHovered.Font = New Drawing.Font("Segoe UI", 8.75!)
        Me.Tiles.Appearance.ItemDescriptionHovered.Options.UseFont = True
        '
        'colFileName
        '
        Me.colFileName.Name = "colFileName"
        Me.colFileName.FieldName = "FileName"
        Me.colFileName.Caption = "الاسم"
        Me.colFileName.Visible = True
        Me.colFileName.VisibleIndex = 0
        Me.colFileName.Width = 240
        '
        'colFileType
        '
        Me.colFileType.Name = "colFileType"
        Me.colFileType.FieldName = "FileType"
        Me.colFileType.Caption = "النوع"
        Me.colFileType.Visible = True
        Me.colFileType.VisibleIndex = 1
        Me.colFileType.Width = 70
        '
        'colFileGroup
        '
        Me.colFileGroup.Name = "colFileGroup"
        Me.colFileGroup.FieldName = "FileGroup"
        Me.colFileGroup.Caption = "المجلد"
        Me.colFileGroup.Visible = True
        Me.colFileGroup.VisibleIndex = 2
        Me.colFileGroup.Width = 150
        '
        'colFileSavedAt
        '
        Me.colFileSavedAt.Name = "colFileSavedAt"
        Me.colFileSavedAt.FieldName = "SavedAt"
        Me.colFileSavedAt.Caption = "التاريخ"
        Me.colFileSavedAt.Visible = True
        Me.colFileSavedAt.VisibleIndex = 3
        Me.colFileSavedAt.Width = 110
        '
        'colFileStatus
        '
        Me.colFileStatus.Name = "colFileStatus"
        Me.colFileStatus.FieldName = "Status"
        Me.colFileStatus.Caption = "الحالة"
        Me.colFileStatus.Visible = True
        Me.colFileStatus.VisibleIndex = 4
        Me.colFileStatus.Width = 110
        Me.FileView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFileName, Me.colFileType, Me.colFileGroup, Me.colFileSavedAt, Me.colFileStatus})
        SilaGridAlignment.CenterAllColumns(Me.FileView)
        '
        'align per grid col
        '
        Me.colTileText.AppearanceCell.Options.UseTextOptions = True
        Me.colTileText.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTileText.AppearanceHeader.Options.UseTextOptions = True
        Me.colTileText.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTileDescription.AppearanceCell.Options.UseTextOptions = True
        Me.colTileDescription.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTileDescription.AppearanceHeader.Options.UseTextOptions = True
        Me.colTileDescription.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTileImage.AppearanceCell.Options.UseTextOptions = True
        Me.colTileImage.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTileImage.AppearanceHeader.Options.UseTextOptions = True
        Me.colTileImage.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileName.AppearanceCell.Options.UseTextOptions = True
        Me.colFileName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileName.AppearanceHeader.Options.UseTextOptions = True
        Me.colFileName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileType.AppearanceCell.Options.UseTextOptions = True
        Me.colFileType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileType.AppearanceHeader.Options.UseTextOptions = True
        Me.colFileType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colFileGroup.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colFileGroup.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileSavedAt.AppearanceCell.Options.UseTextOptions = True
        Me.colFileSavedAt.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileSavedAt.AppearanceHeader.Options.UseTextOptions = True
        Me.colFileSavedAt.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colFileStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFileStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colFileStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FileView.OptionsBehavior.Editable = False
        Me.FileView.OptionsView.ShowGroupPanel = False
        Me.FileView.OptionsView.ShowIndicator = False
        Me.FileView.OptionsSelection.MultiSelect = True
        Me.FileView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.FileView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.FileView.RowHeight = 30
        Me.FileView.Appearance.Row.Font = New Drawing.Font("Segoe UI", 9.5!)
        Me.FileView.Appearance.Row.Options.UseFont = True
        '
        'PreviewColumn
        '
        Me.PreviewColumn.Name = "PreviewColumn"
        Me.PreviewColumn.Dock = DockStyle.Fill
        Me.PreviewColumn.Margin = New Padding(0)
        Me.PreviewColumn.ColumnCount = 1
        Me.PreviewColumn.RowCount = 2
        Me.PreviewColumn.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.PreviewColumn.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.PreviewColumn.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        '
        'PreviewHost
        '
        Me.PreviewHost.Name = "PreviewHost"
        Me.PreviewHost.Dock = DockStyle.Fill
        '
        'Preview
        '
        Me.Preview.Name = "Preview"
        Me.Preview.Dock = DockStyle.Fill
        Me.Preview.CommandSet = ArchivePreviewCommands.ViewAndFile
        Me.PreviewHost.Controls.Add(Me.Preview)
        Me.PreviewColumn.Controls.Add(Me.PreviewHost, 0, 0)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 0, 10, 0)
        Me.StatusLabel.Appearance.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.StatusLabel.Appearance.Options.UseFont = True
        Me.StatusLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "جاهز"
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New Padding(4)
        Me.Commands.FlowDirection = FlowDirection.RightToLeft
        Me.Commands.RightToLeft = RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnAttachment
        '
        ConfigureCommand(Me.BtnAttachment, "BtnAttachment", "إضافة ملفات",
                         "اختيار ملفات من ويندوز وإضافتها فورًا إلى أرشيف هذا السجل", "AddFilesSvg", resources)
        '
        'BtnPaste
        '
        ConfigureCommand(Me.BtnPaste, "BtnPaste", "لصق",
                         "لصق ملفات أو صورة من الحافظة (Ctrl+V)", "PasteSvg", resources)
        '
        'BtnScanMulti
        '
        ConfigureCommand(Me.BtnScanMulti, "BtnScanMulti", "مسح ضوئي",
                         "مسح أوراق بالماسح الضوئي؛ تُحفظ الصفحات تلقائيًا عند انتهاء المسح", "ScanSvg", resources)
        '
        'BtnSilaScanner
        '
        ConfigureCommand(Me.BtnVelratoScanner, "BtnSilaScanner", "كاميرا",
                         "تصوير الورقة بكاميرا المستندات وإضافتها فورًا", "CameraSvg", resources)
        '
        'BtnPhoneUpload
        '
        ConfigureCommand(Me.BtnPhoneUpload, "BtnPhoneUpload", "من الهاتف",
                         "تصوير الورقة بهاتفك وإرسالها إلى أرشيف هذا السجل", "PhoneSvg", resources)
        Me.BtnPhoneUpload.Visible = False
        '
        'BtnRecordAudio
        '
        ConfigureCommand(Me.BtnRecordAudio, "BtnRecordAudio", "تسجيل صوتي",
                         "تسجيل ملاحظة صوتية تُحفظ في أرشيف هذا السجل", "RecordAudioSvg", resources)
        Me.BtnRecordAudio.Visible = False
        '
        'BtnGroups
        '
        ConfigureCommand(Me.BtnGroups, "BtnGroups", "المجلدات",
                         "مجلد جديد أو فرع، تسمية، حذف الفارغ، ونقل المحدد إلى مجلد", "GroupsSvg", resources)
        '
        'BtnMore
        '
        ConfigureCommand(Me.BtnMore, "BtnMore", "المزيد",
                         "تحرير وإصدارات وملاحظات وطباعة وتصدير ونسخ وواتساب وحذف", "MoreSvg", resources)
        '
        'BtnNew
        '
        ConfigureCommand(Me.BtnNew, "BtnNew", "تحديث",
                         "إعادة قراءة ملفات الأرشيف من قاعدة البيانات", "RefreshSvg", resources)
        '
        'BtnClose
        '
        ConfigureCommand(Me.BtnClose, "BtnClose", "إغلاق",
                         "إغلاق نافذة الأرشيف", "CloseSvg", resources)
        '
        'Commands add
        '
        Me.Commands.Controls.Add(Me.BtnAttachment)
        Me.Commands.Controls.Add(Me.BtnPaste)
        Me.Commands.Controls.Add(Me.BtnScanMulti)
        Me.Commands.Controls.Add(Me.BtnVelratoScanner)
        Me.Commands.Controls.Add(Me.BtnPhoneUpload)
        Me.Commands.Controls.Add(Me.BtnRecordAudio)
        Me.Commands.Controls.Add(Me.BtnGroups)
        Me.Commands.Controls.Add(Me.BtnMore)
        Me.Commands.Controls.Add(Me.BtnNew)
        Me.Commands.Controls.Add(Me.BtnClose)
        '
        'ArchiveBarManager
        '
        Me.ArchiveBarManager.Form = Me
        Me.ArchiveBarManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.MenuGroupNew, Me.MenuGroupChild, Me.MenuGroupRename, Me.MenuGroupDelete, Me.MenuMoveTo, Me.MenuEdit, Me.MenuVersions, Me.MenuNotes, Me.MenuPrint, Me.MenuExport, Me.MenuCopy, Me.MenuOpenExternal, Me.MenuWhatsApp, Me.MenuSelectSource, Me.MenuDelete, Me.MenuDeleteAll, Me.MenuSaveScan})
        Me.ArchiveBarManager.MaxItemId = 17
        '
        'GroupsMenu
        '
        Me.GroupsMenu.Name = "GroupsMenu"
        Me.GroupsMenu.Manager = Me.ArchiveBarManager
        Me.GroupsMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.MenuGroupNew), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuGroupChild), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuGroupRename), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuGroupDelete), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuMoveTo)})
        '
        'MenuGroupNew
        '
        Me.MenuGroupNew.Id = 0
        Me.MenuGroupNew.Name = "MenuGroupNew"
        Me.MenuGroupNew.Caption = "مجلد جديد…"
        Me.MenuGroupNew.Hint = "إنشاء مجلد في أرشيف هذا السجل"
        Me.MenuGroupNew.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("GroupNewSvg"))))
        Me.MenuGroupNew.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuGroupChild
        '
        Me.MenuGroupChild.Id = 1
        Me.MenuGroupChild.Name = "MenuGroupChild"
        Me.MenuGroupChild.Caption = "فرع جديد…"
        Me.MenuGroupChild.Hint = "إنشاء فرع داخل مجلد المحدد من رقائق المجلدات"
        Me.MenuGroupChild.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("GroupChildSvg"))))
        Me.MenuGroupChild.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuGroupRename
        '
        Me.MenuGroupRename.Id = 2
        Me.MenuGroupRename.Name = "MenuGroupRename"
        Me.MenuGroupRename.Caption = "تسمية…"
        Me.MenuGroupRename.Hint = "إعادة تسمية المجلد المحدد مع فروعه"
        Me.MenuGroupRename.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("GroupRenameSvg"))))
        Me.MenuGroupRename.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuGroupDelete
        '
        Me.MenuGroupDelete.Id = 3
        Me.MenuGroupDelete.Name = "MenuGroupDelete"
        Me.MenuGroupDelete.Caption = "حذف المجلد الفارغ"
        Me.MenuGroupDelete.Hint = "حذف المجلد بعد نقل كل ملفاته"
        Me.MenuGroupDelete.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("GroupDeleteSvg"))))
        Me.MenuGroupDelete.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuMoveTo
        '
        Me.MenuMoveTo.Id = 4
        Me.MenuMoveTo.Name = "MenuMoveTo"
        Me.MenuMoveTo.Caption = "نقل المحدد إلى"
        Me.MenuMoveTo.Hint = "نقل الملفات المحددة إلى مجلد"
        Me.MenuMoveTo.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("MoveToSvg"))))
        Me.MenuMoveTo.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'ArchiveMenu
        '
        Me.ArchiveMenu.Name = "ArchiveMenu"
        Me.ArchiveMenu.Manager = Me.ArchiveBarManager
        Me.ArchiveMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.MenuEdit), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuVersions), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuNotes), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuPrint), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuExport), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuCopy), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuOpenExternal), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuWhatsApp), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuSelectSource, True), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuDelete, True), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuDeleteAll), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuSaveScan, True)})
        '
        'MenuEdit
        '
        Me.MenuEdit.Id = 5
        Me.MenuEdit.Name = "MenuEdit"
        Me.MenuEdit.Caption = "تحرير (إصدار جديد)"
        Me.MenuEdit.Hint = "تحرير الصورة أو PDF وحفظ النتيجة إصدارًا جديدًا"
        Me.MenuEdit.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("EditSvg"))))
        Me.MenuEdit.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuVersions
        '
        Me.MenuVersions.Id = 6
        Me.MenuVersions.Name = "MenuVersions"
        Me.MenuVersions.Caption = "الإصدارات"
        Me.MenuVersions.Hint = "استعراض إصدارات الملف المحدد ومقارنتها واستعادتها"
        Me.MenuVersions.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("VersionsSvg"))))
        Me.MenuVersions.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuNotes
        '
        Me.MenuNotes.Id = 7
        Me.MenuNotes.Name = "MenuNotes"
        Me.MenuNotes.Caption = "الملاحظات"
        Me.MenuNotes.Hint = "ملاحظات وسجل نشاط السجل أو الملف المحدد"
        Me.MenuNotes.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("NotesSvg"))))
        Me.MenuNotes.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuPrint
        '
        Me.MenuPrint.Id = 8
        Me.MenuPrint.Name = "MenuPrint"
        Me.MenuPrint.Caption = "طباعة"
        Me.MenuPrint.Hint = "طباعة الملف المعروض في المعاينة"
        Me.MenuPrint.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("PrintSvg"))))
        Me.MenuPrint.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuExport
        '
        Me.MenuExport.Id = 9
        Me.MenuExport.Name = "MenuExport"
        Me.MenuExport.Caption = "تصدير المحدد"
        Me.MenuExport.Hint = "حفظ نسخة من الملفات المحددة في مجلد على الجهاز"
        Me.MenuExport.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ExportSvg"))))
        Me.MenuExport.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuCopy
        '
        Me.MenuCopy.Id = 10
        Me.MenuCopy.Name = "MenuCopy"
        Me.MenuCopy.Caption = "نسخ"
        Me.MenuCopy.Hint = "نسخ الملفات المحددة إلى الحافظة"
        Me.MenuCopy.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CopySvg"))))
        Me.MenuCopy.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuOpenExternal
        '
        Me.MenuOpenExternal.Id = 11
        Me.MenuOpenExternal.Name = "MenuOpenExternal"
        Me.MenuOpenExternal.Caption = "فتح خارجي"
        Me.MenuOpenExternal.Hint = "فتح الملف المحدد ببرنامجه في الجهاز"
        Me.MenuOpenExternal.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("OpenSvg"))))
        Me.MenuOpenExternal.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuWhatsApp
        '
        Me.MenuWhatsApp.Id = 12
        Me.MenuWhatsApp.Name = "MenuWhatsApp"
        Me.MenuWhatsApp.Caption = "واتساب"
        Me.MenuWhatsApp.Hint = "إرسال الملفات المحددة عبر واتساب"
        Me.MenuWhatsApp.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("WhatsAppSvg"))))
        Me.MenuWhatsApp.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuSelectSource
        '
        Me.MenuSelectSource.Id = 13
        Me.MenuSelectSource.Name = "MenuSelectSource"
        Me.MenuSelectSource.Caption = "اختيار الماسح"
        Me.MenuSelectSource.Hint = "تحديد جهاز المسح الضوئي الافتراضي"
        Me.MenuSelectSource.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SelectSourceSvg"))))
        Me.MenuSelectSource.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuDelete
        '
        Me.MenuDelete.Id = 14
        Me.MenuDelete.Name = "MenuDelete"
        Me.MenuDelete.Caption = "حذف المحدد…"
        Me.MenuDelete.Hint = "حذف الملفات المحددة بسبب يُسجَّل"
        Me.MenuDelete.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("DeleteSvg"))))
        Me.MenuDelete.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuDeleteAll
        '
        Me.MenuDeleteAll.Id = 15
        Me.MenuDeleteAll.Name = "MenuDeleteAll"
        Me.MenuDeleteAll.Caption = "حذف كل الأرشيف…"
        Me.MenuDeleteAll.Hint = "حذف كل ملفات هذا السجل نهائيًا"
        Me.MenuDeleteAll.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TrashSvg"))))
        Me.MenuDeleteAll.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'MenuSaveScan
        '
        Me.MenuSaveScan.Id = 16
        Me.MenuSaveScan.Name = "MenuSaveScan"
        Me.MenuSaveScan.Caption = "حفظ صفحات المسح"
        Me.MenuSaveScan.Hint = "حفظ صفحات مسح لم تُحفظ تلقائيًا"
        Me.MenuSaveScan.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SaveScanSvg"))))
        Me.MenuSaveScan.ImageOptions.SvgImageSize = New Drawing.Size(16, 16)
        '
        'context menu on the files grid
        '
        Me.ArchiveBarManager.SetPopupContextMenu(Me.FilesGrid, Me.ArchiveMenu)
        '
        'FrmArchiveRecord
        '
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New Drawing.SizeF(7.0!, 15.0!)
        Me.ClientSize = New Drawing.Size(1366, 768)
        Me.MinimumSize = New Drawing.Size(1244, 640)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.Tag = "الأرشيف الالكتروني"
        Me.Name = "FrmArchiveRecord"
        Me.Text = "الأرشيف الإلكتروني"
        Me.StartPosition = FormStartPosition.CenterParent
        CType(Me.ArchiveMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupsMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ArchiveBarManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.PreviewHost.ResumeLayout(False)
        Me.PreviewColumn.ResumeLayout(False)
        CType(Me.FileView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Tiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FolderChips.ResumeLayout(False)
        Me.FilesColumn.ResumeLayout(False)
        Me.FilesColumn.PerformLayout()
        Me.MainSplit.Panel2.ResumeLayout(False)
        Me.MainSplit.Panel1.ResumeLayout(False)
        CType(Me.MainSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplit.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)
        InitializeReviewPanel()
    End Sub

End Class
