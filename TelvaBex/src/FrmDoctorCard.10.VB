Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports System.ComponentModel

Partial Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Sub ConfigureSheetBlock(block As Control)
        block.Dock = DockStyle.Top
        Dim userControlBlock = TryCast(block, UserControl)
        If userControlBlock IsNot Nothing Then
            userControlBlock.AutoScroll = False
            userControlBlock.AutoSize = True
            userControlBlock.AutoSizeMode = AutoSizeMode.GrowAndShrink
        End If
    End Sub
    Private Shared Function LoadSvg(resources As ComponentModel.ComponentResourceManager, key As String) As SvgImage
        Return SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function
    Private Shared Sub ConfigureGroup(group As GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub
    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String,
                                     iconKey As String, resources As ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub
    Private Shared Sub ConfigureLabel(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3)
        label.AutoSizeMode = LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub
    Private Shared Sub ConfigureEditor(editor As BaseEdit, name As String)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)

        Dim textEditor = TryCast(editor, TextEdit)
        If textEditor IsNot Nothing Then
            textEditor.EnterMoveNextControl = True
            textEditor.Properties.AutoHeight = False
            textEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEditor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            textEditor.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub
    Private Shared Sub ConfigurePicker(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String, prompt As String)
        ConfigureEditor(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
                New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo),
                New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)
            })
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        editor.Properties.NullValuePrompt = prompt
    End Sub
    Private Shared Sub ConfigureHiddenEdit(editor As TextEdit, name As String)
        editor.Name = name
        editor.Properties.ReadOnly = True
        editor.TabStop = False
        editor.Tag = ""
    End Sub
    Private Shared Sub ConfigureHiddenLabel(label As Control, name As String)
        label.Name = name
        label.Text = ""
        label.Tag = ""
    End Sub
    Private Shared Sub ConfigureWorklistGrid(grid As DevExpress.XtraGrid.GridControl, view As DevExpress.XtraGrid.Views.Grid.GridView, gridName As String,
                                             viewName As String)
        grid.Name = gridName
        grid.Dock = DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.Name = viewName
        view.GridControl = grid
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsCustomization.AllowGroup = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        view.RowHeight = 32
        view.Appearance.Row.Font = New Font("Segoe UI", 9.5F)
        view.Appearance.Row.Options.UseFont = True
        view.Appearance.HeaderPanel.Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
        view.Appearance.HeaderPanel.Options.UseFont = True

        For Each appearanceItem As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearanceItem.Options.UseTextOptions = True
            appearanceItem.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearanceItem.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub
    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, fieldName As String,
                                       caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = 90
        column.OptionsColumn.AllowEdit = False
        column.OptionsColumn.ReadOnly = True

        For Each appearanceItem As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            appearanceItem.Options.UseTextOptions = True
            appearanceItem.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearanceItem.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String,
                                        hint As String, iconKey As String,
                                        resources As ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5F)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        button.TabStop = False
    End Sub
    Private Shared Sub ConfigureRailTable(rail As TableLayoutPanel, name As String, leading() As Control, trailing() As Control)
        rail.Name = name
        rail.Dock = DockStyle.Bottom
        rail.Height = 49
        rail.Padding = New Padding(2, 4, 2, 4)
        rail.ColumnCount = leading.Length + 1 + trailing.Length
        rail.RowCount = 1
        For index = 0 To leading.Length - 1
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next
        rail.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        For index = 0 To trailing.Length - 1
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next
        rail.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        For index = 0 To leading.Length - 1
            rail.Controls.Add(leading(index), index, 0)
        Next
        For index = 0 To trailing.Length - 1
            rail.Controls.Add(trailing(index), leading.Length + 1 + index, 0)
        Next
    End Sub
    Private Shared Sub ConfigureSheetGrid(grid As TableLayoutPanel, name As String, rowHeights() As Single)
        grid.Name = name
        grid.Dock = DockStyle.Top
        grid.Padding = New Padding(0, 6, 0, 4)
        grid.ColumnCount = 4
        grid.RowCount = rowHeights.Length
        grid.GrowStyle = TableLayoutPanelGrowStyle.FixedSize

        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 190))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))

        Dim totalHeight As Single = 10
        For Each rowHeight In rowHeights
            grid.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(rowHeight)))
            totalHeight += CSng(rowHeight)
        Next

        grid.Height = CInt(totalHeight)
    End Sub
    Private Shared Sub ConfigureSheetLabel(label As LabelControl, name As String, text As String)
        ConfigureLabel(label, name, text)
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        label.Padding = New Padding(0, 6, 0, 0)
    End Sub

    Private Shared Sub ConfigureSheetMemo(memo As MemoEdit, name As String)
        memo.Name = name
        memo.Dock = DockStyle.Fill
        memo.Margin = New Padding(3, 4, 3, 4)
        memo.RightToLeft = RightToLeft.No
        memo.Properties.Appearance.Options.UseTextOptions = True
        memo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        memo.Tag = ""
    End Sub

    Private Shared Sub ConfigureInfoLabel(label As LabelControl, name As String)
        label.Name = name
        label.Text = ""
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 2, 3, 2)
        label.AutoSizeMode = LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureVitalsSummary(label As LabelControl)
        label.Name = "ConsultationVitalsSummary"
        label.Text = ""
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 4, 3, 4)
        label.Padding = New Padding(6, 4, 6, 4)
        label.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        label.AutoSizeMode = LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureFieldGrid(grid As TableLayoutPanel, name As String, rowHeights() As Single)
        grid.Name = name
        grid.Dock = DockStyle.Top
        grid.ColumnCount = 2
        grid.RowCount = rowHeights.Length
        grid.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        Dim totalHeight As Single = 0
        For Each rowHeight In rowHeights
            grid.RowStyles.Add(New RowStyle(SizeType.Absolute, CSng(rowHeight)))
            totalHeight += CSng(rowHeight)
        Next
        grid.Height = CInt(totalHeight) + 4
    End Sub

    Private Shared Sub ConfigureFieldLabel(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 0, 3, 0)
        label.AutoSizeMode = LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureFieldMemo(memo As MemoEdit, name As String, tabIndex As Integer)
        memo.Name = name
        memo.Dock = DockStyle.Fill
        memo.Margin = New Padding(3, 2, 3, 4)
        memo.TabIndex = tabIndex
        memo.Properties.Appearance.Options.UseTextOptions = True
        memo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        memo.Tag = ""
    End Sub

    Private Shared Sub ConfigureFieldCombo(combo As DevExpress.XtraEditors.ComboBoxEdit, name As String, tabIndex As Integer)
        combo.Name = name
        combo.Dock = DockStyle.Fill
        combo.Margin = New Padding(3, 2, 3, 4)
        combo.TabIndex = tabIndex
        combo.Properties.AutoHeight = False
        combo.Properties.Buttons.Clear()
        combo.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        combo.Tag = ""
    End Sub

End Class
