Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.WinExplorer

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcVelratoAttachments
    Inherits DevExpress.XtraEditors.XtraUserControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then ReleaseDrawer()
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Root As TableLayoutPanel
    Friend WithEvents Header As TableLayoutPanel
    Friend WithEvents TitleLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HeaderCommands As FlowLayoutPanel
    Friend WithEvents BtnAddFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPaste As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPhone As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnScan As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenArchive As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FilesGrid As GridControl
    Friend WithEvents Tiles As WinExplorerView
    Friend WithEvents DropHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AttachmentBarManager As BarManager
    Friend WithEvents AttachmentMenu As PopupMenu
    Friend WithEvents MenuOpen As BarButtonItem
    Friend WithEvents MenuSaveAs As BarButtonItem
    Friend WithEvents MenuDelete As BarButtonItem

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(UcVelratoAttachments))
        Root = New TableLayoutPanel()
        Header = New TableLayoutPanel()
        TitleLabel = New DevExpress.XtraEditors.LabelControl()
        HeaderCommands = New FlowLayoutPanel()
        BtnAddFile = New DevExpress.XtraEditors.SimpleButton()
        BtnPaste = New DevExpress.XtraEditors.SimpleButton()
        BtnPhone = New DevExpress.XtraEditors.SimpleButton()
        BtnScan = New DevExpress.XtraEditors.SimpleButton()
        BtnOpenArchive = New DevExpress.XtraEditors.SimpleButton()
        FilesGrid = New GridControl()
        Tiles = New WinExplorerView(FilesGrid)
        DropHint = New DevExpress.XtraEditors.LabelControl()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        AttachmentBarManager = New BarManager(components)
        AttachmentMenu = New PopupMenu(components)
        MenuOpen = New BarButtonItem()
        MenuSaveAs = New BarButtonItem()
        MenuDelete = New BarButtonItem()
        CType(FilesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Tiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(AttachmentBarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(AttachmentMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Root.SuspendLayout()
        Header.SuspendLayout()
        HeaderCommands.SuspendLayout()
        SuspendLayout()
        '
        'Root
        '
        Root.Name = "Root"
        Root.Dock = DockStyle.Fill
        Root.Padding = New Padding(2)
        Root.ColumnCount = 1
        Root.RowCount = 4
        Root.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        Root.RowStyles.Add(New RowStyle(SizeType.Absolute, 40.0F))
        Root.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Root.RowStyles.Add(New RowStyle(SizeType.Absolute, 26.0F))
        Root.RowStyles.Add(New RowStyle(SizeType.Absolute, 24.0F))
        '
        'Header
        '
        Header.Name = "Header"
        Header.Dock = DockStyle.Fill
        Header.Margin = New Padding(0)
        Header.ColumnCount = 2
        Header.RowCount = 1
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        Header.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        '
        'TitleLabel
        '
        TitleLabel.Name = "TitleLabel"
        TitleLabel.Text = "المرفقات"
        TitleLabel.AutoSize = True
        TitleLabel.Anchor = AnchorStyles.None
        TitleLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Bold)
        TitleLabel.Appearance.Options.UseFont = True
        '
        'HeaderCommands
        '
        HeaderCommands.Name = "HeaderCommands"
        HeaderCommands.Dock = DockStyle.Fill
        HeaderCommands.Margin = New Padding(2, 4, 2, 2)
        HeaderCommands.Padding = New Padding(0)
        HeaderCommands.FlowDirection = FlowDirection.RightToLeft
        HeaderCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        HeaderCommands.WrapContents = False
        HeaderCommands.AutoSize = True
        ConfigureHeaderButton(BtnAddFile, "BtnAddFile", "إضافة ملف", "اختيار ملفات من ويندوز وإضافتها إلى أرشيف هذا السجل", "AddFileSvg", resources)
        ConfigureHeaderButton(BtnPaste, "BtnPaste", "لصق", "لصق ملفات أو صورة من الحافظة (Ctrl+V)", "PasteSvg", resources)
        ConfigureHeaderButton(BtnPhone, "BtnPhone", "من الهاتف", "تصوير ورقة بهاتفك وإرسالها إلى أرشيف هذا السجل", "PhoneSvg", resources)
        BtnPhone.Visible = False
        ConfigureHeaderButton(BtnScan, "BtnScan", "مسح ضوئي", "فتح نافذة الأرشيف الإلكتروني للمسح الضوئي بمقدمه الماسح", "ScanSvg", resources)
        ConfigureHeaderButton(BtnOpenArchive, "BtnOpenArchive", "فتح الأرشيف", "فتح نافذة الأرشيف الإلكتروني الكاملة لهذا السجل", "OpenArchiveSvg", resources)
        HeaderCommands.Controls.AddRange(New Control() {BtnAddFile, BtnPaste, BtnPhone, BtnScan, BtnOpenArchive})
        Header.Controls.Add(TitleLabel, 0, 0)
        Header.Controls.Add(HeaderCommands, 1, 0)
        '
        'FilesGrid
        '
        FilesGrid.Name = "FilesGrid"
        FilesGrid.Dock = DockStyle.Fill
        FilesGrid.AllowDrop = True
        FilesGrid.MainView = Tiles
        FilesGrid.ViewCollection.AddRange(New BaseView() {Tiles})
        '
        'Tiles
        '
        Tiles.Name = "Tiles"
        Tiles.GridControl = FilesGrid
        Dim primaryColumn = New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "FileName"}
        Dim descriptionColumn = New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "TileDescription"}
        Dim imageColumn = New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Thumbnail"}
        Tiles.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {primaryColumn, descriptionColumn, imageColumn})
        SilaGridAlignment.CenterAllColumns(Tiles)
        Tiles.ColumnSet.TextColumn = primaryColumn
        Tiles.ColumnSet.DescriptionColumn = descriptionColumn
        Tiles.ColumnSet.LargeImageColumn = imageColumn
        Tiles.OptionsView.Style = WinExplorerViewStyle.Tiles
        Tiles.OptionsViewStyles.Tiles.ItemWidth = 240
        Tiles.OptionsViewStyles.Tiles.ImageSize = New System.Drawing.Size(64, 64)
        Tiles.OptionsViewStyles.Tiles.HorizontalIndent = 8
        Tiles.OptionsViewStyles.Tiles.VerticalIndent = 8
        Tiles.OptionsBehavior.Editable = False
        Tiles.OptionsSelection.MultiSelect = False
        Tiles.OptionsView.ShowCheckBoxes = False
        Tiles.Appearance.ItemNormal.Font = New System.Drawing.Font("Segoe UI", 9.0F)
        Tiles.Appearance.ItemNormal.Options.UseFont = True
        Tiles.Appearance.ItemSelected.Font = New System.Drawing.Font("Segoe UI", 9.0F)
        Tiles.Appearance.ItemSelected.Options.UseFont = True
        Tiles.Appearance.ItemHovered.Font = New System.Drawing.Font("Segoe UI", 9.0F)
        Tiles.Appearance.ItemHovered.Options.UseFont = True
        Tiles.Appearance.ItemDescriptionNormal.Font = New System.Drawing.Font("Segoe UI", 8.75F)
        Tiles.Appearance.ItemDescriptionNormal.Options.UseFont = True
        Tiles.Appearance.ItemDescriptionSelected.Font = New System.Drawing.Font("Segoe UI", 8.75F)
        Tiles.Appearance.ItemDescriptionSelected.Options.UseFont = True
        Tiles.Appearance.ItemDescriptionHovered.Font = New System.Drawing.Font("Segoe UI", 8.75F)
        Tiles.Appearance.ItemDescriptionHovered.Options.UseFont = True
        '
        'DropHint
        '
        DropHint.Name = "DropHint"
        DropHint.Dock = DockStyle.Fill
        DropHint.Margin = New Padding(2, 0, 2, 0)
        DropHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DropHint.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.75F)
        DropHint.Appearance.Options.UseFont = True
        DropHint.Appearance.ForeColor = System.Drawing.Color.Gray
        DropHint.Appearance.Options.UseForeColor = True
        DropHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        DropHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DropHint.Appearance.Options.UseTextOptions = True
        DropHint.Text = "اسحب الملف هنا أو الصقه (Ctrl+V)"
        '
        'StatusLabel
        '
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Fill
        StatusLabel.Margin = New Padding(2, 0, 2, 0)
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.75F)
        StatusLabel.Appearance.Options.UseFont = True
        StatusLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = ""
        '
        'AttachmentBarManager
        '
        AttachmentBarManager.Form = Me
        AttachmentBarManager.Items.AddRange(New BarItem() {MenuOpen, MenuSaveAs, MenuDelete})
        AttachmentBarManager.MaxItemId = 3
        AttachmentBarManager.SetPopupContextMenu(FilesGrid, AttachmentMenu)
        '
        'AttachmentMenu
        '
        AttachmentMenu.Name = "AttachmentMenu"
        AttachmentMenu.Manager = AttachmentBarManager
        AttachmentMenu.LinksPersistInfo.AddRange(New LinkPersistInfo() {New LinkPersistInfo(MenuOpen), New LinkPersistInfo(MenuSaveAs), New LinkPersistInfo(MenuDelete, True)})
        ConfigureMenuItem(MenuOpen, "MenuOpen", 0, "فتح", "فتح الملف بالبرنامج الافتراضي", "OpenSvg", resources)
        ConfigureMenuItem(MenuSaveAs, "MenuSaveAs", 1, "حفظ باسم…", "حفظ نسخة من الملف في مكان تختاره", "SaveAsSvg", resources)
        ConfigureMenuItem(MenuDelete, "MenuDelete", 2, "حذف…", "حذف الملف من الأرشيف بسبب يُسجَّل", "DeleteSvg", resources)
        '
        'Root controls
        '
        Root.Controls.Add(Header, 0, 0)
        Root.Controls.Add(FilesGrid, 0, 1)
        Root.Controls.Add(DropHint, 0, 2)
        Root.Controls.Add(StatusLabel, 0, 3)
        '
        'UcVelratoAttachments
        '
        Controls.Add(Root)
        Font = New System.Drawing.Font("Segoe UI", 9.0F)
        AutoScaleDimensions = New System.Drawing.SizeF(7.0F, 15.0F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Name = "UcVelratoAttachments"
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Size = New System.Drawing.Size(700, 360)
        CType(AttachmentMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(AttachmentBarManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Tiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FilesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        HeaderCommands.ResumeLayout(False)
        Header.ResumeLayout(False)
        Header.PerformLayout()
        Root.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
End Class
