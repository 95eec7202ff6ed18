' Shared helpers that give the form's DevExpress controls one consistent look and behavior:
' display-only grids and columns, captioned groups and tabs, right-aligned labels, centered
' editors, icon buttons, hidden fields and a bottom button rail. Tab and button icons are loaded
' through LoadSvg from SVG text stored in the form's resource manager. ConfigurePicker and
' ConfigureTime call ConfigureEditor first, so its name, docking, margin and text alignment are
' applied before their own settings. The helpers keep no state and only set properties on the
' control passed in.
Imports DevExpress.XtraEditors

Partial Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reads the resource under key as a string, encodes it as UTF-8 and parses it as SVG, so the
    ''' resource must be stored as SVG markup text. A missing key makes GetString return Nothing,
    ''' and GetBytes then throws ArgumentNullException.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function
    Private Shared Sub ConfigureTab(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New System.Windows.Forms.Padding(2)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub
    ''' <summary>
    ''' Links the grid and view in both directions (MainView, ViewCollection and GridControl) and
    ''' makes the view display-only, with no editing, grouping panel or row indicator.
    ''' </summary>
    Private Shared Sub ConfigureGrid(grid As DevExpress.XtraGrid.GridControl, view As DevExpress.XtraGrid.Views.Grid.GridView, gridName As String, viewName As String)
        grid.Name = gridName
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        grid.TabStop = False
        view.Name = viewName
        view.GridControl = grid
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsView.RowAutoHeight = True
        view.OptionsCustomization.AllowGroup = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        ' A fixed 28-pixel row height works with RowAutoHeight, which lets rows grow taller when
        ' wrapped cell text needs more room.
        view.RowHeight = 28
        ' Applies the same centered alignment to the header panel and to the data rows.
        For Each style As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            style.Options.UseTextOptions = True
            style.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            style.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub
    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub
    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        ' Horizontal auto-size fits the label's width to its text, and Far alignment puts the text
        ' on the right in left-to-right layouts, next to the editor beside it.
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub
    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit, name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        ' Only TextEdit-based editors get the Enter-to-next and alignment settings. Other BaseEdit
        ' types keep only the name, dock and margin set above.
        Dim text = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If text Is Nothing Then Return
        text.EnterMoveNextControl = True
        ' Turning off AutoHeight lets the docked editor fill the full height of its layout cell.
        text.Properties.AutoHeight = False
        text.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        text.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        text.Properties.Appearance.Options.UseTextOptions = True
    End Sub
    Private Shared Sub ConfigurePicker(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String, prompt As String)
        ConfigureEditor(editor, name)
        ' Replaces the default buttons with a single drop-down button. HideTextEditor makes the
        ' value choosable only from the list, and NullValuePrompt is shown while nothing is
        ' chosen.
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        editor.Properties.NullValuePrompt = prompt
    End Sub
    Private Shared Sub ConfigureTime(editor As DevExpress.XtraEditors.TimeEdit, name As String)
        ConfigureEditor(editor, name)
        ' The starting value is midnight on a fixed date. Because every format below is HH:mm:ss,
        ' only the time part is ever shown or typed.
        editor.EditValue = New Date(2020, 3, 7, 0, 0, 0)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.DisplayFormat.FormatString = "HH:mm:ss"
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        editor.Properties.EditFormat.FormatString = "HH:mm:ss"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Custom
        ' The display format, edit format and input mask share one 24-hour pattern, so the text
        ' shown matches the text accepted while editing.
        editor.Properties.MaskSettings.Set("mask", "HH:mm:ss")
    End Sub
    ''' <summary>
    ''' Makes the editor read-only, removes it from the tab order and sets Tag to an empty string.
    ''' Visibility and layout are left to the caller.
    ''' </summary>
    Private Shared Sub ConfigureHiddenEdit(editor As DevExpress.XtraEditors.TextEdit, name As String)
        editor.Name = name
        editor.Properties.ReadOnly = True
        editor.TabStop = False
        editor.Tag = String.Empty
    End Sub
    Private Shared Sub ConfigureHiddenLabel(label As System.Windows.Forms.Control, name As String)
        label.Name = name
        ' The control's text is set to its own name. AutoSize is turned on only when the control
        ' is a plain WinForms Label.
        label.Text = name
        label.Tag = String.Empty
        Dim widget = TryCast(label, System.Windows.Forms.Label)
        If widget IsNot Nothing Then widget.AutoSize = True
    End Sub
    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' MinWidth is the smaller of the width and 50. For example, a width of 120 gives a minimum
        ' of 50, and a width of 30 gives a minimum of 30, so the minimum never exceeds the
        ' starting width.
        column.MinWidth = System.Math.Min(width, 50)
        column.OptionsColumn.AllowEdit = False
        ' Columns cannot take focus. Together with the view's disabled focused-cell appearance, no
        ' single cell is highlighted.
        column.OptionsColumn.AllowFocus = False
        column.OptionsColumn.ReadOnly = True
        For Each style As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            style.Options.UseTextOptions = True
            style.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            style.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' A height of 41 fills the rail exactly: the rail is 49 pixels tall with 4 pixels of
        ' padding at the top and bottom, and 49 − 8 = 41.
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        ' Places the 20-pixel icon to the right of the caption. The button stays out of the tab
        ' order.
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.TabStop = False
    End Sub
    ''' <summary>
    ''' Lays out one row: auto-sized columns for the leading controls, then one 100% spacer column,
    ''' then auto-sized columns for the trailing controls. For example, 2 leading and 3 trailing
    ''' controls give 6 columns. The leading controls sit in columns 0 and 1, column 2 stays empty,
    ''' and the trailing controls fill columns 3 to 5 at the right edge. With two empty arrays, the
    ''' rail has only the spacer column.
    ''' </summary>
    Private Shared Sub ConfigureRailTable(rail As System.Windows.Forms.TableLayoutPanel, name As String, leading() As System.Windows.Forms.Control, trailing() As System.Windows.Forms.Control)
        rail.Name = name
        rail.Dock = System.Windows.Forms.DockStyle.Bottom
        rail.Height = 49
        rail.Padding = New System.Windows.Forms.Padding(4)
        rail.ColumnCount = leading.Length + 1 + trailing.Length
        rail.RowCount = 1
        For index = 0 To leading.Length - 1
            rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For index = 0 To trailing.Length - 1
            rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        rail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For index = 0 To leading.Length - 1
            rail.Controls.Add(leading(index), index, 0)
        Next
        For index = 0 To trailing.Length - 1
            ' Each trailing control is placed after the spacer, at column leading.Length + 1 +
            ' index.
            rail.Controls.Add(trailing(index), leading.Length + 1 + index, 0)
        Next
    End Sub
End Class
