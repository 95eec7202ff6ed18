' Shared helpers that give the form's designer-created controls a uniform look and behaviour: tab
' pages, group boxes, labels, editors, pickers, time and date editors, hidden fields, grid
' columns, command buttons and a bottom button rail. Each helper takes an existing control and
' changes it in place. The picker, time and date helpers call ConfigureEditor first and then
' replace its buttons and formats. Tab and button icons come from SVG markup stored as resource
' strings and decoded by LoadSvg.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTab
Imports DevExpress.XtraWizard
Imports System.IO
Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reads the resource as a string, encodes it as UTF-8 bytes and parses the bytes as SVG. A
    ''' missing key makes GetString return Nothing, and GetBytes then throws.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureTab(page As XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(2)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGroup(group As GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        ' A new Font is built on every call, and UseFont must be set or the caption keeps its
        ' default font.
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3)
        ' With AutoSizeMode None the label keeps the size of its docked cell, so the alignment
        ' options below place the text inside that cell.
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(editor As BaseEdit, name As String)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        ' Only editors that derive from TextEdit get Enter navigation and centred text. Other
        ' BaseEdit types get just the name, dock and margin. AutoHeight is turned off so Dock Fill
        ' can set the height.
        Dim textEdit = TryCast(editor, TextEdit)
        If textEdit IsNot Nothing Then
            textEdit.EnterMoveNextControl = True
            textEdit.Properties.AutoHeight = False
            textEdit.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
            textEdit.Properties.Appearance.TextOptions.VAlignment = VertAlignment.Center
            textEdit.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    Private Shared Sub ConfigurePicker(editor As ComboBoxEdit, name As String, prompt As String)
        ConfigureEditor(editor, name)
        ' The designer's buttons are replaced by a dropdown and a clear button. DisableTextEditor
        ' stops free typing, and the prompt shows while the value is empty.
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New EditorButton() {New EditorButton(ButtonPredefines.Combo), New EditorButton(ButtonPredefines.Close)})
        editor.Properties.TextEditStyle = TextEditStyles.DisableTextEditor
        editor.Properties.NullValuePrompt = prompt
    End Sub

    Private Shared Sub ConfigureTime(editor As TimeEdit, name As String)
        ConfigureEditor(editor, name)
        ' The value has a zero time part, so the editor starts out showing 00:00:00.
        editor.EditValue = New DateTime(2020, 3, 7)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        editor.Properties.DisplayFormat.FormatString = "HH:mm:ss"
        editor.Properties.DisplayFormat.FormatType = FormatType.Custom
        editor.Properties.EditFormat.FormatString = "HH:mm:ss"
        editor.Properties.EditFormat.FormatType = FormatType.Custom
        ' The mask uses the same pattern as both formats, so typed, edited and displayed text all
        ' match.
        editor.Properties.MaskSettings.Set("mask", "HH:mm:ss")
    End Sub

    Private Shared Sub ConfigureDate(editor As DateEdit, name As String)
        ConfigureEditor(editor, name)
        editor.Tag = "CLEAR"
        ' Unlike the time editor, the date editor starts empty.
        editor.EditValue = Nothing
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        editor.Properties.CalendarTimeProperties.Buttons.AddRange(New EditorButton() {New EditorButton(ButtonPredefines.Combo)})
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        ' The mask is also used as the display format. The explicit formats repeat the same
        ' pattern.
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    ''' <summary>
    ''' Only sets the name, read-only state, tab stop and an empty Tag. No dock, margin or alignment
    ''' is applied.
    ''' </summary>
    Private Shared Sub ConfigureHiddenEdit(editor As TextEdit, name As String)
        editor.Name = name
        editor.Properties.ReadOnly = True
        editor.TabStop = False
        editor.Tag = ""
    End Sub

    Private Shared Sub ConfigureHiddenLabel(label As Control, name As String)
        label.Name = name
        ' The control's text is set to its own name.
        label.Text = name
        label.Tag = ""

        ' AutoSize is only set for a plain WinForms Label. Other control types are left as they
        ' are.
        Dim winLabel = TryCast(label, Label)
        If winLabel IsNot Nothing Then
            winLabel.AutoSize = True
        End If
    End Sub

    Private Shared Sub ConfigureColumn(column As GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer, editable As Boolean)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' The minimum width is capped at 45. For example, a width of 30 gives a minimum of 30, and
        ' a width of 120 gives 45.
        column.MinWidth = Math.Min(width, 45)
        ' One flag drives three options, so a read-only column also cannot take focus.
        column.OptionsColumn.AllowEdit = editable
        column.OptionsColumn.AllowFocus = editable
        column.OptionsColumn.ReadOnly = Not editable
        column.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False
        column.OptionsColumn.AllowMove = False
        column.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False

        ' The header and the cells get the same centred alignment.
        For Each appearance As DevExpress.Utils.AppearanceObject In New AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
        Next
    End Sub

    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' The height of 41 fits the rail exactly: a rail height of 49 minus 4 pixels of padding
        ' top and bottom.
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        ' The icon is drawn to the right of the caption.
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.TabStop = False
    End Sub

    Private Shared Sub ConfigureRailTable(rail As TableLayoutPanel, name As String, leading() As Control, trailing() As Control)
        rail.Name = name
        rail.Dock = DockStyle.Bottom
        rail.Height = 49
        rail.Padding = New Padding(4)
        ' Adds one spacer column between the groups. For example, 2 leading and 3 trailing
        ' controls give 6 columns: 0 and 1 auto-sized, 2 the 100% spacer, and 3 to 5 auto-sized.
        ' With two empty arrays only the spacer column remains.
        rail.ColumnCount = leading.Length + 1 + trailing.Length
        rail.RowCount = 1

        For index = 0 To leading.Length - 1
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next

        ' The percent spacer takes up the free width, which pushes the trailing controls to the
        ' far edge.
        rail.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))

        For index = 0 To trailing.Length - 1
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next

        rail.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        For index = 0 To leading.Length - 1
            rail.Controls.Add(leading(index), index, 0)
        Next

        For index = 0 To trailing.Length - 1
            ' Trailing controls start at leading.Length + 1 so they skip over the spacer column.
            rail.Controls.Add(trailing(index), leading.Length + 1 + index, 0)
        Next
    End Sub

End Class
