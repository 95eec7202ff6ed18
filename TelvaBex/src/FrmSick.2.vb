' Shared helpers that give the form's controls a common look and behaviour: bold-captioned groups,
' fill-docked labels and editors, a masked phone box, name-part boxes, read-only grid columns,
' SVG-icon buttons and menu items, and a bottom button rail. Each helper only sets properties on a
' control the caller has already created, using the name, caption, tab index or resource key
' passed in. Name parts and check boxes get the Tag "CLEAR" while hidden editors get an empty Tag,
' so the Tag tells them apart.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns

Partial Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm


#Region "Form Visual Builder"

    ''' <summary>
    ''' Reads the resource as a string, turns it into UTF-8 bytes and parses those as SVG, so each
    ''' icon resource must hold the SVG markup as text rather than binary data.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Fill docking plus far horizontal alignment puts the label text against the far edge of its
    ''' table cell, with the text vertically centred on the row.
    ''' </summary>
    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3)
        label.AutoSizeMode = LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Every BaseEdit gets the name, docking, margin, tab order and Enter-to-next settings, but
    ''' only TextEdit-based editors get the centring below.
    ''' </summary>
    Private Shared Sub ConfigureEditor(editor As BaseEdit, name As String, tabIndex As Integer)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        editor.TabIndex = tabIndex
        editor.EnterMoveNextControl = True

        Dim text = TryCast(editor, TextEdit)
        If text IsNot Nothing Then
            ' Turning AutoHeight off lets Dock.Fill size the editor to the full height of its cell
            ' instead of the font height.
            text.Properties.AutoHeight = False
            text.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
            text.Properties.Appearance.TextOptions.VAlignment = VertAlignment.Center
            text.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    ''' <summary>
    ''' Sets only input and display behaviour; the name, docking and tab index are not set here.
    ''' </summary>
    Private Shared Sub ConfigureMobile(editor As TextEdit)
        editor.EditValue = "x"
        editor.RightToLeft = System.Windows.Forms.RightToLeft.[No]
        editor.ShowToolTips = True
        editor.Properties.BeepOnError = True
        editor.Properties.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.SimpleMaskManager))
        ' Each 0 must be a digit, so a complete value holds ten digits inside the fixed brackets,
        ' space and dash.
        editor.Properties.MaskSettings.Set("mask", "(000) 000-0000")
        editor.Properties.MaskSettings.Set("ignoreMaskBlank", True)
        ' Unfilled digit positions show as x, and ignoreMaskBlank lets a blank value be accepted
        ' instead of being held as incomplete input.
        editor.Properties.MaskSettings.Set("placeholder", "x"c)
        editor.Properties.MaskSettings.Set("culture", Nothing)
        editor.Properties.UseMaskAsDisplayFormat = True
    End Sub

    ''' <summary>
    ''' Repeats ConfigureEditor's layout settings directly on the TextEdit and adds a 50-character
    ''' limit plus a prompt that shows while the part is empty.
    ''' </summary>
    Private Shared Sub ConfigureNamePart(editor As TextEdit, name As String, prompt As String, tabIndex As Integer)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        editor.TabIndex = tabIndex
        editor.EnterMoveNextControl = True
        editor.Properties.AutoHeight = False
        editor.Properties.MaxLength = 50
        ' The parts are cleared on «جديد», which empties the name they make up too.
        editor.Tag = "CLEAR"
        editor.Properties.NullValuePrompt = prompt
        editor.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        editor.Properties.Appearance.TextOptions.VAlignment = VertAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.ToolTip = prompt & " (المسافة تنتقل للجزء التالي)"
    End Sub

    Private Shared Sub ConfigureCheck(check As CheckEdit, name As String, caption As String, tabIndex As Integer)
        check.Name = name
        check.Dock = DockStyle.Fill
        check.Margin = New Padding(3, 6, 3, 4)
        check.TabIndex = tabIndex
        check.EnterMoveNextControl = True
        check.Properties.Caption = caption
        check.Tag = "CLEAR"
    End Sub

    ''' <summary>
    ''' Makes a visible, read-only column at the given position. Cells cannot be edited, and the
    ''' header and cells share centred text.
    ''' </summary>
    Private Shared Sub ConfigureColumn(column As GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' The minimum width never goes above the starting width. Width 120 gives a minimum of 60,
        ' while width 40 keeps a minimum of 40.
        column.MinWidth = Math.Min(width, 60)
        column.OptionsColumn.AllowEdit = False
        column.OptionsColumn.ReadOnly = True
        For Each appearance As AppearanceObject In New AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
        Next
    End Sub

    ''' <summary>
    ''' Read-only and out of the Tab order, with an empty Tag, so it is not marked "CLEAR" like the
    ''' visible name parts and check boxes.
    ''' </summary>
    Private Shared Sub ConfigureHiddenEdit(editor As TextEdit, name As String)
        editor.Name = name
        editor.Properties.ReadOnly = True
        editor.TabStop = False
        editor.Tag = ""
    End Sub

    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' A height of 41 matches the rail's inner height, since 49 minus 4 padding at the top and
        ' 4 at the bottom leaves 41.
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5F)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleLeft
        ' Keeps command buttons out of the Tab order, so keyboard focus stays on the editors.
        button.TabStop = False
    End Sub

    Private Shared Sub ConfigureMoreItem(item As BarButtonItem, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, id As Integer)
        item.Name = name
        item.Caption = caption
        item.Id = id
        item.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        item.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    ''' <summary>
    ''' Builds a one-row table with auto-sized columns for the leading and trailing controls and one
    ''' empty 100% column between them, which pushes the trailing controls to the far edge.
    ''' </summary>
    Private Shared Sub ConfigureRailTable(rail As TableLayoutPanel, name As String, leading() As Control, trailing() As Control)
        rail.Name = name
        rail.Dock = DockStyle.Bottom
        rail.Height = 49
        rail.Padding = New Padding(4)
        rail.ColumnCount = leading.Length + 1 + trailing.Length
        rail.RowCount = 1

        For index = 0 To leading.Length - 1
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next
        rail.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        For index = 0 To trailing.Length - 1
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next

        rail.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        For index = 0 To leading.Length - 1
            rail.Controls.Add(leading(index), index, 0)
        Next
        For index = 0 To trailing.Length - 1
            ' Trailing controls skip the spacer column. With 3 leading and 2 trailing there are 6
            ' columns: leading go in 0 to 2, column 3 stays empty, and trailing go in 4 and 5.
            rail.Controls.Add(trailing(index), leading.Length + 1 + index, 0)
        Next
    End Sub

#End Region

End Class
