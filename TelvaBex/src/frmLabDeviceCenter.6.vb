' Shared helpers that apply layout and appearance settings to the form's DevExpress controls:
' lookups, labels, text and date editors, memos, groups, button rails, command buttons, tab icons,
' grids and grid columns. The label variants all call ConfigureLabel first and then override some
' of its settings, so the base must run before the overrides. Grid setup goes in order:
' ConfigureGrid wires a view to its grid, AddColumn fills the view, and MirrorColumns reverses the
' visible order only of columns already added. Button and tab icons are SVG markup stored as
' resource strings, encoded to UTF-8 bytes and parsed into images.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab

Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Typing is disabled, so a value can only be picked from the popup, and NullText shows the
    ''' hint while EditValue is empty. The button list is cleared before one Down button is added,
    ''' so calling this twice on the same editor still leaves a single button.
    ''' </summary>
    Private Shared Sub ConfigureLookup(ByVal editor As DevExpress.XtraEditors.LookUpEdit, ByVal name As String, ByVal hint As String, ByVal display As String, ByVal value As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(4, 6, 4, 6)
        editor.Properties.AutoHeight = False
        editor.Properties.NullText = hint
        editor.Properties.DisplayMember = display
        editor.Properties.ValueMember = value
        editor.Properties.ShowHeader = False
        editor.Properties.PopupWidth = 360
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
    End Sub

    ''' <summary>
    ''' Base label style. AutoSizeMode None lets the docked cell, not the text, set the size. The
    ''' alignment settings only take effect because UseTextOptions is set to True at the end.
    ''' </summary>
    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4)
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Runs the base style first and then overrides it. Text sits bottom-left with no bottom
    ''' margin, so the caption rests right above the field below it. Calling ConfigureLabel
    ''' afterwards would undo these overrides.
    ''' </summary>
    Private Shared Sub ConfigureCaption(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        ConfigureLabel(label, name, text)
        label.Margin = New System.Windows.Forms.Padding(4, 2, 4, 0)
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
    End Sub

    ''' <summary>
    ''' Keeps the hint on a single left-aligned line and trims it with an ellipsis when it is wider
    ''' than its cell.
    ''' </summary>
    Private Shared Sub ConfigureHint(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        ConfigureLabel(label, name, text)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
    End Sub

    ''' <summary>
    ''' The 8-pixel side padding keeps centred text off the chip's edges. Wrapping is on, so the
    ''' ellipsis only shows once the wrapped lines no longer fit the height.
    ''' </summary>
    Private Shared Sub ConfigureChip(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        ConfigureLabel(label, name, text)
        label.Margin = New System.Windows.Forms.Padding(4, 6, 4, 6)
        label.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    End Sub

    ''' <summary>
    ''' Takes any BaseEdit and uses TryCast to apply only what fits its type. A DateEdit is both a
    ''' TextEdit and a PopupBaseEdit, so both branches run for it. Turning AutoHeight off lets the
    ''' dock set the height.
    ''' </summary>
    Private Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(4)
        Dim textEditor As DevExpress.XtraEditors.TextEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEditor IsNot Nothing Then
            textEditor.Properties.AutoHeight = False
        End If
        Dim buttonEditor As DevExpress.XtraEditors.PopupBaseEdit = TryCast(editor, DevExpress.XtraEditors.PopupBaseEdit)
        If buttonEditor IsNot Nothing Then
            buttonEditor.Properties.Buttons.Clear()
            buttonEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
        End If
    End Sub

    ''' <summary>
    ''' Calls ConfigureEditor first, then replaces its margin. EditValue is cleared so the field
    ''' starts empty and shows the prompt. The mask, display and edit formats share one pattern, so
    ''' the text keeps its look between editing and display.
    ''' </summary>
    Private Shared Sub ConfigureDate(ByVal editor As DevExpress.XtraEditors.DateEdit, ByVal name As String, ByVal prompt As String)
        ConfigureEditor(editor, name)
        editor.EditValue = Nothing
        editor.Margin = New System.Windows.Forms.Padding(4, 6, 4, 6)
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.NullValuePrompt = prompt
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        ' In buffered mode EditValueChanged fires only after input pauses for the 500 ms delay
        ' below, not on every keystroke.
        editor.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        editor.Properties.EditValueChangedDelay = 500
    End Sub

    ''' <summary>
    ''' Read-only text that wraps and scrolls only vertically.
    ''' </summary>
    Private Shared Sub ConfigureReadOnlyMemo(ByVal memo As DevExpress.XtraEditors.MemoEdit, ByVal name As String)
        memo.Name = name
        memo.Dock = System.Windows.Forms.DockStyle.Fill
        memo.Properties.ReadOnly = True
        memo.Properties.WordWrap = True
        memo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        memo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        memo.Properties.Appearance.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Bold caption font. There is no outer margin, and a 2-pixel inner padding.
    ''' </summary>
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Margin = New System.Windows.Forms.Padding(0)
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Right-to-left flow puts the first control added at the right edge. WrapContents False keeps
    ''' a single row. The height of 49 holds a 41-pixel command button plus 4 pixels of padding
    ''' above and below.
    ''' </summary>
    Private Shared Sub ConfigureRail(ByVal rail As System.Windows.Forms.FlowLayoutPanel, ByVal name As String, ByVal dock As System.Windows.Forms.DockStyle)
        rail.Name = name
        rail.Dock = dock
        rail.Height = 49
        rail.Padding = New System.Windows.Forms.Padding(4)
        rail.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        rail.RightToLeft = System.Windows.Forms.RightToLeft.No
        rail.WrapContents = False
    End Sub

    ''' <summary>
    ''' The caption must not be Nothing because its Length is read. An empty caption gives an
    ''' icon-only button: the hint becomes its accessible name and the icon sits middle-left. With a
    ''' caption, the icon sits middle-right.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = If(caption.Length > 0, caption, hint)
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        ' The iconKey must name a string resource holding SVG markup, since the string is encoded
        ' to UTF-8 bytes and parsed as SVG.
        button.ImageOptions.SvgImage = SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = If(caption.Length > 0, DevExpress.XtraEditors.ImageLocation.MiddleRight, DevExpress.XtraEditors.ImageLocation.MiddleLeft)
    End Sub

    ''' <summary>
    ''' Uses the same resource-string SVG decoding as ConfigureCommand, drawn at 18 pixels for tab
    ''' headers.
    ''' </summary>
    Private Shared Sub ConfigurePageIcon(ByVal page As XtraTabPage, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        page.ImageOptions.SvgImage = SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    ''' <summary>
    ''' Must run before AddColumn, because it links grid and view both ways and registers the view
    ''' as the main view. With AutoPopulateColumns off, only columns added through AddColumn appear
    ''' when data is bound. A name such as "DevicesGrid" gives the view the name "DevicesGridView".
    ''' </summary>
    Private Shared Sub ConfigureGrid(ByVal grid As GridControl, ByVal view As GridView, ByVal name As String)
        grid.Name = name
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.RightToLeft = System.Windows.Forms.RightToLeft.No
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.GridControl = grid
        view.Name = name & "View"
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.AutoPopulateColumns = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        ' With auto width off, columns keep their set widths and the horizontal scrollbar appears
        ' when they overflow.
        view.OptionsView.ColumnAutoWidth = False
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
        view.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus

        ' Centres text in the header, row, footer and group appearances of the view in one pass.
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row, view.Appearance.FooterPanel, view.Appearance.GroupRow, view.Appearance.GroupFooter}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    ''' <summary>
    ''' Reverses the visible order of the columns present at call time. With 4 columns, index 0 gets
    ''' visible index 3 and index 3 gets 0. Columns added after this call are not mirrored.
    ''' </summary>
    Private Shared Sub MirrorColumns(ByVal view As GridView)
        Dim count As Integer = view.Columns.Count
        For index As Integer = 0 To count - 1
            view.Columns(index).VisibleIndex = count - 1 - index
        Next
    End Sub

    ''' <summary>
    ''' Column names are "Col" plus the field name, so two columns on the same field get the same
    ''' name.
    ''' </summary>
    Private Shared Sub AddColumn(ByVal view As GridView, ByVal column As GridColumn, ByVal fieldName As String, ByVal caption As String, ByVal width As Integer)
        column.Name = "Col" & fieldName
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.Width = width
        ' The minimum width never exceeds the width: width 120 gives a minimum of 50, and width 30
        ' gives 30.
        column.MinWidth = System.Math.Min(width, 50)
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Next
        ' The column is added only after it is fully configured, so the SilaGridAlignment call
        ' below runs on a column that already belongs to the view.
        view.Columns.Add(column)
        SilaGridAlignment.CenterColumn(column)
    End Sub
End Class
