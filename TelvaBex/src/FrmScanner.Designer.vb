Partial Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim componentResourceManager As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmScanner))
        GroupPanel = New DevExpress.XtraEditors.GroupControl()
        GroupList = New DevExpress.XtraTreeList.TreeList()
        GroupCaption = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        GroupNameInput = New DevExpress.XtraEditors.TextEdit()
        GroupCreatePanel = New TableLayoutPanel()
        BtnGroupChild = New DevExpress.XtraEditors.SimpleButton()
        GroupIcons = New DevExpress.Utils.SvgImageCollection(components)
        GroupCommands = New TableLayoutPanel()
        BtnGroupNew = New DevExpress.XtraEditors.SimpleButton()
        BtnGroupRename = New DevExpress.XtraEditors.SimpleButton()
        BtnGroupDelete = New DevExpress.XtraEditors.SimpleButton()
        BtnWhatsApp = New DevExpress.XtraEditors.SimpleButton()
        BtnGroups = New DevExpress.XtraEditors.SimpleButton()
        ' 
        ' GroupPanel
        ' 
        GroupPanel.Name = "GroupPanel"
        GroupPanel.Text = "المجلدات والملفات"
        GroupPanel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        GroupPanel.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 10F, System.Drawing.FontStyle.Bold)
        GroupPanel.AppearanceCaption.Options.UseFont = True
        GroupPanel.Dock = DockStyle.Fill
        GroupPanel.Width = 420
        GroupPanel.Padding = New Padding(0)
        ' 
        ' GroupList
        ' 
        GroupList.Name = "GroupList"
        GroupList.Dock = DockStyle.Fill
        GroupList.RowHeight = 36
        GroupList.Appearance.Row.Font = New Font("Segoe UI", 10F)
        GroupList.Appearance.Row.Options.UseFont = True
        GroupList.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GroupList.Appearance.Row.Options.UseTextOptions = True
        GroupList.SelectImageList = GroupIcons
        GroupList.Columns.Add(GroupCaption)
        ' 
        ' GroupSearch
        ' 
        GroupSearch = New DevExpress.XtraEditors.TextEdit()
        GroupSearch.Name = "GroupSearch"
        GroupSearch.Dock = DockStyle.Top
        GroupSearch.Properties.AutoHeight = False
        GroupSearch.Height = 36
        GroupSearch.Properties.NullValuePrompt = "ابحث عن ملف أو مجلد أو نوع..."
        ' 
        ' GroupFileText
        ' 
        GroupFileText = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        GroupList.RepositoryItems.Add(GroupFileText)
        GroupCaption.ColumnEdit = GroupFileText
        GroupList.OptionsBehavior.AutoNodeHeight = True
        GroupList.OptionsSelection.MultiSelect = True
        GroupList.OptionsView.ShowCheckBoxes = True
        GroupList.OptionsBehavior.AllowRecursiveNodeChecking = True
        GroupList.OptionsBehavior.AllowIndeterminateCheckState = True
        GroupList.OptionsFilter.FilterMode = CType(4, DevExpress.XtraTreeList.FilterMode)
        ' 
        ' GroupFileIcons
        ' 
        GroupFileIcons = New DevExpress.Utils.ImageCollection(components)
        GroupFileIcons.ImageSize = New Size(24, 26)
        GroupList.StateImageList = GroupFileIcons
        ' 
        ' GroupCaption
        ' 
        GroupCaption.FieldName = "Caption"
        GroupCaption.AppearanceCell.Options.UseTextOptions = True
        GroupCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GroupCaption.AppearanceHeader.Options.UseTextOptions = True
        GroupCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GroupCaption.Visible = True
        GroupCaption.VisibleIndex = 0
        GroupList.OptionsBehavior.Editable = False
        GroupList.OptionsView.ShowColumns = False
        GroupList.OptionsView.ShowIndicator = False
        GroupList.OptionsView.ShowHorzLines = False
        GroupList.OptionsView.ShowVertLines = False
        GroupList.OptionsView.AutoWidth = True
        GroupCaption.Width = 240
        GroupList.OptionsSelection.EnableAppearanceFocusedCell = False
        GroupList.OptionsSelection.EnableAppearanceFocusedRow = True
        GroupList.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        GroupIcons.Add("folder", CType(componentResourceManager.GetObject("ArchiveFolder"), DevExpress.Utils.Svg.SvgImage))
        GroupList.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ' 
        ' GroupCommands
        ' 
        GroupCommands.Dock = DockStyle.Bottom
        GroupCommands.Height = 44
        GroupCommands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        GroupPanel.Controls.Add(GroupList)
        GroupPanel.Controls.Add(GroupCommands)
        GroupPanel.Controls.Add(GroupCreatePanel)
        GroupPanel.Controls.Add(GroupSearch)
        GroupCreatePanel.Dock = DockStyle.Top
        GroupCreatePanel.Height = 86
        GroupCreatePanel.Padding = New Padding(3)
        GroupCreatePanel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        GroupCreatePanel.ColumnCount = 2
        GroupCreatePanel.RowCount = 2
        GroupCreatePanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupCreatePanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        GroupCreatePanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        GroupCreatePanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        GroupCreatePanel.Controls.Add(GroupNameInput, 0, 0)
        GroupCreatePanel.SetColumnSpan(GroupNameInput, 2)
        GroupCreatePanel.Controls.Add(BtnGroupNew, 0, 1)
        GroupCreatePanel.Controls.Add(BtnGroupChild, 1, 1)
        GroupNameInput.Dock = DockStyle.Fill
        BtnGroupNew.Dock = DockStyle.Fill
        BtnGroupChild.Dock = DockStyle.Fill
        ' 
        ' GroupNameInput
        ' 
        GroupNameInput.Name = "GroupNameInput"
        GroupNameInput.Size = New Size(238, 28)
        GroupNameInput.Properties.AutoHeight = False
        GroupNameInput.Properties.NullValuePrompt = "اكتب اسم المجلد أو الفرع..."
        GroupNameInput.Properties.MaxLength = 255
        GroupNameInput.ToolTip = "اكتب الاسم ثم اختر مجلدًا جديدًا أو فرعًا داخل المجلد المحدد"
        ' 
        ' BtnGroupChild
        ' 
        BtnGroupChild.Name = "BtnGroupChild"
        BtnGroupChild.Text = "فرع جديد"
        BtnGroupChild.Size = New Size(116, 36)
        BtnGroupChild.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnGroupChild.ImageOptions.SvgImage")
        BtnGroupChild.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnGroupChild.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        ' 
        ' BtnGroupNew
        ' 
        BtnGroupNew.Name = "BtnGroupNew"
        BtnGroupNew.ToolTip = "إنشاء مجموعة جديدة"
        ' 
        ' BtnGroupRename
        ' 
        BtnGroupRename.Name = "BtnGroupRename"
        BtnGroupRename.ToolTip = "إعادة تسمية المجموعة"
        ' 
        ' BtnGroupDelete
        ' 
        BtnGroupDelete.Name = "BtnGroupDelete"
        BtnGroupDelete.ToolTip = "حذف المجموعة الفارغة"
        ' 
        ' BtnWhatsApp
        ' 
        BtnWhatsApp.Name = "BtnWhatsApp"
        BtnWhatsApp.Text = "إرسال واتساب"
        BtnWhatsApp.ToolTip = "حفظ المحدد وتجهيز إرساله عبر واتساب"
        BtnWhatsApp.Size = New Size(138, 36)
        ' 
        ' BtnGroups
        ' 
        BtnGroups.Name = "BtnGroups"
        BtnGroups.Text = "المجلدات"
        BtnGroups.ToolTip = "إظهار أو طي قائمة المجموعات"
        BtnGroups.Size = New Size(120, 36)
        ' 
        ' ArchiveRoot
        ' 
        ArchiveRoot = New TableLayoutPanel()
        ArchiveRoot.Name = "ArchiveRoot"
        ' 
        ' ArchiveTitle
        ' 
        ArchiveTitle = New DevExpress.XtraEditors.LabelControl()
        ArchiveTitle.Name = "ArchiveTitle"
        ' 
        ' ArchiveActions
        ' 
        ArchiveActions = New FlowLayoutPanel()
        ArchiveActions.Name = "ArchiveActions"
        ' 
        ' ArchiveSplit
        ' 
        ArchiveSplit = New SplitContainer()
        ArchiveSplit.Name = "ArchiveSplit"
        ' 
        ' PreviewRoot
        ' 
        PreviewRoot = New TableLayoutPanel()
        PreviewRoot.Name = "PreviewRoot"
        ' 
        ' PreviewActions
        ' 
        PreviewActions = New FlowLayoutPanel()
        PreviewActions.Name = "PreviewActions"
        ' 
        ' PreviewHost
        ' 
        PreviewHost = New Panel()
        PreviewHost.Name = "PreviewHost"
        ' 
        ' DocumentImage
        ' 
        DocumentImage = New DevExpress.XtraEditors.PictureEdit()
        DocumentImage.Name = "DocumentImage"
        ' 
        ' PdfPreview
        ' 
        PdfPreview = New DevExpress.XtraPdfViewer.PdfViewer()
        PdfPreview.Name = "PdfPreview"
        ' 
        ' WordPreview
        ' 
        WordPreview = New DevExpress.XtraRichEdit.RichEditControl()
        WordPreview.Name = "WordPreview"
        ' 
        ' ExcelPreview
        ' 
        ExcelPreview = New DevExpress.XtraSpreadsheet.SpreadsheetControl()
        ExcelPreview.Name = "ExcelPreview"
        ' 
        ' EmptyPreview
        ' 
        EmptyPreview = New DevExpress.XtraEditors.LabelControl()
        EmptyPreview.Name = "EmptyPreview"
        ' 
        ' ArchiveStatus
        ' 
        ArchiveStatus = New DevExpress.XtraEditors.LabelControl()
        ArchiveStatus.Name = "ArchiveStatus"
        ' 
        ' ArchiveBarManager
        ' 
        ArchiveBarManager = New DevExpress.XtraBars.BarManager(components)
        ' 
        ' ArchiveMenu
        ' 
        ArchiveMenu = New DevExpress.XtraBars.PopupMenu(components)
        ArchiveMenu.Name = "ArchiveMenu"
        ' 
        ' MenuDelete
        ' 
        MenuDelete = New DevExpress.XtraBars.BarButtonItem()
        MenuDelete.Name = "MenuDelete"
        ' 
        ' MenuDeleteAll
        ' 
        MenuDeleteAll = New DevExpress.XtraBars.BarButtonItem()
        MenuDeleteAll.Name = "MenuDeleteAll"
        ' 
        ' BtnRecordAudio
        ' 
        BtnRecordAudio = New DevExpress.XtraEditors.SimpleButton() With {
            .Name = "BtnRecordAudio",
            .Text = "تسجيل صوتي",
            .Size = New Size(124, 36),
            .Margin = New Padding(3)
        }
        BtnRecordAudio.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnRecordAudio.ImageOptions.SvgImage")
        BtnRecordAudio.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnRecordAudio.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnRecordAudio.ToolTip = BtnRecordAudio.Text
        ' 
        ' AudioPreview
        ' 
        AudioPreview = New UcArchiveAudioPlayer() With {.Dock = DockStyle.Fill, .Visible = False}
        ' 
        ' BtnAttachment
        ' 
        BtnAttachment = New DevExpress.XtraEditors.SimpleButton()
        BtnAttachment.Name = "BtnAttachment"
        ' 
        ' BtnPaste
        ' 
        BtnPaste = New DevExpress.XtraEditors.SimpleButton()
        BtnPaste.Name = "BtnPaste"
        ' 
        ' BtnPhoneUpload
        ' 
        BtnPhoneUpload = New DevExpress.XtraEditors.SimpleButton()
        BtnPhoneUpload.Name = "BtnPhoneUpload"
        ' 
        ' BtnScanMulti
        ' 
        BtnScanMulti = New DevExpress.XtraEditors.SimpleButton()
        BtnScanMulti.Name = "BtnScanMulti"
        ' 
        ' BtnVelratoScanner
        ' 
        BtnVelratoScanner = New DevExpress.XtraEditors.SimpleButton()
        BtnVelratoScanner.Name = "BtnVelratoScanner"
        ' 
        ' selectSource
        ' 
        selectSource = New DevExpress.XtraEditors.SimpleButton()
        selectSource.Name = "selectSource"
        ' 
        ' BtnSave
        ' 
        BtnSave = New DevExpress.XtraEditors.SimpleButton()
        BtnSave.Name = "BtnSave"
        ' 
        ' BtnNew
        ' 
        BtnNew = New DevExpress.XtraEditors.SimpleButton()
        BtnNew.Name = "BtnNew"
        ' 
        ' BtnMore
        ' 
        BtnMore = New DevExpress.XtraEditors.SimpleButton()
        BtnMore.Name = "BtnMore"
        ' 
        ' BtnApplyGroup
        ' 
        BtnApplyGroup = New DevExpress.XtraEditors.SimpleButton()
        BtnApplyGroup.Name = "BtnApplyGroup"
        ' 
        ' BtnFit
        ' 
        BtnFit = New DevExpress.XtraEditors.SimpleButton()
        BtnFit.Name = "BtnFit"
        ' 
        ' BtnWidth
        ' 
        BtnWidth = New DevExpress.XtraEditors.SimpleButton()
        BtnWidth.Name = "BtnWidth"
        ' 
        ' BtnActual
        ' 
        BtnActual = New DevExpress.XtraEditors.SimpleButton()
        BtnActual.Name = "BtnActual"
        ' 
        ' BtnZoomIn
        ' 
        BtnZoomIn = New DevExpress.XtraEditors.SimpleButton()
        BtnZoomIn.Name = "BtnZoomIn"
        ' 
        ' BtnZoomOut
        ' 
        BtnZoomOut = New DevExpress.XtraEditors.SimpleButton()
        BtnZoomOut.Name = "BtnZoomOut"
        ' 
        ' BtnRotate
        ' 
        BtnRotate = New DevExpress.XtraEditors.SimpleButton()
        BtnRotate.Name = "BtnRotate"
        ' 
        ' BtnPrevious
        ' 
        BtnPrevious = New DevExpress.XtraEditors.SimpleButton()
        BtnPrevious.Name = "BtnPrevious"
        ' 
        ' BtnNext
        ' 
        BtnNext = New DevExpress.XtraEditors.SimpleButton()
        BtnNext.Name = "BtnNext"
        ' 
        ' BtnFullScreen
        ' 
        BtnFullScreen = New DevExpress.XtraEditors.SimpleButton()
        BtnFullScreen.Name = "BtnFullScreen"
        ' 
        ' BtnCopy
        ' 
        BtnCopy = New DevExpress.XtraEditors.SimpleButton()
        BtnCopy.Name = "BtnCopy"
        ' 
        ' BtnExport
        ' 
        BtnExport = New DevExpress.XtraEditors.SimpleButton()
        BtnExport.Name = "BtnExport"
        ' 
        ' BtnOpen
        ' 
        BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        BtnOpen.Name = "BtnOpen"
        ' 
        ' BtnPrint
        ' 
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnPrint.Name = "BtnPrint"
        Me.SuspendLayout()
        ' 
        ' ArchiveRoot
        ' 
        CType(ArchiveSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ArchiveBarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ArchiveMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        ArchiveRoot.SuspendLayout()
        ArchiveRoot.Dock = DockStyle.Fill
        ArchiveRoot.ColumnCount = 1
        ArchiveRoot.RowCount = 3
        ArchiveRoot.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        ArchiveRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ArchiveRoot.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        ArchiveRoot.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        ArchiveRoot.Controls.Add(ArchiveActions, 0, 0)
        ArchiveRoot.Controls.Add(ArchiveSplit, 0, 1)
        ArchiveRoot.Controls.Add(ArchiveStatus, 0, 2)
        ' 
        ' ArchiveTitle
        ' 
        ArchiveTitle.Dock = DockStyle.Top
        ArchiveTitle.Height = 48
        ArchiveTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        ArchiveTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ArchiveTitle.Appearance.Options.UseTextOptions = True
        ArchiveTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ArchiveTitle.Appearance.Font = New Font("Segoe UI", 12F, FontStyle.Bold)
        ArchiveTitle.Appearance.Options.UseFont = True
        ArchiveTitle.Padding = New Padding(12, 0, 12, 0)
        ArchiveTitle.Text = "الأرشيف الإلكتروني"
        ' 
        ' ArchiveActions
        ' 
        ArchiveActions.Dock = DockStyle.Fill
        ArchiveActions.Padding = New Padding(6)
        ArchiveActions.WrapContents = True
        ArchiveActions.AutoSize = True
        ArchiveActions.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ArchiveActions.AutoScroll = True
        ArchiveActions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        BtnAttachment.Text = "إضافة ملفات"
        BtnAttachment.Size = New Size(115, 32)
        BtnAttachment.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnAttachment.ImageOptions.SvgImage")
        BtnAttachment.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnPaste.Text = "لصق"
        BtnPaste.Size = New Size(115, 32)
        BtnPhoneUpload.Text = "من الهاتف"
        BtnPhoneUpload.Size = New Size(115, 32)
        BtnPhoneUpload.Visible = False
        BtnPhoneUpload.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnPhoneUpload.ImageOptions.SvgImage")
        BtnPhoneUpload.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnScanMulti.Text = "مسح ضوئي"
        BtnScanMulti.Size = New Size(115, 32)
        BtnScanMulti.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnScanMulti.ImageOptions.SvgImage")
        BtnScanMulti.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnVelratoScanner.Text = "كاميرا المستندات"
        BtnVelratoScanner.Size = New Size(150, 32)
        BtnVelratoScanner.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnVelratoScanner.ImageOptions.SvgImage")
        BtnVelratoScanner.ImageOptions.SvgImageSize = New Size(20, 20)
        selectSource.Text = "اختيار الماسح"
        selectSource.Size = New Size(115, 32)
        selectSource.ImageOptions.SvgImage = componentResourceManager.GetObject("selectSource.ImageOptions.SvgImage")
        selectSource.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnSave.Text = "حفظ الدفعة"
        BtnSave.Size = New Size(115, 32)
        BtnSave.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnSave.ImageOptions.SvgImage")
        BtnSave.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnSave.ImageOptions.SvgImageColorizationMode = CType(3, DevExpress.Utils.SvgImageColorizationMode)
        BtnNew.Text = "تحديث"
        BtnNew.Size = New Size(115, 32)
        BtnNew.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnNew.ImageOptions.SvgImage")
        BtnNew.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnMore.Text = "المزيد"
        BtnMore.Size = New Size(115, 32)
        BtnApplyGroup.Text = "تطبيق المجموعة"
        BtnApplyGroup.Size = New Size(150, 32)
        BtnFit.Text = "ملاءمة"
        BtnFit.Size = New Size(115, 32)
        BtnWidth.Text = "عرض الصفحة"
        BtnWidth.Size = New Size(115, 32)
        BtnActual.Text = "100%"
        BtnActual.Size = New Size(115, 32)
        BtnZoomIn.Text = "+"
        BtnZoomIn.Size = New Size(36, 32)
        BtnZoomOut.Text = "−"
        BtnZoomOut.Size = New Size(36, 32)
        BtnRotate.Text = "تدوير"
        BtnRotate.Size = New Size(115, 32)
        BtnPrevious.Text = "السابق"
        BtnPrevious.Size = New Size(115, 32)
        BtnNext.Text = "التالي"
        BtnNext.Size = New Size(115, 32)
        BtnFullScreen.Text = "ملء الشاشة"
        BtnFullScreen.Size = New Size(115, 32)
        BtnCopy.Text = "نسخ"
        BtnCopy.Size = New Size(115, 32)
        BtnExport.Text = "تصدير المحدد"
        BtnExport.Size = New Size(115, 32)
        BtnOpen.Text = "فتح خارجي"
        BtnOpen.Size = New Size(115, 32)
        BtnPrint.Text = "طباعة"
        BtnPrint.Size = New Size(115, 32)
        BtnPrint.ImageOptions.SvgImage = componentResourceManager.GetObject("BtnPrint.ImageOptions.SvgImage")
        BtnPrint.ImageOptions.SvgImageSize = New Size(20, 20)
        ArchiveActions.Controls.Add(BtnAttachment)
        ArchiveActions.Controls.Add(BtnRecordAudio)
        ArchiveActions.Controls.Add(BtnPaste)
        ArchiveActions.Controls.Add(BtnScanMulti)
        ArchiveActions.Controls.Add(BtnVelratoScanner)
        ArchiveActions.Controls.Add(BtnPhoneUpload)
        ArchiveActions.Controls.Add(selectSource)
        ArchiveActions.Controls.Add(BtnSave)
        ArchiveActions.Controls.Add(BtnNew)
        ArchiveActions.Controls.Add(BtnMore)
        ArchiveActions.Controls.Add(BtnWhatsApp)
        ArchiveActions.Controls.Add(BtnGroups)
        ArchiveSplit.Dock = DockStyle.Fill
        ArchiveSplit.RightToLeft = System.Windows.Forms.RightToLeft.No
        ArchiveSplit.Size = New Size(1280, 560)
        ArchiveSplit.Panel1MinSize = 300
        ArchiveSplit.Panel2MinSize = 300
        ArchiveSplit.SplitterDistance = 850
        ArchiveSplit.FixedPanel = FixedPanel.Panel2
        ArchiveSplit.Panel1.Controls.Add(PreviewRoot)
        ArchiveSplit.Panel2.Controls.Add(GroupPanel)
        ' 
        ' PreviewRoot
        ' 
        PreviewRoot.Dock = DockStyle.Fill
        PreviewRoot.ColumnCount = 1
        PreviewRoot.RowCount = 2
        PreviewRoot.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        PreviewRoot.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        PreviewRoot.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        PreviewRoot.Controls.Add(PreviewActions, 0, 0)
        PreviewRoot.Controls.Add(PreviewHost, 0, 1)
        ' 
        ' PreviewActions
        ' 
        PreviewActions.Dock = DockStyle.Fill
        PreviewActions.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        PreviewActions.AutoScroll = True
        PreviewActions.WrapContents = True
        PreviewActions.AutoSize = True
        PreviewActions.AutoSizeMode = AutoSizeMode.GrowAndShrink
        PreviewActions.Controls.Add(BtnFit)
        PreviewActions.Controls.Add(BtnWidth)
        PreviewActions.Controls.Add(BtnActual)
        PreviewActions.Controls.Add(BtnZoomIn)
        PreviewActions.Controls.Add(BtnZoomOut)
        PreviewActions.Controls.Add(BtnRotate)
        PreviewActions.Controls.Add(BtnPrevious)
        PreviewActions.Controls.Add(BtnNext)
        PreviewActions.Controls.Add(BtnFullScreen)
        PreviewActions.Controls.Add(BtnCopy)
        PreviewActions.Controls.Add(BtnExport)
        PreviewActions.Controls.Add(BtnOpen)
        PreviewActions.Controls.Add(BtnPrint)
        BtnFit.Width = 72
        BtnWidth.Width = 95
        BtnActual.Width = 65
        BtnRotate.Width = 64
        BtnPrevious.Width = 65
        BtnNext.Width = 65
        BtnFullScreen.Width = 92
        BtnCopy.Width = 60
        BtnExport.Width = 112
        BtnOpen.Width = 96
        BtnPrint.Width = 70
        ' 
        ' PreviewHost
        ' 
        PreviewHost.Dock = DockStyle.Fill
        DocumentImage.Dock = DockStyle.Fill
        DocumentImage.Visible = False
        PreviewHost.Controls.Add(DocumentImage)
        PdfPreview.Dock = DockStyle.Fill
        PdfPreview.Visible = False
        PreviewHost.Controls.Add(PdfPreview)
        WordPreview.Dock = DockStyle.Fill
        WordPreview.Visible = False
        PreviewHost.Controls.Add(WordPreview)
        ExcelPreview.Dock = DockStyle.Fill
        ExcelPreview.Visible = False
        PreviewHost.Controls.Add(ExcelPreview)
        EmptyPreview.Dock = DockStyle.Fill
        EmptyPreview.Visible = False
        PreviewHost.Controls.Add(AudioPreview)
        PreviewHost.Controls.Add(EmptyPreview)
        DocumentImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        DocumentImage.Properties.AllowZoom = DevExpress.Utils.DefaultBoolean.True
        DocumentImage.Properties.AllowScrollViaMouseDrag = True
        DocumentImage.Properties.ShowScrollBars = True
        DocumentImage.Properties.ReadOnly = True
        DocumentImage.Properties.ShowMenu = False
        DocumentImage.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        WordPreview.ReadOnly = True
        PdfPreview.ReadOnly = True
        WordPreview.DragDropMode = DevExpress.XtraRichEdit.DragDropMode.Manual
        ExcelPreview.ReadOnly = True
        EmptyPreview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        EmptyPreview.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EmptyPreview.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EmptyPreview.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        EmptyPreview.Appearance.Font = New Font("Segoe UI", 12F)
        EmptyPreview.Appearance.Options.UseFont = True
        EmptyPreview.Text = "اسحب الملفات هنا أو اضغط للصق"
        EmptyPreview.Visible = True
        ' 
        ' ArchiveStatus
        ' 
        ArchiveStatus.Dock = DockStyle.Fill
        ArchiveStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ArchiveStatus.Padding = New Padding(10, 0, 10, 0)
        ArchiveStatus.Text = "جاهز"
        ' 
        ' ArchiveBarManager
        ' 
        ArchiveBarManager.Form = Me
        ArchiveBarManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {MenuDelete, MenuDeleteAll})
        ArchiveBarManager.MaxItemId = 2
        ArchiveBarManager.SetPopupContextMenu(GroupList, ArchiveMenu)
        ArchiveMenu.Manager = ArchiveBarManager
        ArchiveMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(MenuDelete), New DevExpress.XtraBars.LinkPersistInfo(MenuDeleteAll, True)})
        ' 
        ' MenuDelete
        ' 
        MenuDelete.Id = 0
        ' 
        ' MenuDeleteAll
        ' 
        MenuDeleteAll.Id = 1
        MenuDelete.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("MenuDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        MenuDelete.ImageOptions.SvgImageSize = New Size(16, 16)
        MenuDeleteAll.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("MenuDeleteAll.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        MenuDeleteAll.ImageOptions.SvgImageSize = New Size(16, 16)
        MenuDelete.Caption = "حذف المحدد / إزالة غير المحفوظ"
        MenuDeleteAll.Caption = "حذف كامل الأرشيف نهائيًا…"
        BtnCopy.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnCopy.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnCopy.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnPaste.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnPaste.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPaste.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnFullScreen.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnFullScreen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnFullScreen.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnWidth.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnWidth.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnWidth.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnPrevious.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnPrevious.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrevious.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnActual.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnActual.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnActual.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnExport.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnExport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnExport.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnMore.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnMore.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnMore.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnGroups.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnGroups.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnGroups.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnApplyGroup.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnApplyGroup.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnApplyGroup.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnGroupNew.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnGroupNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnGroupNew.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnGroupDelete.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnGroupDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnGroupDelete.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnZoomIn.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnZoomIn.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnZoomIn.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnRotate.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnRotate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnRotate.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnFit.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnFit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnFit.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnGroupRename.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnGroupRename.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnGroupRename.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnWhatsApp.ImageOptions.Image = CType(componentResourceManager.GetObject("BtnWhatsApp.ImageOptions.Image"), Image)
        BtnZoomOut.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnZoomOut.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnZoomOut.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnOpen.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnOpen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnOpen.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnNext.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNext.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnGroupNew.Height = 36
        BtnGroupNew.Margin = New Padding(3)
        BtnGroupNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnGroupNew.ToolTip = BtnGroupNew.Text
        BtnGroupRename.Height = 36
        BtnGroupRename.Margin = New Padding(3)
        BtnGroupRename.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnGroupRename.ToolTip = BtnGroupRename.Text
        BtnGroupDelete.Height = 36
        BtnGroupDelete.Margin = New Padding(3)
        BtnGroupDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnGroupDelete.ToolTip = BtnGroupDelete.Text
        BtnWhatsApp.Height = 36
        BtnWhatsApp.Margin = New Padding(3)
        BtnWhatsApp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnWhatsApp.ToolTip = BtnWhatsApp.Text
        BtnGroups.Height = 36
        BtnGroups.Margin = New Padding(3)
        BtnGroups.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnGroups.ToolTip = BtnGroups.Text
        BtnAttachment.Height = 36
        BtnAttachment.Margin = New Padding(3)
        BtnAttachment.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAttachment.ToolTip = BtnAttachment.Text
        BtnPaste.Height = 36
        BtnPaste.Margin = New Padding(3)
        BtnPaste.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPaste.ToolTip = BtnPaste.Text
        BtnPhoneUpload.Height = 36
        BtnPhoneUpload.Margin = New Padding(3)
        BtnPhoneUpload.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPhoneUpload.ToolTip = BtnPhoneUpload.Text
        BtnScanMulti.Height = 36
        BtnScanMulti.Margin = New Padding(3)
        BtnScanMulti.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnScanMulti.ToolTip = BtnScanMulti.Text
        BtnVelratoScanner.Height = 36
        BtnVelratoScanner.Margin = New Padding(3)
        BtnVelratoScanner.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnVelratoScanner.ToolTip = BtnVelratoScanner.Text
        selectSource.Height = 36
        selectSource.Margin = New Padding(3)
        selectSource.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        selectSource.ToolTip = selectSource.Text
        BtnSave.Height = 36
        BtnSave.Margin = New Padding(3)
        BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSave.ToolTip = BtnSave.Text
        BtnNew.Height = 36
        BtnNew.Margin = New Padding(3)
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.ToolTip = BtnNew.Text
        BtnMore.Height = 36
        BtnMore.Margin = New Padding(3)
        BtnMore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnMore.ToolTip = BtnMore.Text
        BtnApplyGroup.Height = 36
        BtnApplyGroup.Margin = New Padding(3)
        BtnApplyGroup.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnApplyGroup.ToolTip = BtnApplyGroup.Text
        BtnFit.Height = 36
        BtnFit.Margin = New Padding(3)
        BtnFit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnFit.ToolTip = BtnFit.Text
        BtnWidth.Height = 36
        BtnWidth.Margin = New Padding(3)
        BtnWidth.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnWidth.ToolTip = BtnWidth.Text
        BtnActual.Height = 36
        BtnActual.Margin = New Padding(3)
        BtnActual.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnActual.ToolTip = BtnActual.Text
        BtnZoomIn.Height = 36
        BtnZoomIn.Margin = New Padding(3)
        BtnZoomIn.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnZoomIn.ToolTip = BtnZoomIn.Text
        BtnZoomOut.Height = 36
        BtnZoomOut.Margin = New Padding(3)
        BtnZoomOut.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnZoomOut.ToolTip = BtnZoomOut.Text
        BtnRotate.Height = 36
        BtnRotate.Margin = New Padding(3)
        BtnRotate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnRotate.ToolTip = BtnRotate.Text
        BtnPrevious.Height = 36
        BtnPrevious.Margin = New Padding(3)
        BtnPrevious.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrevious.ToolTip = BtnPrevious.Text
        BtnNext.Height = 36
        BtnNext.Margin = New Padding(3)
        BtnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNext.ToolTip = BtnNext.Text
        BtnFullScreen.Height = 36
        BtnFullScreen.Margin = New Padding(3)
        BtnFullScreen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnFullScreen.ToolTip = BtnFullScreen.Text
        BtnCopy.Height = 36
        BtnCopy.Margin = New Padding(3)
        BtnCopy.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnCopy.ToolTip = BtnCopy.Text
        BtnExport.Height = 36
        BtnExport.Margin = New Padding(3)
        BtnExport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnExport.ToolTip = BtnExport.Text
        BtnOpen.Height = 36
        BtnOpen.Margin = New Padding(3)
        BtnOpen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnOpen.ToolTip = BtnOpen.Text
        BtnPrint.Height = 36
        BtnPrint.Margin = New Padding(3)
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.ToolTip = BtnPrint.Text
        BtnGroupNew.Text = "مجلد جديد"
        BtnGroupNew.Size = New Size(116, 36)
        BtnGroupRename.Text = "تسمية"
        BtnGroupRename.Size = New Size(116, 36)
        BtnGroupDelete.Text = "حذف الفارغ"
        BtnGroupDelete.Size = New Size(116, 36)
        BtnGroupNew.ToolTip = "إنشاء مجموعة جديدة"
        BtnGroupRename.ToolTip = "إعادة تسمية المجموعة"
        BtnGroupDelete.ToolTip = "حذف المجموعة الفارغة"
        BtnWhatsApp.ToolTip = "إرسال المحدد عبر واتساب"
        BtnApplyGroup.Text = "نقل المحدد"
        BtnApplyGroup.ToolTip = "حدد الملفات بعلامة الاختيار، ثم اختر المجلد الهدف واضغط نقل المحدد"
        GroupCommands.ColumnCount = 3
        GroupCommands.RowCount = 1
        GroupCommands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 34F))
        GroupCommands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33F))
        GroupCommands.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33F))
        GroupCommands.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        GroupCommands.Controls.Add(BtnApplyGroup, 0, 0)
        GroupCommands.Controls.Add(BtnGroupRename, 1, 0)
        GroupCommands.Controls.Add(BtnGroupDelete, 2, 0)
        BtnApplyGroup.Dock = DockStyle.Fill
        BtnGroupRename.Dock = DockStyle.Fill
        BtnGroupDelete.Dock = DockStyle.Fill
        ' 
        ' BtnFit
        ' 
        BtnFit.Text = ""
        BtnFit.Width = 40
        BtnFit.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnWidth
        ' 
        BtnWidth.Text = ""
        BtnWidth.Width = 40
        BtnWidth.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnActual
        ' 
        BtnActual.Text = ""
        BtnActual.Width = 40
        BtnActual.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnRotate
        ' 
        BtnRotate.Text = ""
        BtnRotate.Width = 40
        BtnRotate.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnPrevious
        ' 
        BtnPrevious.Text = ""
        BtnPrevious.Width = 40
        BtnPrevious.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnNext
        ' 
        BtnNext.Text = ""
        BtnNext.Width = 40
        BtnNext.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnFullScreen
        ' 
        BtnFullScreen.Text = ""
        BtnFullScreen.Width = 40
        BtnFullScreen.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnCopy
        ' 
        BtnCopy.Text = ""
        BtnCopy.Width = 40
        BtnCopy.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnExport
        ' 
        BtnExport.Text = ""
        BtnExport.Width = 40
        BtnExport.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' BtnOpen
        ' 
        BtnOpen.Text = "فتح خارجي"
        BtnOpen.Width = 120
        BtnOpen.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        ' 
        ' BtnPrint
        ' 
        BtnPrint.Text = ""
        BtnPrint.Width = 40
        BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        ' 
        ' FrmScanner
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1280, 720)
        MinimumSize = New Size(760, 420)
        Controls.Add(ArchiveRoot)
        Controls.Add(ArchiveTitle)
        IconOptions.Image = My.Resources.OS_png
        Font = New Font("Segoe UI", 9F)
        RightToLeftLayout = True
        KeyPreview = True
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Name = "FrmScanner"
        Text = "الأرشيف الإلكتروني"
        Tag = "الأرشيف الالكتروني"
        StartPosition = FormStartPosition.CenterScreen
        WindowState = FormWindowState.Maximized
        CType(ArchiveSplit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ArchiveBarManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ArchiveMenu, System.ComponentModel.ISupportInitialize).EndInit()
        ArchiveRoot.ResumeLayout(False)
        Me.ResumeLayout(False)
        InitializeArchiveWorkspace()
        InitializeReviewPanel()

    End Sub
End Class
