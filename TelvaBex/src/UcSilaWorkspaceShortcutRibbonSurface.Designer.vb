<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSilaWorkspaceShortcutRibbonSurface
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.gridShortcuts = New DevExpress.XtraGrid.GridControl()
        Me.tileViewShortcuts = New DevExpress.XtraGrid.Views.Tile.TileView()
        Me.colShortcutKey = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colShortcutCaption = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colShortcutDescription = New DevExpress.XtraGrid.Columns.TileViewColumn()
        Me.colShortcutTileImage = New DevExpress.XtraGrid.Columns.TileViewColumn()
        CType(Me.gridShortcuts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tileViewShortcuts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridShortcuts
        '
        Me.gridShortcuts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridShortcuts.Location = New System.Drawing.Point(0, 0)
        Me.gridShortcuts.MainView = Me.tileViewShortcuts
        Me.gridShortcuts.Name = "gridShortcuts"
        Me.gridShortcuts.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.gridShortcuts.Size = New System.Drawing.Size(1040, 158)
        Me.gridShortcuts.TabIndex = 0
        Me.gridShortcuts.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.tileViewShortcuts})
        '
        'tileViewShortcuts
        '
        Me.tileViewShortcuts.AnimateArrival = False
        Me.tileViewShortcuts.Appearance.EmptySpace.BackColor = System.Drawing.Color.White
        Me.tileViewShortcuts.Appearance.EmptySpace.Options.UseBackColor = True
        Me.tileViewShortcuts.Appearance.ItemFocused.BackColor = System.Drawing.Color.Transparent
        Me.tileViewShortcuts.Appearance.ItemFocused.Options.UseBackColor = True
        Me.tileViewShortcuts.Appearance.ItemHovered.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.tileViewShortcuts.Appearance.ItemHovered.Options.UseBackColor = True
        Me.tileViewShortcuts.Appearance.ItemNormal.BackColor = System.Drawing.Color.Transparent
        Me.tileViewShortcuts.Appearance.ItemNormal.Options.UseBackColor = True
        Me.tileViewShortcuts.Appearance.ItemPressed.BackColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.tileViewShortcuts.Appearance.ItemPressed.Options.UseBackColor = True
        Me.tileViewShortcuts.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.tileViewShortcuts.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colShortcutKey, Me.colShortcutCaption, Me.colShortcutDescription, Me.colShortcutTileImage})
        Me.tileViewShortcuts.GridControl = Me.gridShortcuts
        Me.tileViewShortcuts.Name = "tileViewShortcuts"
        Me.tileViewShortcuts.OptionsBehavior.Editable = False
        Me.tileViewShortcuts.OptionsHtmlTemplate.ItemAutoHeight = False
        Me.tileViewShortcuts.OptionsSelection.MultiSelect = False
        Me.tileViewShortcuts.OptionsTiles.AllowItemHover = True
        Me.tileViewShortcuts.OptionsTiles.AllowPressAnimation = False
        Me.tileViewShortcuts.OptionsTiles.ColumnCount = 7
        Me.tileViewShortcuts.OptionsTiles.HorizontalContentAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.tileViewShortcuts.OptionsTiles.HighlightFocusedTileStyle = DevExpress.XtraGrid.Views.Tile.HighlightFocusedTileStyle.BorderAndContent
        Me.tileViewShortcuts.OptionsTiles.IndentBetweenItems = 8
        Me.tileViewShortcuts.OptionsTiles.ItemBorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Never
        Me.tileViewShortcuts.OptionsTiles.ItemPadding = New System.Windows.Forms.Padding(0)
        Me.tileViewShortcuts.OptionsTiles.ItemSize = New System.Drawing.Size(100, 112)
        Me.tileViewShortcuts.OptionsTiles.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tileViewShortcuts.OptionsTiles.Padding = New System.Windows.Forms.Padding(20, 7, 20, 12)
        Me.tileViewShortcuts.OptionsTiles.ScrollMode = DevExpress.XtraEditors.TileControlScrollMode.TouchScrollBar
        Me.tileViewShortcuts.OptionsTiles.StretchItems = False
        Me.tileViewShortcuts.OptionsTiles.VerticalContentAlignment = DevExpress.Utils.VertAlignment.Top
        Me.tileViewShortcuts.OptionsView.ShowViewCaption = False
        Me.tileViewShortcuts.TileHtmlTemplate.Name = "SilaWorkspaceShortcutTileTemplate"
        Me.tileViewShortcuts.TileHtmlTemplate.Template = "<div class='shortcut-tile' title='${Caption}'><div class='shortcut-icon-shell'><" &
    "img class='shortcut-icon' src='${TileImage}'/><div class='shortcut-star'>&#9733;<" &
    "/div></div><div class='shortcut-caption'>${Caption}</div><div class='shortcut-des" &
    "cription'>${Description}</div></div>"
        Me.tileViewShortcuts.TileHtmlTemplate.Styles = ".shortcut-tile { width: 100%; height: 100%; display: flex; flex-direction: column; align-i" &
    "tems: center; justify-content: flex-start; padding-top: 2px; } .shortcut-icon-sh" &
    "ell { position: relative; width: 56px; height: 56px; display: flex; align-items:" &
    " center; justify-content: center; background-color: #ffffff; border: 1px solid #" &
    "dce4eb; border-radius: 6px; } .shortcut-icon { width: 40px; height: 40px; object" &
    "-fit: contain; } .shortcut-star { position: absolute; top: -4px; right: -4px; co" &
    "lor: #e8a400; font-family: 'Segoe UI Symbol'; font-size: 12px; line-height: 14px" &
    "; } .shortcut-caption { width: 100%; height: 36px; margin-top: 3px; color: #26324" &
    "4; font-family: 'Segoe UI'; font-size: 13px; line-height: 18px; text-align: cente" &
    "r; white-space: normal; overflow: hidden; } .shortcut-description { width: 100%;" &
    " height: 14px; color: #657184; font-family: 'Segoe UI'; font-size: 10px; line-hei" &
    "ght: 14px; text-align: center; white-space: nowrap; overflow: hidden; }"
        '
        'colShortcutKey
        '
        Me.colShortcutKey.FieldName = "Key"
        Me.colShortcutKey.Name = "colShortcutKey"
        '
        'colShortcutCaption
        '
        Me.colShortcutCaption.FieldName = "Caption"
        Me.colShortcutCaption.Name = "colShortcutCaption"
        '
        'colShortcutDescription
        '
        Me.colShortcutDescription.FieldName = "Description"
        Me.colShortcutDescription.Name = "colShortcutDescription"
        '
        'colShortcutTileImage
        '
        Me.colShortcutTileImage.FieldName = "TileImage"
        Me.colShortcutTileImage.Name = "colShortcutTileImage"
        '
        'UcSilaWorkspaceShortcutRibbonSurface
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gridShortcuts)
        Me.MinimumSize = New System.Drawing.Size(0, 128)
        Me.Name = "UcSilaWorkspaceShortcutRibbonSurface"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1040, 162)
        CType(Me.gridShortcuts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tileViewShortcuts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridShortcuts As DevExpress.XtraGrid.GridControl
    Friend WithEvents tileViewShortcuts As DevExpress.XtraGrid.Views.Tile.TileView
    Friend WithEvents colShortcutKey As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colShortcutCaption As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colShortcutDescription As DevExpress.XtraGrid.Columns.TileViewColumn
    Friend WithEvents colShortcutTileImage As DevExpress.XtraGrid.Columns.TileViewColumn
End Class
