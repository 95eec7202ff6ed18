<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStoreImages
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
        Dim Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreImages))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ListGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PreviewGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ImagesGrid = New DevExpress.XtraGrid.GridControl()
        Me.ImagesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColSortOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPublished = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColAltText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColMimeType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColByteLength = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Picture = New DevExpress.XtraEditors.PictureEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.AddButton = New DevExpress.XtraEditors.SimpleButton()
        Me.UpButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DownButton = New DevExpress.XtraEditors.SimpleButton()
        Me.VisibilityButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CaptionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DeleteButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.ImagesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImagesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Picture.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaStoreChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "المتجر الإلكتروني | صور الصنف")
        '
        'DescriptionLabel
        '
        SilaStoreChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "الصورة الأولى هي الرئيسية في المتجر، وحتى 10 صور لكل صنف. انقر المعاينة مرتين لتكبيرها.")
        '
        'Body
        '
        SilaStoreChrome.ConfigureBody(Me.Body, "Body")
        '
        'ListGroup
        '
        SilaStoreChrome.ConfigureGroup(Me.ListGroup, "ListGroup", "الصور بالترتيب", Nothing)
        '
        'ImagesGrid
        '
        SilaStoreChrome.ConfigureGrid(Me.ImagesGrid, Me.ImagesView, "ImagesGrid", "ImagesView", "")
        '
        'ImagesView
        '
        SilaStoreChrome.AddColumn(Me.ImagesView, Me.ColSortOrder, "ColSortOrder", "SortOrder", "الترتيب", 70, True)
        SilaStoreChrome.AddColumn(Me.ImagesView, Me.ColPublished, "ColPublished", "Published", "ظاهرة في المتجر", 110, True)
        SilaStoreChrome.AddColumn(Me.ImagesView, Me.ColAltText, "ColAltText", "AltText", "الوصف", 220, True)
        SilaStoreChrome.AddColumn(Me.ImagesView, Me.ColMimeType, "ColMimeType", "MimeType", "النوع", 90, True)
        SilaStoreChrome.AddColumn(Me.ImagesView, Me.ColByteLength, "ColByteLength", "ByteLength", "الحجم (بايت)", 100, True)
        Me.ColByteLength.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColByteLength.DisplayFormat.FormatString = "#,0"
        Me.ListGroup.Controls.Add(Me.ImagesGrid)
        '
        'PreviewGroup
        '
        SilaStoreChrome.ConfigureGroup(Me.PreviewGroup, "PreviewGroup", "المعاينة", Nothing)
        Me.PreviewGroup.Dock = System.Windows.Forms.DockStyle.Left
        Me.PreviewGroup.Width = 320
        '
        'Picture
        '
        Me.Picture.Name = "Picture"
        Me.Picture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Picture.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.Picture.Properties.ShowMenu = False
        Me.Picture.Properties.ReadOnly = True
        Me.Picture.Properties.NullText = "اختر صورة لمعاينتها"
        Me.PreviewGroup.Controls.Add(Me.Picture)
        Me.Body.Controls.Add(Me.ListGroup)
        Me.Body.Controls.Add(Me.PreviewGroup)
        '
        'StatusLabel
        '
        SilaStoreChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'AddButton
        '
        SilaStoreChrome.ConfigureCommand(Me.AddButton, "AddButton", "إضافة صور", "إضافة صور JPG أو PNG (حتى 10 لكل صنف)", "AddImageSvg", Resources, 112)
        '
        'UpButton
        '
        SilaStoreChrome.ConfigureCommand(Me.UpButton, "UpButton", "للأعلى", "تقديم الصورة؛ الأولى هي الرئيسية", "UpSvg", Resources, 112)
        '
        'DownButton
        '
        SilaStoreChrome.ConfigureCommand(Me.DownButton, "DownButton", "للأسفل", "تأخير الصورة", "DownSvg", Resources, 112)
        '
        'VisibilityButton
        '
        SilaStoreChrome.ConfigureCommand(Me.VisibilityButton, "VisibilityButton", "إظهار/إخفاء", "إظهار الصورة في المتجر أو إخفاؤها مع بقائها في سيلا", "VisibilitySvg", Resources, 112)
        '
        'CaptionButton
        '
        SilaStoreChrome.ConfigureCommand(Me.CaptionButton, "CaptionButton", "الوصف", "الوصف البديل للصورة في المتجر", "EditSvg", Resources, 112)
        '
        'DeleteButton
        '
        SilaStoreChrome.ConfigureCommand(Me.DeleteButton, "DeleteButton", "حذف", "حذف الصورة من الصنف", "DeleteSvg", Resources, 112)
        '
        'Commands
        '
        SilaStoreChrome.ConfigureRail(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.AddButton, Me.UpButton, Me.DownButton, Me.VisibilityButton, Me.CaptionButton, Me.DeleteButton}, New System.Windows.Forms.Control() {})
        '
        'FrmStoreImages
        '
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmStoreImages", "المتجر الإلكتروني | صور الصنف", New System.Drawing.Size(960, 600), New System.Drawing.Size(860, 500))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        CType(Me.Picture.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImagesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImagesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents ListGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PreviewGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ImagesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ImagesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColSortOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPublished As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAltText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColMimeType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColByteLength As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Picture As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AddButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents UpButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DownButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents VisibilityButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CaptionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DeleteButton As DevExpress.XtraEditors.SimpleButton
End Class
