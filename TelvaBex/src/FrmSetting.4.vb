' Shared helper routines that build the settings form's tab pages, caption groups, grid layouts,
' editors and command buttons, each taking the control to style and its name and caption from the
' caller. NewToggleTable and NewEditorTable create grids of fixed 32-pixel rows followed by one
' stretching row, and the Place helpers drop toggles, labels and editors into given cells of such
' a grid. GroupHeight uses the same 32-pixel row height, so a group sized with it fits a table
' built with the same row count. Most editor configurators start from ConfigureCenteredText and
' then adjust buttons, text-edit style and Tag markers. Tab icons come from SVG markup held as
' resource strings and parsed by LoadSvg.
Partial Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Height is a fixed 38 plus 32 per row, matching the absolute row height the table builders
    ''' use; for 3 rows this gives 38 + 96 = 134.
    ''' </summary>
    Private Shared Function GroupHeight(rows As Integer) As Integer
        Return 38 + rows * 32
    End Function

    ''' <summary>
    ''' The icon is looked up by key in the given resource manager and parsed through LoadSvg.
    ''' AutoScroll lets content taller than the page scroll instead of being clipped.
    ''' </summary>
    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(4)
        page.AutoScroll = True
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.Margin = New Padding(0, 0, 0, 4)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Builds a three-column grid of equal percent widths. RowCount is rows + 1 because the extra
    ''' last row takes the leftover height at 100 percent, keeping the toggle rows at a fixed 32
    ''' pixels at the top; for rows = 2 the row styles are 32, 32 and 100 percent.
    ''' </summary>
    Private Shared Function NewToggleTable(name As String, rows As Integer) As TableLayoutPanel
        Dim table As New TableLayoutPanel()
        table.Name = name
        table.Dock = DockStyle.Fill
        table.Padding = New Padding(8, 2, 8, 2)
        table.ColumnCount = 3
        table.RowCount = rows + 1
        For column As Integer = 1 To 3
            table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33F))
        Next
        For row As Integer = 1 To rows
            table.RowStyles.Add(New RowStyle(SizeType.Absolute, 32.0F))
        Next
        table.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Return table
    End Function

    ''' <summary>
    ''' Four columns alternate two fixed 165-pixel columns with two percent columns that split the
    ''' remaining width evenly. Rows follow the same pattern as NewEditorTable's sibling: fixed
    ''' 32-pixel rows plus one trailing filler row.
    ''' </summary>
    Private Shared Function NewEditorTable(name As String, rows As Integer) As TableLayoutPanel
        Dim table As New TableLayoutPanel()
        table.Name = name
        table.Dock = DockStyle.Fill
        table.Padding = New Padding(8, 2, 8, 2)
        table.ColumnCount = 4
        table.RowCount = rows + 1
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 165.0F))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 165.0F))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        For row As Integer = 1 To rows
            table.RowStyles.Add(New RowStyle(SizeType.Absolute, 32.0F))
        Next
        table.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Return table
    End Function

    ''' <summary>
    ''' OnText and OffText get the same caption, so the text does not change when the switch flips.
    ''' With AutoWidth off and Dock set to Fill, the toggle takes the whole cell minus its margin.
    ''' </summary>
    Private Shared Sub PlaceToggle(table As TableLayoutPanel, toggle As DevExpress.XtraEditors.ToggleSwitch, name As String, caption As String, column As Integer, row As Integer)
        toggle.Name = name
        toggle.Properties.OnText = caption
        toggle.Properties.OffText = caption
        toggle.Properties.AutoWidth = False
        toggle.Dock = DockStyle.Fill
        toggle.Margin = New Padding(4, 3, 4, 3)
        table.Controls.Add(toggle, column, row)
    End Sub

    ''' <summary>
    ''' Unlike PlaceToggle, no cell, dock or margin is set; the toggle is added straight to the
    ''' host's control collection.
    ''' </summary>
    Private Shared Sub PlaceHiddenFlag(host As Control, toggle As DevExpress.XtraEditors.ToggleSwitch, name As String, caption As String)
        toggle.Name = name
        toggle.Properties.OnText = caption
        toggle.Properties.OffText = caption
        host.Controls.Add(toggle)
    End Sub

    ''' <summary>
    ''' Anchoring only to the right pushes the label against the right edge of its cell while the
    ''' table layout centres it vertically in the 32-pixel row.
    ''' </summary>
    Private Shared Sub PlaceLabel(table As TableLayoutPanel, label As DevExpress.XtraEditors.LabelControl, name As String, caption As String, column As Integer, row As Integer)
        label.Name = name
        label.Text = caption
        label.Anchor = AnchorStyles.Right
        table.Controls.Add(label, column, row)
    End Sub

    ''' <summary>
    ''' Left and right anchors stretch the editor across its cell while it stays vertically centred.
    ''' A span of 1 or less is ignored, so the editor keeps a single column.
    ''' </summary>
    Private Shared Sub PlaceEditor(table As TableLayoutPanel, editor As Control, column As Integer, row As Integer, Optional columnSpan As Integer = 1)
        editor.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        editor.Margin = New Padding(3, 2, 3, 2)
        table.Controls.Add(editor, column, row)
        If columnSpan > 1 Then
            table.SetColumnSpan(editor, columnSpan)
        End If
    End Sub

    ''' <summary>
    ''' Sets up an integer-only spinner from 0 to maximum that may be left empty; only up and down
    ''' spin buttons remain after the existing buttons are cleared. EditValue is cleared last so the
    ''' editor starts empty and shows its null prompt.
    ''' </summary>
    Private Shared Sub ConfigureNumberFormatSpinner(editor As DevExpress.XtraEditors.SpinEdit, name As String, maximum As Integer)
        ConfigureCenteredText(editor, name)
        editor.Tag = "SKIP_Save"
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.IsFloatValue = False
        editor.Properties.MinValue = 0D
        editor.Properties.MaxValue = New Decimal(maximum)
        editor.Properties.Increment = 1D
        editor.Properties.NullValuePrompt = "حسب العرض الحالي"
        editor.Properties.NullValuePromptShowForEmptyValue = True
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinUp))
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinDown))
        ' The maximum is formatted with the invariant culture, so for maximum 9 the tooltip always
        ' contains the plain digit "9" whatever the current culture is.
        editor.ToolTip = "عرض فقط للشركة كلها. فارغ = عرض كل شاشة كما هو. القيم المسموحة من 0 إلى " & maximum.ToString(System.Globalization.CultureInfo.InvariantCulture) & ". اضغط حذف لمسح الاختيار."
        editor.AccessibleName = editor.ToolTip
        editor.EditValue = Nothing
    End Sub

    ''' <summary>
    ''' The alignment settings only take effect because UseTextOptions is switched on first.
    ''' </summary>
    Private Shared Sub ConfigureCenteredText(editor As DevExpress.XtraEditors.TextEdit, name As String)
        editor.Name = name
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    Private Shared Sub ConfigurePlainText(editor As TextBox, name As String)
        editor.Name = name
        editor.TextAlign = HorizontalAlignment.Center
    End Sub

    ''' <summary>
    ''' The printer combo keeps a single drop-down button and blocks typing, so a value can only be
    ''' picked from its list. No items are added here, and TabStop being off leaves it out of
    ''' keyboard tab order.
    ''' </summary>
    Private Shared Sub ConfigurePrinter(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String)
        ConfigureCenteredText(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.TabStop = False
    End Sub

    ''' <summary>
    ''' The starting value is assigned before the items are added. The editor is marked with the Tag
    ''' string "index", and typing is blocked so only list items can be chosen.
    ''' </summary>
    Private Shared Sub ConfigureIndexCombo(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String, value As String, items As Object())
        ConfigureCenteredText(editor, name)
        editor.EditValue = value
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.Items.AddRange(items)
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.Tag = "index"
    End Sub

    ''' <summary>
    ''' Keeps a drop-down button plus a second button of kind 2, blocks typing, and sets a 16-pixel
    ''' size for the context image shown inside the edit box.
    ''' </summary>
    Private Shared Sub ConfigureMarblePicker(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String, hint As String)
        ConfigureCenteredText(editor, name)
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        editor.Properties.ContextImageOptions.SvgImageSize = New Size(16, 16)
        editor.ToolTip = hint
    End Sub

    ''' <summary>
    ''' Every command button is 41 pixels tall, with the width chosen by the caller; the caption
    ''' also serves as the accessible name, and any SVG image is drawn at 20 pixels to the right of
    ''' the text.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5F)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub

    ''' <summary>
    ''' The resource holds SVG markup as a string, which is encoded to UTF-8 bytes and parsed from
    ''' an in-memory stream.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
