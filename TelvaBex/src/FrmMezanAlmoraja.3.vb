' Builds and styles the form's DevExpress controls in code: labels, pick-only combo lookups, date
' editors, icon-only command buttons, read-only grids, banded columns and a three-column ranking
' grid. Nearly every helper routes its appearance objects through DesignerEditorAlignment, which
' centers text and, when given a positive size, also sets a regular Segoe UI font. The lookup and
' command helpers read their SVG icons from the resource manager passed in. DesignerBandColumn is
' the only instance member because it adds each column to GridView1 as well as to the band.
' DesignerRank attaches a view to a grid, applies DesignerGrid, and then overrides part of what it
' set.
Partial Class FrmMezanAlmoraja
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function DesignerLabel(controlName As String, caption As String, fontSize As Single, Optional bold As Boolean = False) As DevExpress.XtraEditors.LabelControl

        Dim LabelControl As New DevExpress.XtraEditors.LabelControl With {
            .Name = controlName,
            .Text = caption,
            .Dock = DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        }

        ' The font is set here, and alignment is then called without a size so this font keeps its
        ' bold style; passing a size would replace it with a regular one.
        LabelControl.Appearance.Font = New Font("Segoe UI", fontSize, If(bold, FontStyle.Bold, FontStyle.Regular))
        LabelControl.Appearance.Options.UseFont = True
        DesignerEditorAlignment(LabelControl.Appearance)
        LabelControl.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

        Return LabelControl
    End Function

    ''' <summary>
    ''' The default of zero keeps the current font, while any positive size replaces it with regular
    ''' Segoe UI, dropping bold. For example, 0 skips the block and 10 sets a 10pt font.
    ''' </summary>
    Private Shared Sub DesignerEditorAlignment(appearance As DevExpress.Utils.AppearanceObject, Optional fontSize As Single = 0.0F)
        appearance.Options.UseTextOptions = True
        appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        If fontSize > 0.0F Then
            appearance.Font = New Font("Segoe UI", fontSize)
            appearance.Options.UseFont = True
        End If
    End Sub

    Private Shared Sub DesignerGroupFont(group As DevExpress.XtraEditors.GroupControl)
        group.Font = New Font("Segoe UI", 10.0F)
        group.AppearanceCaption.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub DesignerLookup(editor As DevExpress.XtraEditors.ComboBoxEdit, resources As System.ComponentModel.ComponentResourceManager, iconKey As String)
        editor.Font = New Font("Segoe UI", 10.0F)
        editor.Properties.AutoHeight = False
        ' HideTextEditor makes the combo pick-only, with no typing.
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        ' The default buttons are cleared so the editor ends with exactly two: the icon glyph
        ' first, then the dropdown arrow.
        editor.Properties.Buttons.Clear()
        Dim lookupButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        lookupButton.ImageOptions.SvgImage = DirectCast(resources.GetObject(iconKey), DevExpress.Utils.Svg.SvgImage)
        lookupButton.ImageOptions.SvgImageSize = New Size(16, 16)
        ' The tooltip is copied as it stands at call time, so the editor's ToolTip must be set
        ' before this helper runs.
        lookupButton.ToolTip = editor.ToolTip
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {lookupButton, New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        DesignerEditorAlignment(editor.Properties.Appearance, 10.0F)
    End Sub

    Private Shared Sub DesignerDate(editor As DevExpress.XtraEditors.DateEdit)
        editor.Font = New Font("Segoe UI", 10.0F)
        editor.Properties.AutoHeight = False
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ' The calendar's time buttons are cleared and replaced as well, so both places show a
        ' single Combo button.
        editor.Properties.CalendarTimeProperties.Buttons.Clear()
        editor.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ' Display and edit share one format, so the text does not change when the editor gains
        ' focus.
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        DesignerEditorAlignment(editor.Properties.Appearance, 10.0F)
    End Sub

    Private Shared Function DesignerCommand(controlName As String, tooltip As String, resources As System.ComponentModel.ComponentResourceManager) As DevExpress.XtraEditors.SimpleButton
        Dim commandButton As New DevExpress.XtraEditors.SimpleButton()
        commandButton.Name = controlName
        ' The caption is empty because the button shows only its icon, so the tooltip also serves
        ' as the accessible name.
        commandButton.Text = ""
        commandButton.ToolTip = tooltip
        commandButton.AccessibleName = tooltip
        commandButton.Size = New Size(51, 41)
        commandButton.Margin = New Padding(0)
        commandButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        commandButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        commandButton.ImageOptions.SvgImageSize = New Size(24, 24)
        ' The resource key comes from the control name; for example, "btnSave" reads
        ' "btnSave.ImageOptions.SvgImage".
        commandButton.ImageOptions.SvgImage = DirectCast(resources.GetObject(controlName & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Return commandButton
    End Function

    ''' <summary>
    ''' The stretch flag controls ColumnAutoWidth and the footer flag controls ShowFooter; every
    ''' view styled here is read-only and has an auto filter row.
    ''' </summary>
    Private Shared Sub DesignerGrid(view As DevExpress.XtraGrid.Views.Grid.GridView, stretch As Boolean, footer As Boolean)
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowAutoFilterRow = True
        view.OptionsView.ShowFooter = footer
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ColumnAutoWidth = stretch
        view.OptionsView.RowAutoHeight = True
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        view.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        view.ColumnPanelRowHeight = 30
        ' Header, row, footer, group row and group footer are each centered and set to 10pt.
        Dim appearances() As DevExpress.Utils.AppearanceObject = {view.Appearance.HeaderPanel, view.Appearance.Row, view.Appearance.FooterPanel, view.Appearance.GroupRow, view.Appearance.GroupFooter}
        For Each appearance As DevExpress.Utils.AppearanceObject In appearances
            DesignerEditorAlignment(appearance, 10.0F)
        Next
        ' Wrapping is turned off after alignment; DesignerRank later gives one column a wrapping
        ' memo editor.
        view.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        view.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
    End Sub

    ''' <summary>
    ''' The column name is "col" plus the field, and only TreeName gets a 180 minimum width. For
    ''' example, "Amount" gives "colAmount" with a minimum of 90.
    ''' </summary>
    Private Function DesignerBandColumn(band As DevExpress.XtraGrid.Views.BandedGrid.GridBand, field As String, caption As String, width As Integer) As DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn
        Dim column As New DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn With {
            .Name = "col" & field,
            .FieldName = field,
            .Caption = caption,
            .Width = width,
            .MinWidth = If(field = "TreeName", 180, 90),
            .Visible = True
        }
        DesignerEditorAlignment(column.AppearanceCell, 10.0F)
        DesignerEditorAlignment(column.AppearanceHeader, 10.0F)
        ' The column joins GridView1's column collection before the band, so the band receives a
        ' column already owned by the view.
        GridView1.Columns.Add(column)
        SilaGridAlignment.CenterColumn(column)
        band.Columns.Add(column)
        ' The band header is realigned on each call, so every column added to a band applies the
        ' same settings again.
        DesignerEditorAlignment(band.AppearanceHeader, 10.0F)
        Return column
    End Function

    Private Shared Sub DesignerRank(grid As DevExpress.XtraGrid.GridControl, view As DevExpress.XtraGrid.Views.Grid.GridView)
        grid.MainView = view
        grid.Font = New Font("Segoe UI", 10.0F)
        grid.ViewCollection.Add(view)
        DesignerGrid(view, True, False)
        ' This reverses the filter row that DesignerGrid enables, so it must come after that call.
        view.OptionsView.ShowAutoFilterRow = False
        ' These three arrays are parallel and the loop bound is fixed at 2, so adding a column
        ' means extending all three arrays and the bound.
        Dim fieldNames() As String = {"TreeNum", "TreeName", "Amount"}
        Dim captions() As String = {"الرقم", "الحساب", "المبلغ"}
        Dim widths() As Integer = {90, 170, 125}
        For index As Integer = 0 To 2
            Dim column As New DevExpress.XtraGrid.Columns.GridColumn With {
                .Name = view.Name & fieldNames(index),
                .FieldName = fieldNames(index),
                .Caption = captions(index),
                .Width = widths(index),
                .MinWidth = 90,
                .Visible = True,
                .VisibleIndex = index
            }
            DesignerEditorAlignment(column.AppearanceCell, 10.0F)
            DesignerEditorAlignment(column.AppearanceHeader, 10.0F)
            ' Only Amount, at index 2, is formatted as a number with three decimals; for example,
            ' 1234.5 displays as 1,234.500 under a comma-grouping culture.
            If index = 2 Then
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = "n3"
            End If
            view.Columns.Add(column)
            SilaGridAlignment.CenterColumn(column)
        Next
        ' The memo editor is read-only and wraps, and DesignerGrid's RowAutoHeight lets rows grow
        ' to fit long account names.
        Dim memoEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit With {
            .ReadOnly = True,
            .WordWrap = True
        }
        DesignerEditorAlignment(memoEdit.Appearance, 10.0F)
        grid.RepositoryItems.Add(memoEdit)
        ' The string indexer finds the column by its field name, which the loop above has already
        ' added.
        view.Columns("TreeName").ColumnEdit = memoEdit
    End Sub

End Class
