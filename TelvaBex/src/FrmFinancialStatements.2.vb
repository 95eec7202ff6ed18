' Provides shared setup helpers for the financial statements form: loading SVG icons from string
' resources, styling read-only grid views, configuring text and money columns, and styling action
' buttons. Each helper only sets properties on the control passed in, so calls can come in any
' order. ConfigureMoneyColumn runs ConfigureTextColumn first and then overrides the format and
' minimum width, so a column should go through one of the two, not both.
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab

Partial Class FrmFinancialStatements
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As ComponentModel.ComponentResourceManager, key As String) As SvgImage
        ' The resource string is read as SVG markup, turned into UTF-8 bytes and parsed. If the
        ' key is missing, GetString returns Nothing and GetBytes throws ArgumentNullException.
        Return SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Makes the grid read-only with whole-row focus and centers text in every area, so statement
    ''' rows display like a report.
    ''' </summary>
    Private Sub ConfigureStatementView(view As GridView)
        view.OptionsBehavior.Editable = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DrawFocusRectStyle.RowFocus
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsView.ShowAutoFilterRow = True
        view.OptionsView.ShowGroupPanel = False
        view.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.FooterPanel.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.FooterPanel.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.GroupRow.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.GroupRow.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.GroupFooter.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.GroupFooter.TextOptions.VAlignment = VertAlignment.Center
        view.RowHeight = 25
    End Sub

    Private Sub ConfigureTextColumn(column As GridColumn, caption As String, fieldName As String, width As Integer)
        column.Caption = caption
        column.FieldName = fieldName
        column.Visible = True
        column.Width = width
        ' Caps the minimum width at 90: width 60 gives a minimum of 60, and width 150 gives 90.
        column.MinWidth = Math.Min(width, 90)
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
    End Sub

    Private Sub ConfigureMoneyColumn(column As GridColumn, caption As String, fieldName As String, width As Integer)
        ConfigureTextColumn(column, caption, fieldName, width)
        column.DisplayFormat.FormatType = FormatType.Custom
        ' Positive 1234.5 shows as "1,234.500" and negative shows as "(1,234.500)" with no minus
        ' sign. Zero uses the first section and shows "0.000".
        column.DisplayFormat.FormatString = "#,##0.000;(#,##0.000)"
        column.MinWidth = Math.Max(column.MinWidth, 90)
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
    End Sub

    Private Sub ConfigureActionButton(button As SimpleButton, dockStyle As DockStyle, caption As String, toolTip As String, image As DevExpress.Utils.Svg.SvgImage)
        button.Dock = dockStyle
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.TopRight
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New Size(110, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        ' Buttons are skipped by the Tab key and are reached only by mouse or shortcut.
        button.TabStop = False
        button.Text = caption
        button.ToolTip = toolTip
        ' Screen readers announce the same text as the visible caption.
        button.AccessibleName = caption
    End Sub

End Class
