' Shared helpers that give the form's controls one look and layout: tab pages and buttons with SVG
' icons, caption groups, caption/editor TableLayoutPanels, and read-only grids. SVG icons are
' stored as markup text in the form's resources and turned into images when needed. The layout
' helpers share one cell convention: pair p puts its caption in column 2p and its editor in column
' 2p+1. So ConfigurePairs or ConfigureTriplePairs must build the columns and rows before
' PlaceFilter, PlaceValue or PlaceWide add controls to them.
Partial Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reads the resource entry as a string, encodes it as UTF-8 and lets SvgImage parse it from a
    ''' memory stream. A key with no string entry gives Nothing, which GetBytes rejects with an
    ''' exception.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New System.Windows.Forms.Padding(4)
        ' Icon loading goes through LoadSvg, so iconKey must name a string resource that holds SVG
        ' markup.
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String, rows As Integer())
        group.Name = name
        group.Text = caption
        group.Dock = System.Windows.Forms.DockStyle.Top
        ' Height is the sum of the row heights plus 38 pixels. For rows {30, 30, 30} the group is
        ' 128 pixels tall. Pass the same array that sizes the inner grid, so the group fits its
        ' content exactly.
        group.Height = 38 + rows.Sum()
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5F, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Builds a two-pair grid: a fixed 120-pixel caption column followed by an editor column taking
    ''' half the remaining width, repeated once. Each entry of rows becomes an absolute-height row,
    ''' so rows(i) sets the height of grid row i.
    ''' </summary>
    Private Shared Sub ConfigurePairs(grid As System.Windows.Forms.TableLayoutPanel, name As String, rows As Integer())
        grid.Name = name
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        grid.ColumnCount = 4
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0F))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0F))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        grid.RowCount = rows.Length
        For Each rowHeight As Integer In rows
            grid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, CSng(rowHeight)))
        Next
    End Sub

    ''' <summary>
    ''' Six-column variant: three pairs, each a 90-pixel caption column and an editor column of one
    ''' third of the remaining width. Rows are built the same way as in ConfigurePairs.
    ''' </summary>
    Private Shared Sub ConfigureTriplePairs(grid As System.Windows.Forms.TableLayoutPanel, name As String, rows As Integer())
        grid.Name = name
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        grid.ColumnCount = 6
        For pairIndex As Integer = 0 To 2
            grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0F))
            grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33F))
        Next
        grid.RowCount = rows.Length
        For Each rowHeight As Integer In rows
            grid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, CSng(rowHeight)))
        Next
    End Sub

    Private Shared Sub ConfigureCombo(combo As DevExpress.XtraEditors.ComboBoxEdit)
        ' Turns off the text editor, so the user can only pick from the list and cannot type free
        ' text.
        combo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ' Clears the existing buttons before adding the drop-down button, so calling this twice
        ' still leaves a single button.
        combo.Properties.Buttons.Clear()
        combo.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        combo.Properties.DropDownRows = 12
    End Sub

    ''' <summary>
    ''' Adds a right-aligned caption in column pair*2 and its editor in column pair*2+1 of the given
    ''' row. For example, pair 1, row 2 puts the label in column 2 and the editor in column 3. The
    ''' label's name is the editor name plus "Caption", so editor names must be unique on the form.
    ''' </summary>
    Private Shared Sub PlaceFilter(grid As System.Windows.Forms.TableLayoutPanel, caption As String, editor As DevExpress.XtraEditors.BaseEdit, name As String, pair As Integer, row As Integer)
        Dim captionLabel As New DevExpress.XtraEditors.LabelControl()
        captionLabel.Name = name & "Caption"
        captionLabel.Text = caption
        captionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        captionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        captionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        captionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        captionLabel.Appearance.Options.UseTextOptions = True
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        ' With AutoHeight off, the editor fills the absolute row height instead of sizing itself.
        editor.Properties.AutoHeight = False
        grid.Controls.Add(captionLabel, pair * 2, row)
        grid.Controls.Add(editor, pair * 2 + 1, row)
    End Sub

    Private Shared Sub PlaceValue(grid As System.Windows.Forms.TableLayoutPanel, caption As String, editor As DevExpress.XtraEditors.TextEdit, name As String, pair As Integer, row As Integer, Optional pairSpan As Integer = 1)
        Dim captionLabel As New DevExpress.XtraEditors.LabelControl()
        captionLabel.Name = name & "Caption"
        captionLabel.Text = caption
        captionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        captionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        captionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        captionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        captionLabel.Appearance.Options.UseTextOptions = True
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.Properties.AutoHeight = False
        ' Value fields are display-only: they are read-only and dropped from the tab order, unlike
        ' filters.
        editor.Properties.ReadOnly = True
        editor.TabStop = False
        grid.Controls.Add(captionLabel, pair * 2, row)
        grid.Controls.Add(editor, pair * 2 + 1, row)
        ' A pairSpan of n stretches the editor over 2n-1 columns, covering the caption and editor
        ' cells of the following pairs. For pair 0 with span 2, the editor spans columns 1 to 3.
        ' Those cells must stay empty.
        If pairSpan > 1 Then
            grid.SetColumnSpan(editor, pairSpan * 2 - 1)
        End If
    End Sub

    ''' <summary>
    ''' Sets up a single-line, vertically centred label that fills its cell. Text that is too long
    ''' is not wrapped onto more lines.
    ''' </summary>
    Private Shared Sub ConfigureNote(note As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        note.Name = name
        note.Text = text
        note.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        note.Dock = System.Windows.Forms.DockStyle.Fill
        note.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        note.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        note.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        note.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub PlaceWide(grid As System.Windows.Forms.TableLayoutPanel, control As System.Windows.Forms.Control, row As Integer)
        grid.Controls.Add(control, 0, row)
        ' Spans four columns, which is the full width of a ConfigurePairs grid. In a six-column
        ' triple grid it covers only the first two pairs.
        grid.SetColumnSpan(control, 4)
    End Sub

    Private Shared Sub ConfigureGrid(grid As DevExpress.XtraGrid.GridControl, view As DevExpress.XtraGrid.Views.Grid.GridView, gridName As String, viewName As String)
        grid.Name = gridName
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        ' The view is set as MainView, added to ViewCollection and linked back to the grid, so the
        ' grid and view stay attached to each other.
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.Name = viewName
        view.GridControl = grid
        ' Editing is disabled, and grouping is removed both from the UI and from customization, so
        ' the grid only displays rows.
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsCustomization.AllowGroup = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
    End Sub

    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, field As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' The minimum width is capped at 70 but never exceeds the requested width. A width of 50
        ' gives a minimum of 50, and a width of 200 gives 70.
        column.MinWidth = System.Math.Min(width, 70)
    End Sub

    ''' <summary>
    ''' Call this after ConfigureColumn, because it overrides MinWidth with 125 so a full date and
    ''' time fits.
    ''' </summary>
    Private Shared Sub ConfigureDateColumn(column As DevExpress.XtraGrid.Columns.GridColumn)
        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        column.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm:ss"
        column.MinWidth = 125
    End Sub

    Private Shared Sub CenterGrid(view As DevExpress.XtraGrid.Views.Grid.GridView)
        ' Centres text without wrapping, first in the view-wide header and row appearances.
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Next
        ' Then applies the same settings to each column's own header and cell appearance. Only
        ' columns already in view.Columns are affected, so call this after all columns are added.
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each columnAppearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                columnAppearance.Options.UseTextOptions = True
                columnAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                columnAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                columnAppearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            Next
        Next
    End Sub

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        ' AccessibleName repeats the caption, so the button's accessible name matches its visible
        ' text.
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' Height is fixed at 41 pixels and only the width varies by caller. The SVG icon is drawn
        ' at 20x20 to the left of the text.
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5F)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub
End Class
