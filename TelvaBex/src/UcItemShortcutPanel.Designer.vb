<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcItemShortcutPanel
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcItemShortcutPanel))
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.SearchShortcuts = New DevExpress.XtraEditors.SearchControl()
        Me.BtnManage = New DevExpress.XtraEditors.SimpleButton()
        Me.PageStripBand = New System.Windows.Forms.Panel()
        Me.PageStripDivider = New System.Windows.Forms.Panel()
        Me.GridPages = New DevExpress.XtraGrid.GridControl()
        Me.TileViewPages = New DevExpress.XtraGrid.Views.Tile.TileView()
        Me.colPageID = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colPageName = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colPageColor = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.GridItems = New DevExpress.XtraGrid.GridControl()
        Me.TileViewItems = New DevExpress.XtraGrid.Views.Tile.TileView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colItemPageID = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colItemText = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colItemPrice = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colItemColor = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colItemSearch = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colItemFullName = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colItemNameSize = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.EmptyHint = New DevExpress.XtraEditors.LabelControl()
        Me.PanelDivider = New System.Windows.Forms.Panel()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.SearchShortcuts.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PageStripBand.SuspendLayout()
        CType(Me.GridPages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TileViewPages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridItems, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TileViewItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EmptyHint
        '
        Me.EmptyHint.Name = "EmptyHint"
        Me.EmptyHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.EmptyHint.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.EmptyHint.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.EmptyHint.Appearance.Options.UseFont = True
        Me.EmptyHint.Appearance.Options.UseForeColor = True
        Me.EmptyHint.Appearance.Options.UseTextOptions = True
        Me.EmptyHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmptyHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmptyHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.EmptyHint.Text = ""
        Me.EmptyHint.Visible = False
        '
        'GridItems
        '
        Me.GridItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridItems.Location = New System.Drawing.Point(1, 82)
        Me.GridItems.MainView = Me.TileViewItems
        Me.GridItems.Margin = New System.Windows.Forms.Padding(0)
        Me.GridItems.Name = "GridItems"
        Me.GridItems.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GridItems.Size = New System.Drawing.Size(359, 300)
        Me.GridItems.TabIndex = 3
        Me.GridItems.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.TileViewItems})
        '
        'TileViewItems
        '
        Me.TileViewItems.AnimateArrival = False
        Me.TileViewItems.Appearance.EmptySpace.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.TileViewItems.Appearance.EmptySpace.Options.UseBackColor = True
        Me.TileViewItems.Appearance.ItemFocused.BackColor = System.Drawing.Color.Transparent
        Me.TileViewItems.Appearance.ItemFocused.Options.UseBackColor = True
        Me.TileViewItems.Appearance.ItemHovered.BackColor = System.Drawing.Color.Transparent
        Me.TileViewItems.Appearance.ItemHovered.Options.UseBackColor = True
        Me.TileViewItems.Appearance.ItemNormal.BackColor = System.Drawing.Color.Transparent
        Me.TileViewItems.Appearance.ItemNormal.Options.UseBackColor = True
        Me.TileViewItems.Appearance.ItemPressed.BackColor = System.Drawing.Color.Transparent
        Me.TileViewItems.Appearance.ItemPressed.Options.UseBackColor = True
        Me.TileViewItems.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.TileViewItems.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemID, Me.colItemPageID, Me.colItemText, Me.colItemPrice, Me.colItemColor, Me.colItemSearch, Me.colItemFullName, Me.colItemNameSize})
        Me.TileViewItems.GridControl = Me.GridItems
        Me.TileViewItems.Name = "TileViewItems"
        Me.TileViewItems.OptionsBehavior.Editable = False
        Me.TileViewItems.OptionsHtmlTemplate.ItemAutoHeight = False
        Me.TileViewItems.OptionsSelection.MultiSelect = False
        Me.TileViewItems.OptionsTiles.AllowItemHover = True
        Me.TileViewItems.OptionsTiles.AllowPressAnimation = False
        Me.TileViewItems.OptionsTiles.ColumnCount = 3
        Me.TileViewItems.OptionsTiles.HorizontalContentAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.TileViewItems.OptionsTiles.HighlightFocusedTileStyle = DevExpress.XtraGrid.Views.Tile.HighlightFocusedTileStyle.Border
        Me.TileViewItems.OptionsTiles.IndentBetweenItems = 8
        Me.TileViewItems.OptionsTiles.ItemBorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Never
        Me.TileViewItems.OptionsTiles.ItemPadding = New System.Windows.Forms.Padding(0)
        Me.TileViewItems.OptionsTiles.ItemSize = New System.Drawing.Size(109, 92)
        Me.TileViewItems.OptionsTiles.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.TileViewItems.OptionsTiles.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.TileViewItems.OptionsTiles.ScrollMode = DevExpress.XtraEditors.TileControlScrollMode.ScrollBar
        Me.TileViewItems.OptionsTiles.StretchItems = False
        Me.TileViewItems.OptionsTiles.VerticalContentAlignment = DevExpress.Utils.VertAlignment.Top
        Me.TileViewItems.OptionsView.ShowViewCaption = False
        Me.TileViewItems.TileHtmlTemplate.Name = "SilaItemShortcutCardTemplate"
        Me.TileViewItems.TileHtmlTemplate.Template = "<div class='sc-card' title='${FullName}'><div class='sc-name'>${DisplayText}</div><div class='sc-price'>${PriceText}</div></div>"
        Me.TileViewItems.TileHtmlTemplate.Styles = ".sc-card { width: 91px; height: 76px; display: flex; flex-direction: column; align-items: " &
    "center; justify-content: flex-start; padding: 8px 8px 6px 8px; direction: rtl; " &
    "font-family: 'Segoe UI'; background-color: #FFFFFF; border: 1px solid #E2E8F0; bo" &
    "rder-radius: 8px; } .sc-card:hover { background-color: #F8FAFF; border-color: #93" &
    "C5FD; } .sc-card:active { background-color: #EFF6FF; } .sc-name { width: 79px; he" &
    "ight: 54px; padding: 0 6px; font-size: 12px; font-weight: 600; line-height: 16px" &
    "; color: #0F172A; text-align: center; white-space: normal; word-break: break-wor" &
    "d; overflow-wrap: anywhere; hyphens: none; overflow: hidden; } .sc-price { width" &
    ": 79px; height: 22px; padding: 0 6px; font-size: 12px; font-weight: bold; line-he" &
    "ight: 22px; color: #1D4ED8; text-align: center; white-space: nowrap; overflow: h" &
    "idden; }"
        '
        'PageStripBand
        '
        Me.PageStripBand.BackColor = System.Drawing.Color.White
        Me.PageStripBand.Controls.Add(Me.GridPages)
        Me.PageStripBand.Controls.Add(Me.PageStripDivider)
        Me.PageStripBand.Dock = System.Windows.Forms.DockStyle.Top
        Me.PageStripBand.Location = New System.Drawing.Point(1, 46)
        Me.PageStripBand.Name = "PageStripBand"
        Me.PageStripBand.Size = New System.Drawing.Size(359, 36)
        Me.PageStripBand.TabIndex = 2
        '
        'PageStripDivider
        '
        Me.PageStripDivider.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.PageStripDivider.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PageStripDivider.Location = New System.Drawing.Point(0, 35)
        Me.PageStripDivider.Name = "PageStripDivider"
        Me.PageStripDivider.Size = New System.Drawing.Size(359, 1)
        Me.PageStripDivider.TabIndex = 1
        '
        'GridPages
        '
        Me.GridPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPages.Location = New System.Drawing.Point(0, 0)
        Me.GridPages.MainView = Me.TileViewPages
        Me.GridPages.Margin = New System.Windows.Forms.Padding(0)
        Me.GridPages.Name = "GridPages"
        Me.GridPages.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GridPages.Size = New System.Drawing.Size(359, 35)
        Me.GridPages.TabIndex = 0
        Me.GridPages.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.TileViewPages})
        '
        'TileViewPages
        '
        Me.TileViewPages.AnimateArrival = False
        Me.TileViewPages.Appearance.EmptySpace.BackColor = System.Drawing.Color.White
        Me.TileViewPages.Appearance.EmptySpace.Options.UseBackColor = True
        Me.TileViewPages.Appearance.ItemFocused.BackColor = System.Drawing.Color.Transparent
        Me.TileViewPages.Appearance.ItemFocused.Options.UseBackColor = True
        Me.TileViewPages.Appearance.ItemHovered.BackColor = System.Drawing.Color.Transparent
        Me.TileViewPages.Appearance.ItemHovered.Options.UseBackColor = True
        Me.TileViewPages.Appearance.ItemNormal.BackColor = System.Drawing.Color.Transparent
        Me.TileViewPages.Appearance.ItemNormal.Options.UseBackColor = True
        Me.TileViewPages.Appearance.ItemPressed.BackColor = System.Drawing.Color.Transparent
        Me.TileViewPages.Appearance.ItemPressed.Options.UseBackColor = True
        Me.TileViewPages.AppearanceItem.Selected.BackColor = System.Drawing.Color.Transparent
        Me.TileViewPages.AppearanceItem.Selected.BorderColor = System.Drawing.Color.Transparent
        Me.TileViewPages.AppearanceItem.Selected.Options.UseBackColor = True
        Me.TileViewPages.AppearanceItem.Selected.Options.UseBorderColor = True
        Me.TileViewPages.FocusBorderColor = System.Drawing.Color.Transparent
        Me.TileViewPages.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.TileViewPages.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colPageID, Me.colPageName, Me.colPageColor})
        Me.TileViewPages.GridControl = Me.GridPages
        Me.TileViewPages.Name = "TileViewPages"
        Me.TileViewPages.OptionsBehavior.Editable = False
        Me.TileViewPages.OptionsHtmlTemplate.ItemAutoHeight = False
        Me.TileViewPages.OptionsSelection.MultiSelect = False
        Me.TileViewPages.OptionsTiles.AllowItemHover = True
        Me.TileViewPages.OptionsTiles.AllowPressAnimation = False
        Me.TileViewPages.OptionsTiles.IndentBetweenItems = 6
        Me.TileViewPages.OptionsTiles.ItemBorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Never
        Me.TileViewPages.OptionsTiles.ItemPadding = New System.Windows.Forms.Padding(0)
        Me.TileViewPages.OptionsTiles.ItemSize = New System.Drawing.Size(104, 30)
        Me.TileViewPages.OptionsTiles.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TileViewPages.OptionsTiles.Padding = New System.Windows.Forms.Padding(8, 3, 8, 2)
        Me.TileViewPages.OptionsTiles.ScrollMode = DevExpress.XtraEditors.TileControlScrollMode.ScrollBar
        Me.TileViewPages.OptionsTiles.StretchItems = False
        Me.TileViewPages.OptionsTiles.VerticalContentAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TileViewPages.OptionsView.ShowViewCaption = False
        Me.TileViewPages.TileHtmlTemplate.Name = "SilaItemShortcutChipTemplate"
        Me.TileViewPages.TileHtmlTemplate.Template = "<div class='pg-chip' title='${PageName}'><div class='pg-name'>${PageName}</div></di" &
    "v>"
        Me.TileViewPages.TileHtmlTemplate.Styles = ".pg-chip { width: 76px; height: 30px; display: flex; align-items: center; justify-conte" &
    "nt: center; padding: 0 14px; direction: rtl; font-family: 'Segoe UI'; font-size:" &
    " 11px; font-weight: 400; line-height: 14px; color: #334155; background-color: #F1" &
    "F4F8; border-radius: 15px; } .pg-chip:hover { background-color: #E7ECF3; } .pg-na" &
    "me { width: 76px; text-align: center; white-space: nowrap; overflow: hidden; text" &
    "-overflow: ellipsis; }"
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.White
        Me.HeaderPanel.Controls.Add(Me.SearchShortcuts)
        Me.HeaderPanel.Controls.Add(Me.BtnManage)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(1, 0)
        Me.HeaderPanel.Name = "HeaderPanel"
        Me.HeaderPanel.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.HeaderPanel.Size = New System.Drawing.Size(359, 46)
        Me.HeaderPanel.TabIndex = 1
        '
        'SearchShortcuts
        '
        Me.SearchShortcuts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchShortcuts.Location = New System.Drawing.Point(8, 8)
        Me.SearchShortcuts.Name = "SearchShortcuts"
        Me.SearchShortcuts.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.SearchShortcuts.Properties.Appearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.SearchShortcuts.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SearchShortcuts.Properties.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(23, Byte), Integer), CType(CType(42, Byte), Integer))
        Me.SearchShortcuts.Properties.Appearance.Options.UseBackColor = True
        Me.SearchShortcuts.Properties.Appearance.Options.UseBorderColor = True
        Me.SearchShortcuts.Properties.Appearance.Options.UseFont = True
        Me.SearchShortcuts.Properties.Appearance.Options.UseForeColor = True
        Me.SearchShortcuts.Properties.AutoHeight = False
        Me.SearchShortcuts.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.SearchShortcuts.Properties.NullValuePrompt = "بحث في الاختصارات…"
        Me.SearchShortcuts.Properties.NullValuePromptForeColor = System.Drawing.Color.FromArgb(CType(CType(148, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(184, Byte), Integer))
        Me.SearchShortcuts.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchShortcuts.Size = New System.Drawing.Size(315, 30)
        Me.SearchShortcuts.TabIndex = 0
        '
        'BtnManage
        '
        Me.BtnManage.AccessibleName = "إدارة الاختصارات"
        Me.BtnManage.ToolTip = "إدارة الاختصارات"
        Me.BtnManage.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnManage.Location = New System.Drawing.Point(8, 8)
        Me.BtnManage.Name = "BtnManage"
        Me.BtnManage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnManage.Size = New System.Drawing.Size(28, 28)
        Me.BtnManage.TabIndex = 1
        Me.BtnManage.ImageOptions.SvgImage = LoadSvg(resources, "ManageSvg")
        Me.BtnManage.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnManage.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        '
        'PanelDivider
        '
        Me.PanelDivider.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.PanelDivider.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelDivider.Location = New System.Drawing.Point(0, 0)
        Me.PanelDivider.Name = "PanelDivider"
        Me.PanelDivider.Size = New System.Drawing.Size(1, 382)
        Me.PanelDivider.TabIndex = 0
        '
        'colItemID
        '
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Name = "colItemID"
        '
        'colItemPageID
        '
        Me.colItemPageID.FieldName = "PageID"
        Me.colItemPageID.Name = "colItemPageID"
        '
        'colItemText
        '
        Me.colItemText.FieldName = "DisplayText"
        Me.colItemText.Name = "colItemText"
        '
        'colItemPrice
        '
        Me.colItemPrice.FieldName = "PriceText"
        Me.colItemPrice.Name = "colItemPrice"
        '
        'colItemColor
        '
        Me.colItemColor.FieldName = "TileColor"
        Me.colItemColor.Name = "colItemColor"
        '
        'colItemSearch
        '
        Me.colItemSearch.FieldName = "SearchText"
        Me.colItemSearch.Name = "colItemSearch"
        '
        'colItemFullName
        '
        Me.colItemFullName.FieldName = "FullName"
        Me.colItemFullName.Name = "colItemFullName"
        '
        'colItemNameSize
        '
        Me.colItemNameSize.FieldName = "NameSize"
        Me.colItemNameSize.Name = "colItemNameSize"
        '
        'colPageID
        '
        Me.colPageID.FieldName = "PageID"
        Me.colPageID.Name = "colPageID"
        '
        'colPageName
        '
        Me.colPageName.FieldName = "PageName"
        Me.colPageName.Name = "colPageName"
        '
        'colPageColor
        '
        Me.colPageColor.FieldName = "PageColor"
        Me.colPageColor.Name = "colPageColor"
        '
        'UcItemShortcutPanel
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.EmptyHint)
        Me.Controls.Add(Me.GridItems)
        Me.Controls.Add(Me.PageStripBand)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.PanelDivider)
        Me.Name = "UcItemShortcutPanel"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(360, 382)
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.SearchShortcuts.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PageStripBand.ResumeLayout(False)
        CType(Me.GridPages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TileViewPages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridItems, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TileViewItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderPanel As Panel
    Friend WithEvents SearchShortcuts As DevExpress.XtraEditors.SearchControl
    Friend WithEvents BtnManage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PageStripBand As Panel
    Friend WithEvents PageStripDivider As Panel
    Friend WithEvents GridPages As DevExpress.XtraGrid.GridControl
    Friend WithEvents TileViewPages As DevExpress.XtraGrid.Views.Tile.TileView
    Friend WithEvents colPageID As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colPageName As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colPageColor As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents GridItems As DevExpress.XtraGrid.GridControl
    Friend WithEvents TileViewItems As DevExpress.XtraGrid.Views.Tile.TileView
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colItemPageID As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colItemText As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colItemPrice As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colItemColor As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colItemSearch As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colItemFullName As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colItemNameSize As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents EmptyHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelDivider As Panel
End Class
