' Shared helpers that give the form's controls one consistent layout and look: tab pages, group
' boxes, four-column editor grids, labels, command and header buttons, voice-recording indicators,
' and read-only grids with their columns. Each helper takes a control the caller has already
' created, along with its name and text, and sets its properties in place. The caller still adds
' the control to its container. Icons come from resource strings through LoadSvg. The helpers keep
' no state, and the only values they return are an SvgImage and the attachments toggle button.
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Class FrmZaldaTorClient
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reads the resource as a string, encodes it as UTF-8 bytes and parses those bytes as SVG, so
    ''' each icon key must hold SVG markup text rather than binary data. A key that is missing from
    ''' the resources makes GetBytes throw.
    ''' </summary>
    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigurePage(page As XtraTabPage, name As String, caption As String, iconKey As String, resources As ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(4)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGroup(group As GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Dock = DockStyle.Fill
        group.Margin = New Padding(2)
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Columns alternate caption and editor: two fixed 110-pixel caption columns, with each editor
    ''' column taking half of the remaining width, so every row holds two caption–editor pairs.
    ''' Styles are appended, not replaced, so the panel should be new. For example, rows = 3 adds
    ''' three 34-pixel rows, 102 pixels plus 2 of bottom padding.
    ''' </summary>
    Private Shared Sub ConfigureEditorGrid(grid As TableLayoutPanel, name As String, rows As Integer)
        grid.Name = name
        grid.Dock = DockStyle.Fill
        grid.Padding = New Padding(6, 0, 6, 2)
        grid.ColumnCount = 4
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110.0!))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110.0!))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        grid.RowCount = rows
        For index As Integer = 1 To rows
            grid.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        Next
    End Sub

    ''' <summary>
    ''' Far alignment pushes the bold caption against the edge nearest the editor column that
    ''' follows it in the grid. AutoSizeMode None lets Dock Fill size the label to its cell.
    ''' </summary>
    Private Shared Sub ConfigureCaption(label As LabelControl, name As String, caption As String)
        label.Name = name
        label.Text = caption
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 0, 3, 0)
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Appearance.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' With EnterMoveNextControl, Enter moves focus by TabIndex, so the tabIndex values passed in
    ''' set the data-entry order. AutoHeight is off so Dock Fill can stretch the editor to the
    ''' 34-pixel row minus its 8 pixels of vertical margin, giving 26.
    ''' </summary>
    Private Shared Sub ConfigureEditor(editor As BaseEdit, name As String, tabIndex As Integer)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        editor.EnterMoveNextControl = True
        editor.Properties.AutoHeight = False
        editor.TabIndex = tabIndex
    End Sub

    ''' <summary>
    ''' The label does not auto-size, so text wider than its cell is cut with an ellipsis. Bold is
    ''' applied only when requested; otherwise the skin's default font is kept.
    ''' </summary>
    Private Shared Sub ConfigureInfoLabel(label As LabelControl, name As String, text As String, bold As Boolean)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 0, 3, 0)
        label.AutoSizeMode = LabelAutoSizeMode.None
        If bold Then
            label.Appearance.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
            label.Appearance.Options.UseFont = True
        End If
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Near
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.Trimming = Trimming.EllipsisCharacter
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' RightToLeft flow places the first control added at the right edge and each later one to its
    ''' left. Setting RightToLeft.No keeps the buttons' own text direction unchanged, and turning
    ''' wrapping off holds every command on one line.
    ''' </summary>
    Private Shared Sub ConfigureRail(rail As FlowLayoutPanel, name As String)
        rail.Name = name
        rail.Dock = DockStyle.Fill
        rail.Margin = New Padding(0)
        rail.Padding = New Padding(2, 3, 2, 0)
        rail.FlowDirection = FlowDirection.RightToLeft
        rail.RightToLeft = RightToLeft.No
        rail.WrapContents = False
    End Sub

    ''' <summary>
    ''' Height is fixed at 41 while the caller chooses the width. The icon sits to the right of the
    ''' caption.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
    End Sub

    ''' <summary>
    ''' Anchor None centres the 100×40 button within its layout cell. The button starts disabled, so
    ''' the caller must enable it once the action becomes valid.
    ''' </summary>
    Private Shared Sub ConfigureHeaderAction(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As ComponentResourceManager, tabIndex As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(100, 40)
        button.Margin = New Padding(2)
        button.Anchor = AnchorStyles.None
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
        button.Enabled = False
        button.TabIndex = tabIndex
    End Sub

    ''' <summary>
    ''' The button is added to the group's header and also returned, so the caller can keep it to
    ''' update the count in its caption, which starts at zero, and to react when it is toggled.
    ''' </summary>
    Private Shared Function CreateAttachmentsToggle(group As GroupControl, resources As ComponentResourceManager) As GroupBoxButton
        Dim imageOptions As New ButtonImageOptions()
        imageOptions.SvgImage = LoadSvg(resources, "AttachSvg")
        imageOptions.SvgImageSize = New Size(16, 16)

        Dim button As New GroupBoxButton("المرفقات (0)", True, imageOptions, True, "عرض كل المرفقات في مساحة الصفحة، واضغط مرة أخرى للعودة")
        group.CustomHeaderButtons.Add(button)
        Return button
    End Function

    ''' <summary>
    ''' The label starts hidden with a zero timer in the skin's critical colour. The caller has to
    ''' show it and rewrite its text while recording.
    ''' </summary>
    Private Shared Sub ConfigureVoiceState(label As LabelControl, name As String)
        label.Name = name
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(1)
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Appearance.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.ForeColor = DXSkinColors.ForeColors.Critical
        label.Appearance.Options.UseForeColor = True
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
        label.Text = "● جاري التسجيل 00:00"
        label.Visible = False
    End Sub

    ''' <summary>
    ''' A small 32×32 button whose face is the passed glyph text rather than an image. It starts
    ''' hidden like the voice state label.
    ''' </summary>
    Private Shared Sub ConfigureVoiceRetry(button As SimpleButton, name As String, glyph As String, hint As String)
        button.Name = name
        button.Anchor = AnchorStyles.None
        button.Size = New Size(32, 32)
        button.Margin = New Padding(1)
        button.PaintStyle = PaintStyles.Light
        button.Text = glyph
        button.ToolTip = hint
        button.Visible = False
    End Sub

    ''' <summary>
    ''' Turning off auto-populated columns means only columns set up through ConfigureColumn appear.
    ''' The loop applies the same centred alignment to both the header panel and the row
    ''' appearances, so headers line up with cell text.
    ''' </summary>
    Private Shared Sub ConfigureReadOnlyView(view As GridView)
        view.OptionsBehavior.AutoPopulateColumns = False
        view.OptionsBehavior.Editable = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsCustomization.AllowGroup = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        view.RowHeight = 26
        For Each appearance As AppearanceObject In New AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
        Next
    End Sub

    ''' <summary>
    ''' The find panel stays open with no close, find or clear buttons, and the prompt shows while
    ''' the search box is empty.
    ''' </summary>
    Private Shared Sub ConfigureFind(view As GridView, prompt As String)
        view.OptionsFind.AlwaysVisible = True
        view.OptionsFind.ShowCloseButton = False
        view.OptionsFind.ShowFindButton = False
        view.OptionsFind.ShowClearButton = False
        view.OptionsFind.FindNullPrompt = prompt
    End Sub

    ''' <summary>
    ''' A negative visibleIndex hides the column and also removes it from the customization form,
    ''' but its field stays bound for code to read. MinWidth is capped at 70: a width of 50 gives a
    ''' minimum of 50, while 120 gives 70.
    ''' </summary>
    Private Shared Sub ConfigureColumn(column As GridColumn, name As String, field As String, caption As String, visibleIndex As Integer, width As Integer)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Width = width
        column.MinWidth = Math.Min(width, 70)
        column.Visible = visibleIndex >= 0
        If visibleIndex >= 0 Then
            column.VisibleIndex = visibleIndex
        End If
        column.OptionsColumn.ShowInCustomizationForm = visibleIndex >= 0
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceCell.TextOptions.Trimming = Trimming.EllipsisCharacter
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
    End Sub

End Class
