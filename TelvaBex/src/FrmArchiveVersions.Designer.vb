Partial Class FrmArchiveVersions
    Inherits DevExpress.XtraEditors.XtraForm
    Friend WithEvents VersionsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents VersionsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CompareVersions, UseVersion, RestoreVersion, ComparePrevious, CompareNext, CompareZoomIn, CompareZoomOut, CompareToggle As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BeforeImage, AfterImage As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents BeforeCaption, AfterCaption, ComparisonPage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComparisonSplit As System.Windows.Forms.SplitContainer
    Private Sub InitializeComponent()
        Dim Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmScanner))
        Me.Text = "إصدارات الأرشيف — قبل وبعد"
        Me.IconOptions.Image = My.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Size = New System.Drawing.Size(1160, 740)
        Me.MinimumSize = New System.Drawing.Size(800, 560)
        Me.VersionsGrid = New DevExpress.XtraGrid.GridControl With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 180}
        Me.VersionsView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.VersionsGrid)
        Me.VersionsGrid.MainView = Me.VersionsView
        Me.VersionsGrid.ViewCollection.Add(Me.VersionsView)
        Me.VersionsView.OptionsBehavior.Editable = False
        Me.VersionsView.OptionsSelection.MultiSelect = True
        Me.VersionsView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.VersionsView.OptionsView.ShowGroupPanel = False
        Me.VersionsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.VersionsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VersionsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.VersionsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.VersionsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VersionsView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.VersionsView.Appearance.Row.Options.UseTextOptions = True
        Me.VersionsView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VersionsView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.VersionsView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.VersionsView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VersionsView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.VersionsView.Appearance.GroupRow.Options.UseTextOptions = True
        Me.VersionsView.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.VersionsView.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.VersionsView.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.VersionsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "VersionNumber", .Caption = "الإصدار", .Visible = True, .VisibleIndex = 0, .Width = 70}, New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Description", .Caption = "وصف التعديل", .Visible = True, .VisibleIndex = 1, .Width = 400}, New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "UserName", .Caption = "المستخدم", .Visible = True, .VisibleIndex = 2, .Width = 150}, New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "CreatedAt", .Caption = "الوقت", .Visible = True, .VisibleIndex = 3, .Width = 160}})
        SilaGridAlignment.CenterAllColumns(Me.VersionsView)
        Dim buttons As System.Windows.Forms.FlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Top, .AutoSize = True, .WrapContents = True, .RightToLeft = System.Windows.Forms.RightToLeft.Yes}
        Me.CompareVersions = New DevExpress.XtraEditors.SimpleButton() With {.Text = "مقارنة"}
        Me.CompareVersions.Size = New System.Drawing.Size(100, 36)
        Me.UseVersion = New DevExpress.XtraEditors.SimpleButton() With {.Text = "عرض الإصدار"}
        Me.UseVersion.Size = New System.Drawing.Size(135, 36)
        Me.RestoreVersion = New DevExpress.XtraEditors.SimpleButton() With {.Text = "استعادة كإصدار جديد"}
        Me.RestoreVersion.Size = New System.Drawing.Size(185, 36)
        Me.ComparePrevious = New DevExpress.XtraEditors.SimpleButton() With {.Text = "السابق"}
        Me.ComparePrevious.Size = New System.Drawing.Size(90, 36)
        Me.CompareNext = New DevExpress.XtraEditors.SimpleButton() With {.Text = "التالي"}
        Me.CompareNext.Size = New System.Drawing.Size(90, 36)
        Me.CompareZoomIn = New DevExpress.XtraEditors.SimpleButton() With {.Text = "تكبير"}
        Me.CompareZoomIn.Size = New System.Drawing.Size(90, 36)
        Me.CompareZoomOut = New DevExpress.XtraEditors.SimpleButton() With {.Text = "تصغير"}
        Me.CompareZoomOut.Size = New System.Drawing.Size(90, 36)
        Me.CompareToggle = New DevExpress.XtraEditors.SimpleButton() With {.Text = "توسيع بعد"}
        Me.CompareToggle.Size = New System.Drawing.Size(120, 36)
        Me.ComparisonPage = New DevExpress.XtraEditors.LabelControl With {.Padding = New System.Windows.Forms.Padding(8)}
        Me.CompareVersions.ImageOptions.SvgImage = DirectCast(Resources.GetObject("WorkspaceVersions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.UseVersion.ImageOptions.SvgImage = DirectCast(Resources.GetObject("WorkspaceView.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RestoreVersion.ImageOptions.SvgImage = DirectCast(Resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ComparePrevious.ImageOptions.SvgImage = DirectCast(Resources.GetObject("EditPrevious.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CompareNext.ImageOptions.SvgImage = DirectCast(Resources.GetObject("EditNext.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CompareZoomIn.ImageOptions.SvgImage = DirectCast(Resources.GetObject("EditZoomIn.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CompareZoomOut.ImageOptions.SvgImage = DirectCast(Resources.GetObject("EditZoomOut.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CompareToggle.ImageOptions.SvgImage = DirectCast(Resources.GetObject("BtnFullScreen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CompareVersions.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.UseVersion.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.RestoreVersion.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.RestoreVersion.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
        Me.ComparePrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.CompareNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.CompareZoomIn.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.CompareZoomOut.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.CompareToggle.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        buttons.Controls.AddRange(New System.Windows.Forms.Control() {Me.CompareVersions, Me.UseVersion, Me.RestoreVersion, Me.ComparePrevious, Me.CompareNext, Me.CompareZoomIn, Me.CompareZoomOut, Me.CompareToggle, Me.ComparisonPage})
        Me.ComparisonSplit = New System.Windows.Forms.SplitContainer With {.Dock = System.Windows.Forms.DockStyle.Fill, .RightToLeft = System.Windows.Forms.RightToLeft.No, .Size = New System.Drawing.Size(1100, 400), .SplitterDistance = 550}
        Me.BeforeImage = New DevExpress.XtraEditors.PictureEdit With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.AfterImage = New DevExpress.XtraEditors.PictureEdit With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.BeforeImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.AfterImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.BeforeImage.Properties.ShowMenu = False
        Me.AfterImage.Properties.ShowMenu = False
        Me.BeforeImage.Properties.AllowScrollViaMouseDrag = True
        Me.AfterImage.Properties.AllowScrollViaMouseDrag = True
        Me.BeforeImage.Properties.ShowScrollBars = True
        Me.AfterImage.Properties.ShowScrollBars = True
        Me.BeforeImage.Properties.ReadOnly = True
        Me.AfterImage.Properties.ReadOnly = True
        Me.BeforeCaption = New DevExpress.XtraEditors.LabelControl With {.Dock = System.Windows.Forms.DockStyle.Top, .Text = "قبل", .Padding = New System.Windows.Forms.Padding(6)}
        Me.AfterCaption = New DevExpress.XtraEditors.LabelControl With {.Dock = System.Windows.Forms.DockStyle.Top, .Text = "بعد", .Padding = New System.Windows.Forms.Padding(6)}
        Me.ComparisonSplit.Panel1.Controls.Add(Me.BeforeImage)
        Me.ComparisonSplit.Panel1.Controls.Add(Me.BeforeCaption)
        Me.ComparisonSplit.Panel2.Controls.Add(Me.AfterImage)
        Me.ComparisonSplit.Panel2.Controls.Add(Me.AfterCaption)
        Me.Controls.Add(Me.ComparisonSplit)
        Me.Controls.Add(buttons)
        Me.Controls.Add(Me.VersionsGrid)
    End Sub
End Class
