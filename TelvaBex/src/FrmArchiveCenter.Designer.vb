Partial Class FrmArchiveCenter
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmArchiveCenter))
        SuspendLayout()
        ' FrmArchiveCenter
        Name = "FrmArchiveCenter"
        Text = "الأرشيف الكامل"
        IconOptions.Image = My.Resources.Resources.OS_png
        Font = New Font("Segoe UI", 10F)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        KeyPreview = True
        ClientSize = New Size(1366, 768)
        MinimumSize = New Size(1100, 620)
        Root = New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 4,
            .Padding = New Padding(12, 8, 12, 4)
        }
        Root.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Root.RowStyles.Add(New RowStyle(SizeType.Absolute, 52F))
        Root.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Root.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        Root.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        HeaderBar = New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 3,
            .RowCount = 1,
            .Margin = New Padding(0)
        }
        HeaderBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190F))
        HeaderBar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        HeaderBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        HeaderBar.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TitleLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Text = "الأرشيف الكامل",
            .Dock = DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        }
        TitleLabel.Appearance.Font = New Font("Segoe UI Semibold", 16F)
        TitleLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        TitleLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TitleLabel.Appearance.Options.UseTextOptions = True
        SearchBox = New DevExpress.XtraEditors.ButtonEdit() With {
            .Name = "SearchBox",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 8, 12, 8)
        }
        SearchBox.Properties.AutoHeight = False
        SearchBox.Properties.NullValuePrompt = "ابحث في أسماء الملفات وداخل نصوصها…"
        SearchBox.Properties.Appearance.Font = New Font("Segoe UI", 11F)
        SearchBox.Properties.Appearance.Options.UseFont = True
        SearchBox.Properties.Buttons.Clear()
        Dim searchButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        searchButton.ImageOptions.SvgImage = CType(resources.GetObject("SearchIcon"), DevExpress.Utils.Svg.SvgImage)
        searchButton.ImageOptions.SvgImageSize = New Size(18, 18)
        SearchBox.Properties.Buttons.Add(searchButton)
        Commands = New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .WrapContents = False,
            .RightToLeft = RightToLeft.Yes,
            .Margin = New Padding(0, 6, 0, 6)
        }
        AddFiles = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "AddFiles",
            .Text = "إضافة ملفات",
            .Size = New Size(132, 38)
        }
        NewFolder = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "NewFolder",
            .Text = "مجلد جديد",
            .Size = New Size(118, 38)
        }
        RecordAudio = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "RecordAudio",
            .Visible = False,
            .Text = "تسجيل صوتي",
            .Size = New Size(132, 38)
        }
        FiltersToggle = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "FiltersToggle",
            .Text = "تصفية",
            .Size = New Size(104, 38)
        }
        ToggleView = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "ToggleView",
            .Text = "",
            .Size = New Size(40, 38)
        }
        MoreButton = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "MoreButton",
            .Text = "",
            .Size = New Size(40, 38)
        }
        AddFiles.ToolTip = "رفع ملفات إلى المجلد أو السجل المحدد (أو اسحبها إلى القائمة، أو Ctrl+V)"
        NewFolder.ToolTip = "مجلد عام جديد داخل المجلد المحدد"
        RecordAudio.ToolTip = "تسجيل صوتي يُحفظ في أرشيف السجل المحدد"
        FiltersToggle.ToolTip = "تصفية بنوع الملف والتاريخ والإصدارات السابقة"
        ToggleView.ToolTip = "التبديل بين البطاقات والجدول"
        MoreButton.ToolTip = "المزيد: طلبات التجهيز، التجهيز التلقائي، المعاينة، التحديث"
        AddFiles.AccessibleName = AddFiles.Text
        NewFolder.AccessibleName = NewFolder.Text
        RecordAudio.AccessibleName = RecordAudio.Text
        FiltersToggle.AccessibleName = FiltersToggle.Text
        ToggleView.AccessibleName = "طريقة العرض"
        MoreButton.AccessibleName = "المزيد"
        AddFiles.ImageOptions.SvgImage = CType(resources.GetObject("AddFilesIcon"), DevExpress.Utils.Svg.SvgImage)
        NewFolder.ImageOptions.SvgImage = CType(resources.GetObject("NewFolderIcon"), DevExpress.Utils.Svg.SvgImage)
        Dim recordAudioIcon As Object = resources.GetObject("RecordAudioIcon")
        RecordAudio.ImageOptions.SvgImage = If(TypeOf recordAudioIcon Is DevExpress.Utils.Svg.SvgImage, CType(recordAudioIcon, DevExpress.Utils.Svg.SvgImage), DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(recordAudioIcon)))))
        FiltersToggle.ImageOptions.SvgImage = CType(resources.GetObject("FiltersToggleIcon"), DevExpress.Utils.Svg.SvgImage)
        ToggleView.ImageOptions.SvgImage = CType(resources.GetObject("ToggleViewIcon"), DevExpress.Utils.Svg.SvgImage)
        MoreButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("MoreSvg"))))
        For Each commandButton In {AddFiles, NewFolder, RecordAudio, FiltersToggle, ToggleView, MoreButton}
            commandButton.Appearance.Font = New Font("Segoe UI", 10F)
            commandButton.Appearance.Options.UseFont = True
            commandButton.ImageOptions.SvgImageSize = New Size(18, 18)
            commandButton.ImageOptions.Location = If(commandButton.Text = String.Empty, DevExpress.XtraEditors.ImageLocation.MiddleLeft, DevExpress.XtraEditors.ImageLocation.MiddleRight)
            commandButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
            commandButton.Margin = New Padding(0, 0, 6, 0)
            Commands.Controls.Add(commandButton)
        Next
        AddFiles.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Default
        AddFiles.Appearance.Font = New Font("Segoe UI Semibold", 10F)
        RecordAudio.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Default
        HeaderBar.Controls.Add(TitleLabel, 0, 0)
        HeaderBar.Controls.Add(SearchBox, 1, 0)
        HeaderBar.Controls.Add(Commands, 2, 0)
        MoreMenu = New ContextMenuStrip(components) With {
            .RightToLeft = RightToLeft.Yes,
            .Font = New Font("Segoe UI", 10F)
        }
        Jobs = New ToolStripMenuItem("طلبات التجهيز للبحث") With {.Name = "Jobs"}
        PrepareAuto = New ToolStripMenuItem("تجهيز الملفات الجديدة للبحث تلقائيًا") With {
            .Name = "PrepareAuto",
            .CheckOnClick = True,
            .Available = False
        }
        PreviewToggle = New ToolStripMenuItem("إظهار المعاينة") With {
            .Name = "PreviewToggle",
            .CheckOnClick = False
        }
        FolderAccess = New ToolStripMenuItem("صلاحيات المجلد المحدد") With {
            .Name = "FolderAccess",
            .Available = False
        }
        Diagnostics = New ToolStripMenuItem("تشخيص روابط الأرشيف") With {
            .Name = "Diagnostics",
            .Available = False
        }
        RefreshFiles = New ToolStripMenuItem("تحديث") With {
            .Name = "RefreshFiles",
            .ShortcutKeyDisplayString = "F5"
        }
        Jobs.Image = DevExpress.Utils.Svg.SvgBitmap.Create(CType(resources.GetObject("JobsIcon"), DevExpress.Utils.Svg.SvgImage)).Render(New Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)
        PreviewToggle.Image = DevExpress.Utils.Svg.SvgBitmap.Create(CType(resources.GetObject("PreviewToggleIcon"), DevExpress.Utils.Svg.SvgImage)).Render(New Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)
        FolderAccess.Image = DevExpress.Utils.Svg.SvgBitmap.Create(CType(resources.GetObject("FolderAccessIcon"), DevExpress.Utils.Svg.SvgImage)).Render(New Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)
        RefreshFiles.Image = DevExpress.Utils.Svg.SvgBitmap.Create(CType(resources.GetObject("RefreshFilesIcon"), DevExpress.Utils.Svg.SvgImage)).Render(New Size(16, 16), Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)
        MoreMenu.Items.AddRange(New ToolStripItem() {RefreshFiles, PreviewToggle, New ToolStripSeparator(), Jobs, PrepareAuto, FolderAccess, Diagnostics})
        Filters = New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .WrapContents = False,
            .RightToLeft = RightToLeft.Yes,
            .Padding = New Padding(0, 0, 0, 6),
            .Visible = False
        }
        ExtensionFilter = New DevExpress.XtraEditors.ButtonEdit() With {
            .Name = "ExtensionFilter",
            .Width = 170
        }
        ExtensionFilter.Properties.NullValuePrompt = "نوع الملف مثل pdf"
        ExtensionFilter.Properties.Buttons.Clear()
        Dim extensionButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        extensionButton.ImageOptions.SvgImage = CType(resources.GetObject("FileIcon"), DevExpress.Utils.Svg.SvgImage)
        extensionButton.ImageOptions.SvgImageSize = New Size(16, 16)
        ExtensionFilter.Properties.Buttons.Add(extensionButton)
        FromFilter = New DevExpress.XtraEditors.DateEdit() With {
            .Name = "FromFilter",
            .Width = 160
        }
        ToFilter = New DevExpress.XtraEditors.DateEdit() With {
            .Name = "ToFilter",
            .Width = 160
        }
        FromFilter.Properties.NullValuePrompt = "من تاريخ"
        ToFilter.Properties.NullValuePrompt = "إلى تاريخ"
        For Each dateBox In {FromFilter, ToFilter}
            dateBox.EditValue = Nothing
            dateBox.Properties.Buttons.Clear()
            Dim dateButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
            dateButton.ImageOptions.SvgImage = CType(resources.GetObject("CalendarIcon"), DevExpress.Utils.Svg.SvgImage)
            dateButton.ImageOptions.SvgImageSize = New Size(16, 16)
            dateBox.Properties.Buttons.Add(dateButton)
            dateBox.Properties.CalendarTimeProperties.Buttons.Clear()
            dateBox.Margin = New Padding(0, 0, 8, 0)
        Next
        ExtensionFilter.Margin = New Padding(0, 0, 8, 0)
        HistoryFilter = New DevExpress.XtraEditors.CheckEdit() With {
            .Name = "HistoryFilter",
            .Text = "يشمل الإصدارات السابقة",
            .Width = 210
        }
        Filters.Controls.AddRange(New Control() {ExtensionFilter, FromFilter, ToFilter, HistoryFilter})
        MainSplit = New SplitContainer() With {
            .Dock = DockStyle.Fill,
            .RightToLeft = RightToLeft.No,
            .Size = New Size(1340, 560),
            .SplitterDistance = 1080,
            .Panel1MinSize = 700,
            .Panel2MinSize = 220,
            .FixedPanel = FixedPanel.Panel2,
            .SplitterWidth = 6
        }
        NavigationTree = New DevExpress.XtraTreeList.TreeList() With {
            .Name = "NavigationTree",
            .Dock = DockStyle.Fill,
            .RightToLeft = RightToLeft.Yes
        }
        NavigationTree.OptionsBehavior.Editable = False
        NavigationTree.AllowDrop = True
        NavigationTree.OptionsView.ShowColumns = False
        NavigationTree.OptionsView.ShowIndicator = False
        NavigationTree.OptionsView.ShowHorzLines = False
        NavigationTree.OptionsView.ShowVertLines = False
        NavigationTree.Columns.Add(New DevExpress.XtraTreeList.Columns.TreeListColumn With {.Caption = "الأرشيف", .FieldName = "Caption", .Visible = True})
        SilaGridAlignment.CenterAllColumns(NavigationTree)
        NavigationTree.OptionsSelection.EnableAppearanceFocusedCell = False
        NavigationTree.Appearance.Row.Font = New Font("Segoe UI", 10F)
        NavigationTree.Appearance.Row.Options.UseFont = True
        NavigationTree.RowHeight = 32
        TreeIcons = New DevExpress.Utils.SvgImageCollection(components)
        TreeIcons.Add("all", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("AllSvg")))))
        TreeIcons.Add("folder", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("FolderSvg")))))
        TreeIcons.Add("source", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SourceSvg")))))
        TreeIcons.Add("record", DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("RecordSvg")))))
        NavigationTree.StateImageList = TreeIcons
        MainSplit.Panel2.Controls.Add(NavigationTree)
        ContentSplit = New SplitContainer() With {
            .Dock = DockStyle.Fill,
            .RightToLeft = RightToLeft.No,
            .Size = New Size(1080, 560),
            .SplitterDistance = 440,
            .Panel1MinSize = 340,
            .Panel2MinSize = 360,
            .SplitterWidth = 6
        }
        ContentSplit.Panel1Collapsed = False
        PreviewPanel = New Panel() With {
            .Dock = DockStyle.Fill,
            .Padding = New Padding(8, 0, 0, 0)
        }
        PreviewHost = New Panel() With {.Dock = DockStyle.Fill}
        Preview = New UcArchivePreview()
        Preview.Name = "Preview"
        Preview.Dock = DockStyle.Fill
        Preview.CommandSet = ArchivePreviewCommands.ViewOnly
        PreviewHost.Controls.Add(Preview)
        FileDetails = New TableLayoutPanel() With {
            .Dock = DockStyle.Bottom,
            .AutoSize = True,
            .ColumnCount = 1,
            .Padding = New Padding(4, 10, 4, 4)
        }
        FileDetails.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        FileTitleLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Name = "FileTitleLabel",
            .Dock = DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        }
        FileTitleLabel.Appearance.Font = New Font("Segoe UI Semibold", 12F)
        FilePathLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Name = "FilePathLabel",
            .Dock = DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        }
        FileMetaLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Name = "FileMetaLabel",
            .Dock = DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        }
        For Each detailLabel In {FileTitleLabel, FilePathLabel, FileMetaLabel}
            detailLabel.Appearance.Options.UseFont = True
            detailLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            detailLabel.Appearance.Options.UseTextOptions = True
            detailLabel.Margin = New Padding(0, 0, 0, 4)
        Next
        FileActions = New FlowLayoutPanel() With {
            .Name = "FileActions",
            .Dock = DockStyle.Fill,
            .AutoSize = True,
            .WrapContents = True,
            .RightToLeft = RightToLeft.Yes,
            .Margin = New Padding(0, 6, 0, 0)
        }
        OpenFile = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "OpenFile",
            .Text = "فتح"
        }
        OpenRecord = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "OpenRecord",
            .Text = "المستند الأصلي"
        }
        OpenRecordArchive = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "OpenRecordArchive",
            .Text = "أرشيف السجل"
        }
        EditMetadata = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "EditMetadata",
            .Text = "تعديل العنوان"
        }
        SendWhatsApp = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "SendWhatsApp",
            .Text = "واتساب"
        }
        ExportFiles = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "ExportFiles",
            .Text = "تنزيل"
        }
        PrepareSearch = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "PrepareSearch",
            .Text = "تجهيز للبحث"
        }
        OpenFile.ToolTip = "فتح الملف ببرنامجه في الجهاز"
        OpenRecord.ToolTip = "فتح الفاتورة أو السند أو البطاقة التي يتبعها الملف"
        OpenRecordArchive.ToolTip = "كل مرفقات هذا السجل مع المسح الضوئي والإصدارات"
        EditMetadata.ToolTip = "تعديل عنوان الملف ووصفه"
        SendWhatsApp.ToolTip = "إرسال الملفات المحددة بواتساب"
        ExportFiles.ToolTip = "حفظ الملفات المحددة في مجلد على الجهاز"
        PrepareSearch.ToolTip = "قراءة نص الملفات المحددة ليُبحث داخلها"
        OpenFile.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("OpenExternalSvg"))))
        OpenRecord.ImageOptions.SvgImage = CType(resources.GetObject("OpenRecordIcon"), DevExpress.Utils.Svg.SvgImage)
        OpenRecordArchive.ImageOptions.SvgImage = CType(resources.GetObject("OpenRecordArchiveIcon"), DevExpress.Utils.Svg.SvgImage)
        EditMetadata.ImageOptions.SvgImage = CType(resources.GetObject("EditMetadataIcon"), DevExpress.Utils.Svg.SvgImage)
        SendWhatsApp.ImageOptions.SvgImage = CType(resources.GetObject("SendWhatsAppIcon"), DevExpress.Utils.Svg.SvgImage)
        ExportFiles.ImageOptions.SvgImage = CType(resources.GetObject("ExportFilesIcon"), DevExpress.Utils.Svg.SvgImage)
        PrepareSearch.ImageOptions.SvgImage = CType(resources.GetObject("PrepareSearchIcon"), DevExpress.Utils.Svg.SvgImage)
        For Each actionButton In {OpenFile, OpenRecord, OpenRecordArchive, EditMetadata, SendWhatsApp, ExportFiles, PrepareSearch}
            actionButton.AccessibleName = actionButton.Text
            actionButton.AutoSize = True
            actionButton.MinimumSize = New Size(0, 34)
            actionButton.Padding = New Padding(6, 0, 6, 0)
            actionButton.Margin = New Padding(0, 0, 6, 6)
            actionButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
            actionButton.Appearance.Font = New Font("Segoe UI", 9.5F)
            actionButton.Appearance.Options.UseFont = True
            actionButton.ImageOptions.SvgImageSize = New Size(16, 16)
            actionButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
            FileActions.Controls.Add(actionButton)
        Next
        FileDetails.Controls.Add(FileTitleLabel, 0, 0)
        FileDetails.Controls.Add(FilePathLabel, 0, 1)
        FileDetails.Controls.Add(FileMetaLabel, 0, 2)
        FileDetails.Controls.Add(FileActions, 0, 3)
        PreviewPanel.Controls.Add(PreviewHost)
        PreviewPanel.Controls.Add(FileDetails)
        ContentSplit.Panel1.Controls.Add(PreviewPanel)
        FileGrid = New DevExpress.XtraGrid.GridControl() With {
            .Name = "FileGrid",
            .Dock = DockStyle.Fill,
            .RightToLeft = RightToLeft.Yes,
            .AllowDrop = True
        }
        FileView = New DevExpress.XtraGrid.Views.Grid.GridView(FileGrid)
        Tiles = New DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView(FileGrid)
        FileGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {FileView, Tiles})
        FileGrid.MainView = Tiles
        FileView.OptionsBehavior.Editable = False
        FileView.OptionsView.ShowGroupPanel = False
        FileView.OptionsView.ShowIndicator = False
        FileView.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.False
        FileView.OptionsView.ColumnAutoWidth = False
        FileView.OptionsSelection.MultiSelect = True
        FileView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        FileView.OptionsSelection.EnableAppearanceFocusedCell = False
        FileView.Appearance.Row.Font = New Font("Segoe UI", 10F)
        FileView.Appearance.Row.Options.UseFont = True
        FileView.RowHeight = 34
        Dim columnFields As String() = {"Title", "SourceName", "SheetName", "RecordTitle", "FileType", "SavedAt", "SearchState", "MatchReason"}
        Dim columnLabels As String() = {"العنوان", "المصدر", "الدفتر / المجلد", "السجل", "النوع", "التاريخ", "البحث", "سبب المطابقة"}
        For columnIndex As Integer = 0 To columnFields.Length - 1
            FileView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
                .FieldName = columnFields(columnIndex),
                .Caption = columnLabels(columnIndex),
                .Visible = True,
                .VisibleIndex = columnIndex,
                .Width = If(columnIndex = 0, 260, If(columnIndex = 4, 70, 130))
            })
        Next
        SilaGridAlignment.CenterAllColumns(FileView)
        Dim titleColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Title"}
        Dim descriptionColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "TileDescription"}
        Dim thumbnailColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Thumbnail"}
        Tiles.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {titleColumn, descriptionColumn, thumbnailColumn})
        SilaGridAlignment.CenterAllColumns(Tiles)
        Tiles.ColumnSet.TextColumn = titleColumn
        Tiles.ColumnSet.DescriptionColumn = descriptionColumn
        Tiles.ColumnSet.LargeImageColumn = thumbnailColumn
        Tiles.OptionsView.Style = DevExpress.XtraGrid.Views.WinExplorer.WinExplorerViewStyle.Tiles
        Tiles.OptionsViewStyles.Tiles.ItemWidth = 300
        Tiles.OptionsViewStyles.Tiles.ImageSize = New Size(72, 72)
        Tiles.OptionsViewStyles.Tiles.HorizontalIndent = 10
        Tiles.OptionsViewStyles.Tiles.VerticalIndent = 12
        For Each tileAppearance In {Tiles.Appearance.ItemNormal, Tiles.Appearance.ItemSelected, Tiles.Appearance.ItemHovered, Tiles.Appearance.ItemDescriptionNormal, Tiles.Appearance.ItemDescriptionSelected, Tiles.Appearance.ItemDescriptionHovered}
            tileAppearance.Font = New Font("Segoe UI", 10F)
            tileAppearance.Options.UseFont = True
        Next
        Tiles.OptionsSelection.MultiSelect = True
        Tiles.OptionsView.ShowCheckBoxes = True
        FilePlaceholder = CType(resources.GetObject("FileIcon"), DevExpress.Utils.Svg.SvgImage)
        ContentSplit.Panel2.Controls.Add(FileGrid)
        MainSplit.Panel1.Controls.Add(ContentSplit)
        Footer = New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 3,
            .RowCount = 1,
            .Margin = New Padding(0)
        }
        Footer.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        Footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 92F))
        Footer.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 92F))
        Footer.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        NextPage = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "NextPage",
            .Text = "التالي",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 2, 0, 2),
            .PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        }
        PreviousPage = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "PreviousPage",
            .Text = "السابق",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 2, 0, 2),
            .PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        }
        NextPage.ImageOptions.SvgImage = CType(resources.GetObject("NextIcon"), DevExpress.Utils.Svg.SvgImage)
        PreviousPage.ImageOptions.SvgImage = CType(resources.GetObject("BackIcon"), DevExpress.Utils.Svg.SvgImage)
        NextPage.ImageOptions.SvgImageSize = New Size(16, 16)
        PreviousPage.ImageOptions.SvgImageSize = New Size(16, 16)
        StatusLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Dock = DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        }
        StatusLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        StatusLabel.Appearance.Font = New Font("Segoe UI", 9.5F)
        StatusLabel.Appearance.Options.UseFont = True
        StatusLabel.Appearance.Options.UseTextOptions = True
        Footer.Controls.Add(StatusLabel, 0, 0)
        Footer.Controls.Add(PreviousPage, 1, 0)
        Footer.Controls.Add(NextPage, 2, 0)
        Root.Controls.Add(HeaderBar, 0, 0)
        Root.Controls.Add(Filters, 0, 1)
        Root.Controls.Add(MainSplit, 0, 2)
        Root.Controls.Add(Footer, 0, 3)
        Controls.Add(Root)
        AutoScaleMode = AutoScaleMode.Dpi
        AutoScaleDimensions = New SizeF(96F, 96F)
        ResumeLayout(False)
    End Sub

End Class
