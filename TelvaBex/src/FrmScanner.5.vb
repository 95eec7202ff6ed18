' Builds and wires part of the scanner form's archive browser at runtime, and lets the user show
' or hide a side panel. InitializeArchiveWorkspace creates a grid with two views over the same
' data: a tile view with thumbnails and check boxes, which is shown first, and a row-based details
' view. It also adds a strip of navigation buttons with a path label and rebuilds the PreviewRoot
' table into three rows so that strip sits above the existing actions and preview area. Last, it
' attaches a context menu to the grid. It relies on designer-created controls (PreviewRoot,
' PreviewHost, PreviewActions, ArchiveBarManager, ArchiveMenu), so it must run after they exist.
' Each call creates and adds a new grid and navigation panel.
Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeArchiveWorkspace()
        ' The resource manager reads the form's own resources, so the SVG keys below, including
        ' those named after other buttons (BtnPrevious, BtnNext, BtnOpen), reuse images stored for
        ' those controls; a missing key yields Nothing and the button simply has no icon.
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmScanner))
        ' These four columns bind by FieldName to properties of the bound items; the thumbnail and
        ' check columns are not made visible because they feed the explorer view's ColumnSet roles
        ' rather than showing as text.
        Dim entityColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Caption", .Caption = "الاسم", .Visible = True}
        Dim descColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Description", .Caption = "التفاصيل", .Visible = True}
        Dim thumbColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Thumbnail"}
        Dim checkedColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Checked"}
        FolderGrid = New DevExpress.XtraGrid.GridControl()
        FolderView = New DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView(FolderGrid)
        FolderDetails = New DevExpress.XtraGrid.Views.Grid.GridView(FolderGrid)
        ' BeginInit on the grid and both views defers their setup until the matching EndInit calls
        ' at the end, which run in reverse order.
        CType(FolderGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(FolderView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(FolderDetails, System.ComponentModel.ISupportInitialize).BeginInit()

        FolderGrid.Name = "FolderGrid"
        FolderGrid.Dock = System.Windows.Forms.DockStyle.Fill
        FolderGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ' Both views are registered with the grid but only MainView is displayed; assigning
        ' FolderDetails to MainView shows the same data as rows.
        FolderGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {FolderView, FolderDetails})
        FolderGrid.MainView = FolderView

        FolderView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {entityColumn, descColumn, thumbColumn, checkedColumn})
        SilaGridAlignment.CenterColumn(entityColumn)
        SilaGridAlignment.CenterColumn(descColumn)
        SilaGridAlignment.CenterColumn(thumbColumn)
        SilaGridAlignment.CenterColumn(checkedColumn)
        FolderView.ColumnSet.TextColumn = entityColumn
        FolderView.ColumnSet.DescriptionColumn = descColumn
        ' One thumbnail column serves both the large and medium image roles, so switching the view
        ' style between those sizes still finds an image.
        FolderView.ColumnSet.LargeImageColumn = thumbColumn
        FolderView.ColumnSet.MediumImageColumn = thumbColumn
        FolderView.ColumnSet.CheckBoxColumn = checkedColumn
        FolderView.OptionsView.Style = DevExpress.XtraGrid.Views.WinExplorer.WinExplorerViewStyle.Large
        FolderView.OptionsSelection.MultiSelect = True
        ' The check box on each tile reflects the Checked field mapped through
        ' ColumnSet.CheckBoxColumn.
        FolderView.OptionsView.ShowCheckBoxes = True

        FolderDetails.OptionsBehavior.Editable = False
        FolderDetails.OptionsSelection.MultiSelect = True
        ' CheckBoxRowSelect adds a selection check column to the details view; that selection is
        ' separate from the Checked data field used by the tile view.
        FolderDetails.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        FolderDetails.OptionsView.ShowGroupPanel = False
        FolderDetails.OptionsView.ColumnAutoWidth = True
        FolderDetails.OptionsSelection.EnableAppearanceFocusedCell = False
        ' The details view binds Name, Description and SavedAt, while the tile view binds Caption,
        ' Description, Thumbnail and Checked, so items must expose both field sets to fill both
        ' views.
        FolderDetails.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Name", .Caption = "الاسم", .Visible = True, .VisibleIndex = 0, .Width = 300}, New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Description", .Caption = "النوع والحالة", .Visible = True, .VisibleIndex = 1, .Width = 200}, New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "SavedAt", .Caption = "التاريخ", .Visible = True, .VisibleIndex = 2, .Width = 130}})
        SilaGridAlignment.CenterAllColumns(FolderDetails)
        FolderDetails.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FolderDetails.Appearance.HeaderPanel.Options.UseTextOptions = True
        FolderDetails.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FolderDetails.Appearance.Row.Options.UseTextOptions = True

        PreviewHost.Controls.Add(FolderGrid)
        ' BringToFront puts the grid on top of any controls already in PreviewHost, and with Dock
        ' Fill it covers them.
        FolderGrid.BringToFront()

        ' AutoSize with WrapContents lets the buttons wrap onto extra lines when the form is
        ' narrow, and the auto-sized table row grows with them.
        WorkspaceNavigation = New System.Windows.Forms.FlowLayoutPanel() With {
            .Name = "WorkspaceNavigation",
            .Dock = System.Windows.Forms.DockStyle.Top,
            .AutoSize = True,
            .WrapContents = True,
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes
        }
        WorkspaceBack = New DevExpress.XtraEditors.SimpleButton() With {.Name = "WorkspaceBack", .Text = "رجوع", .Size = New System.Drawing.Size(85, 34)}
        WorkspaceForward = New DevExpress.XtraEditors.SimpleButton() With {.Name = "WorkspaceForward", .Text = "تقدم", .Size = New System.Drawing.Size(85, 34)}
        WorkspaceUp = New DevExpress.XtraEditors.SimpleButton() With {.Name = "WorkspaceUp", .Text = "الأعلى", .Size = New System.Drawing.Size(85, 34)}
        WorkspaceView = New DevExpress.XtraEditors.SimpleButton() With {.Name = "WorkspaceView", .Text = "التفاصيل", .Size = New System.Drawing.Size(100, 34)}
        WorkspaceNotes = New DevExpress.XtraEditors.SimpleButton() With {.Name = "WorkspaceNotes", .Text = "الملاحظات", .Size = New System.Drawing.Size(110, 34)}
        WorkspaceEdit = New DevExpress.XtraEditors.SimpleButton() With {.Name = "WorkspaceEdit", .Text = "تحرير", .Size = New System.Drawing.Size(85, 34)}
        WorkspaceVersions = New DevExpress.XtraEditors.SimpleButton() With {.Name = "WorkspaceVersions", .Text = "الإصدارات والمقارنة", .Size = New System.Drawing.Size(165, 34)}
        WorkspacePath = New DevExpress.XtraEditors.LabelControl() With {
            .Name = "WorkspacePath",
            .Text = "الأرشيف",
            .Padding = New System.Windows.Forms.Padding(8),
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        }
        WorkspacePath.Cursor = System.Windows.Forms.Cursors.Hand
        WorkspaceBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrevious.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        WorkspaceForward.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        WorkspaceUp.ImageOptions.SvgImage = CType(resources.GetObject("WorkspaceUp.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        WorkspaceView.ImageOptions.SvgImage = CType(resources.GetObject("WorkspaceView.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        WorkspaceNotes.ImageOptions.SvgImage = CType(resources.GetObject("WorkspaceNotes.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        WorkspaceEdit.ImageOptions.SvgImage = CType(resources.GetObject("WorkspaceEdit.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        WorkspaceVersions.ImageOptions.SvgImage = CType(resources.GetObject("WorkspaceVersions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ' A fixed 16×16 size keeps every button icon the same size regardless of each SVG's own
        ' dimensions.
        WorkspaceBack.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        WorkspaceForward.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        WorkspaceUp.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        WorkspaceView.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        WorkspaceNotes.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        WorkspaceEdit.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        WorkspaceVersions.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        WorkspaceNavigation.Controls.AddRange(New System.Windows.Forms.Control() {WorkspaceBack, WorkspaceForward, WorkspaceUp, WorkspaceView, WorkspaceNotes, WorkspaceEdit, WorkspaceVersions, WorkspacePath})
        ' Both controls are removed and re-added after the row styles are rebuilt, so they land in
        ' rows 1 and 2 below the new navigation strip. The first two rows size to their content,
        ' and the last row takes 100 percent of the remaining height.
        PreviewRoot.Controls.Remove(PreviewActions)
        PreviewRoot.Controls.Remove(PreviewHost)
        PreviewRoot.RowCount = 3
        PreviewRoot.RowStyles.Clear()
        PreviewRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        PreviewRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        PreviewRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        ' Inside a table cell, Fill replaces the earlier Top docking and stretches the strip
        ' across the column width.
        WorkspaceNavigation.Dock = System.Windows.Forms.DockStyle.Fill
        PreviewRoot.Controls.Add(WorkspaceNavigation, 0, 0)
        PreviewRoot.Controls.Add(PreviewActions, 0, 1)
        PreviewRoot.Controls.Add(PreviewHost, 0, 2)

        ' The Id identifies the item within ArchiveBarManager, so 2 must not be used by another
        ' item of that manager.
        MenuOpenExternal = New DevExpress.XtraBars.BarButtonItem(ArchiveBarManager, "فتح خارجي") With {.Id = 2}
        MenuOpenExternal.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        MenuOpenExternal.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        ArchiveMenu.AddItem(MenuOpenExternal)
        ' Right-clicking the grid opens ArchiveMenu, which now includes the item added just above.
        ArchiveBarManager.SetPopupContextMenu(FolderGrid, ArchiveMenu)

        CType(FolderDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FolderView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FolderGrid, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    ''' <summary>
    ''' Each click flips the collapsed state of the split container's second panel, so two clicks
    ''' restore the original layout.
    ''' </summary>
    Private Sub ToggleGroups(sender As Object, e As EventArgs) Handles BtnGroups.Click
        ArchiveSplit.Panel2Collapsed = Not ArchiveSplit.Panel2Collapsed
    End Sub

End Class
