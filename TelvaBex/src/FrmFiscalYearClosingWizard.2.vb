' Helper routines that give the wizard's DevExpress controls a shared look and layout. Each
' routine receives one already-created control, plus a caption and other values where it takes
' them, and sets only that control's docking, size, spacing, fonts and text alignment; the
' routines share no state. ConfigureDateEditor builds on ConfigureEditor and leaves each date
' editor with exactly one dropdown button. ConfigureReadOnlyDate reaches that button by index, so
' it expects ConfigureDateEditor to have run on the same editor first.
Partial Class FrmFiscalYearClosingWizard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Gives a section header a fixed 34-pixel band at the top of its container, with a larger bold
    ''' font than the description label below it.
    ''' </summary>
    Private Sub ConfigureHeaderLabel(label As DevExpress.XtraEditors.LabelControl, caption As String)
        label.Dock = DockStyle.Top
        label.Height = 34
        label.Padding = New Padding(10, 6, 10, 0)
        ' With auto-size turned off, the label keeps the Height set above instead of resizing to
        ' its text.
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        ' The font set on the line above only takes effect once UseFont is on; the same applies to
        ' UseTextOptions and the text options that follow.
        label.Appearance.Options.UseFont = True
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' A long caption wraps first and is then cut with an ellipsis where it no longer fits the
        ' fixed height.
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        label.Text = caption
    End Sub

    ''' <summary>
    ''' Like the header label but 26 pixels high, with padding mostly at the bottom, and no font
    ''' override, so it keeps the default appearance font.
    ''' </summary>
    Private Sub ConfigureDescriptionLabel(label As DevExpress.XtraEditors.LabelControl, caption As String)
        label.Dock = DockStyle.Top
        label.Height = 26
        label.Padding = New Padding(10, 0, 10, 4)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        label.Text = caption
    End Sub

    ''' <summary>
    ''' Docked to the bottom edge rather than the top, so it stays below any content docked above
    ''' it.
    ''' </summary>
    Private Sub ConfigureStatusLabel(label As DevExpress.XtraEditors.LabelControl, caption As String)
        label.Dock = DockStyle.Bottom
        label.Height = 32
        label.Padding = New Padding(10, 3, 10, 3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' NoWrap holds status text to one line, so text too long for it ends in an ellipsis
        ' instead of growing taller.
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Text = caption
    End Sub

    ''' <summary>
    ''' The group fills its parent area; bottomMargin only adds a gap where the parent layout
    ''' honours Margin, such as a table layout cell.
    ''' </summary>
    Private Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, caption As String, bottomMargin As Integer)
        group.Dock = DockStyle.Fill
        group.Margin = New Padding(0, 0, 0, bottomMargin)
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
        group.Text = caption
    End Sub

    ''' <summary>
    ''' Sets a fixed 130 by 41 size, so the text and the 20-pixel icon must fit that box.
    ''' </summary>
    Private Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, caption As String, hint As String, image As DevExpress.Utils.Svg.SvgImage)
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(130, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
    End Sub

    ''' <summary>
    ''' Unlike ConfigureCommand, sets no size: the button fills its cell, and its size comes from
    ''' the container.
    ''' </summary>
    Private Sub ConfigureSmallCommand(button As DevExpress.XtraEditors.SimpleButton, caption As String, hint As String, image As DevExpress.Utils.Svg.SvgImage)
        button.AccessibleName = caption
        button.Dock = DockStyle.Fill
        button.Margin = New Padding(3, 1, 3, 1)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New Size(18, 18)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        button.Text = caption
        button.ToolTip = hint
    End Sub

    ''' <summary>
    ''' Bold text that fills its cell, wrapping and then trimming with an ellipsis when the cell is
    ''' too small.
    ''' </summary>
    Private Sub ConfigureSummaryLabel(label As DevExpress.XtraEditors.LabelControl, caption As String)
        label.Appearance.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3)
        label.Text = caption
    End Sub

    ''' <summary>
    ''' Right alignment (Far) places the caption against the edge next to the editor it labels.
    ''' </summary>
    Private Sub ConfigureFieldLabel(label As DevExpress.XtraEditors.LabelControl, caption As String)
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(4)
        label.Text = caption
    End Sub

    ''' <summary>
    ''' Takes the BaseEdit base type, so any DevExpress editor gets the same fill, margin and
    ''' centred text.
    ''' </summary>
    Private Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit)
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(4)
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    ''' <summary>
    ''' Runs the shared editor setup first, then adds the date-specific settings.
    ''' </summary>
    Private Sub ConfigureDateEditor(editor As DevExpress.XtraEditors.DateEdit)
        ConfigureEditor(editor)
        ' Starts the editor empty, so it shows no date until one is assigned.
        editor.EditValue = Nothing
        ' Replaces any existing buttons with a single dropdown button, which becomes Buttons(0).
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ' The calendar's time editor gets the same single dropdown button.
        editor.Properties.CalendarTimeProperties.Buttons.Clear()
        editor.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        ' Display, edit and mask all use one pattern: a four-digit year, a two-digit month and a
        ' two-digit day, joined by hyphens. Typed and shown text therefore always look the same.
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
    End Sub

    ''' <summary>
    ''' Indexes Buttons(0) directly, so on an editor with an empty button collection this line would
    ''' fail instead of hiding anything.
    ''' </summary>
    Private Sub ConfigureReadOnlyDate(editor As DevExpress.XtraEditors.DateEdit)
        editor.Properties.ReadOnly = True
        editor.Properties.Buttons(0).Visible = False
        ' Leaving the editor out of the tab order lets keyboard focus skip a field that cannot be
        ' edited.
        editor.TabStop = False
    End Sub

    ''' <summary>
    ''' Check buttons with the same groupIndex act as one choice group: checking one unchecks the
    ''' others. With AllowAllUnchecked off, the checked button cannot be cleared by clicking it
    ''' again.
    ''' </summary>
    Private Sub ConfigureChoiceButton(button As DevExpress.XtraEditors.CheckButton, groupIndex As Integer, caption As String, toolTip As String, image As DevExpress.Utils.Svg.SvgImage, imageSize As Integer)
        button.AllowAllUnchecked = False
        button.Appearance.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        button.Appearance.Options.UseFont = True
        button.Appearance.Options.UseTextOptions = True
        button.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        button.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        button.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        button.Dock = DockStyle.Fill
        button.GroupIndex = groupIndex
        button.ImageOptions.SvgImage = image
        ' imageSize sets both sides of the icon, so a value of 16 gives a 16 by 16 image.
        button.ImageOptions.SvgImageSize = New Size(imageSize, imageSize)
        ' Places the icon to the right of the caption, centred vertically.
        button.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        button.Margin = New Padding(4, 2, 4, 2)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Default
        button.Text = caption
        button.ToolTip = toolTip
    End Sub

    ''' <summary>
    ''' Single-line, left-aligned text that fills its cell; unlike the other labels, it sets no
    ''' trimming.
    ''' </summary>
    Private Sub ConfigureNoteLabel(label As DevExpress.XtraEditors.LabelControl, caption As String)
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(4, 2, 4, 2)
        label.Text = caption
    End Sub

    ''' <summary>
    ''' Centres both the cell values and the header caption; each UseTextOptions flag is needed for
    ''' that part's alignment to apply.
    ''' </summary>
    Private Sub ConfigureGridColumn(column As DevExpress.XtraGrid.Columns.GridColumn)
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

End Class
