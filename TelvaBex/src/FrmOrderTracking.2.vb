' Shared helpers give the form's captions, scope editors, grid columns, command buttons and filter
' chips one uniform set of layout and appearance settings. Numeric grid columns show three
' decimals, and amount and quantity columns also get a footer sum. Button and chip icons are SVG
' markup stored as text resources, which LoadSvg turns into images.
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Class FrmOrderTracking
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The resource holds the SVG as a string, so it is encoded to UTF-8 bytes and parsed from a
    ''' memory stream. If the key is missing, GetString returns Nothing and GetBytes throws.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' AutoSizeMode None together with Dock Fill makes the label take the size of its container
    ''' cell, so the centering covers the whole cell. The alignment only applies while
    ''' UseTextOptions is True.
    ''' </summary>
    Private Shared Sub ConfigureCaption(label As LabelControl, name As String, caption As String)
        label.Name = name
        label.Text = caption
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(4, 0, 4, 0)
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Turning off AutoHeight lets the docked editor's height follow its cell instead of its font.
    ''' </summary>
    Private Shared Sub ConfigureScopeEditor(editor As BaseEdit)
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(4, 0, 4, 0)
        editor.Properties.AutoHeight = False
        editor.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' The column is always made visible, and VisibleIndex sets its position among the visible
    ''' columns. Header and cell text are both centered.
    ''' </summary>
    Private Shared Sub ConfigureColumn(column As GridColumn,
                                       name As String,
                                       field As String,
                                       caption As String,
                                       index As Integer,
                                       width As Integer,
                                       minWidth As Integer)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = minWidth
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
    End Sub

    ''' <summary>
    ''' The "n3" format shows three decimals with group separators, so 1234.5 displays as 1,234.500
    ''' under an English culture. The footer sums the column's own field in the same format.
    ''' </summary>
    Private Shared Sub ConfigureAmount(column As GridColumn)
        column.DisplayFormat.FormatType = FormatType.Numeric
        column.DisplayFormat.FormatString = "n3"
        column.Summary.Add(DevExpress.Data.SummaryItemType.Sum, column.FieldName, "{0:n3}")
    End Sub

    ''' <summary>
    ''' This sets formatting only and adds no summary.
    ''' </summary>
    Private Shared Sub ConfigureNumber(column As GridColumn)
        column.DisplayFormat.FormatType = FormatType.Numeric
        column.DisplayFormat.FormatString = "n3"
    End Sub

    ''' <summary>
    ''' The footer total sums sumField, which can differ from the column's own field.
    ''' </summary>
    Private Shared Sub ConfigureQuantity(column As GridColumn, sumField As String)
        ConfigureNumber(column)
        column.Summary.Add(DevExpress.Data.SummaryItemType.Sum, sumField, "{0:n3}")
    End Sub

    ''' <summary>
    ''' Height is fixed at 41 while the caller chooses the width. AccessibleName repeats the
    ''' caption, and the icon is drawn at 20 by 20.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As SimpleButton,
                                        name As String,
                                        caption As String,
                                        hint As String,
                                        iconKey As String,
                                        resources As System.ComponentModel.ComponentResourceManager,
                                        width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = CType(3, ImageLocation)
    End Sub

    ''' <summary>
    ''' All chips share GroupIndex 1, so checking one unchecks the others. AllowAllUnchecked False
    ''' keeps one chip checked at all times. TabStop False leaves the chips out of the tab order.
    ''' </summary>
    Private Shared Sub ConfigureChip(chip As CheckButton,
                                     name As String,
                                     caption As String,
                                     hint As String,
                                     iconKey As String,
                                     resources As System.ComponentModel.ComponentResourceManager)
        chip.Name = name
        chip.AccessibleName = caption
        chip.Text = caption
        chip.ToolTip = hint
        chip.Size = New System.Drawing.Size(150, 32)
        chip.Margin = New Padding(2, 0, 2, 0)
        chip.GroupIndex = 1
        chip.AllowAllUnchecked = False
        chip.TabStop = False
        chip.PaintStyle = PaintStyles.Light
        chip.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        chip.Appearance.Options.UseFont = True
        chip.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        chip.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        chip.ImageOptions.Location = CType(3, ImageLocation)
    End Sub

End Class
