' Shared helpers give the form's tables, captions, editors, buttons, grids and grid columns a
' uniform layout and look, so the setup code can build each section with one call per control. The
' pair helpers chain together: AddTriStatePair prepares a combo editor and then calls AddPair,
' which captions the label through ConfigurePairCaption and places the label and editor in
' neighbouring cells of a four-column table made by ConfigurePairTable. The button helpers start
' from ConfigureTextButton and then override size, margin or direction, so they must run after it.
' ApplyCenterTabOrder sets keyboard focus order, giving each section of the window its own numeric
' band.
Partial Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Lays out two caption/editor pairs per row. Columns 0 and 2 are fixed 110-pixel caption
    ''' columns, and columns 1 and 3 split the remaining width equally. Each entry in heights adds
    ''' one row style, and RowCount is set to match. For example, {32, 32, -1} gives two 32-pixel
    ''' rows and one row that takes all leftover height.
    ''' </summary>
    Private Shared Sub ConfigurePairTable(table As TableLayoutPanel, name As String, heights As Single())
        table.ColumnCount = 4
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110.0F))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110.0F))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        table.Dock = DockStyle.Fill
        table.Margin = New Padding(0)
        table.Name = name
        table.RowCount = heights.Length
        For Each height As Single In heights
            ' A negative height marks the stretching row. Zero is not negative, so it makes a
            ' zero-height absolute row.
            If height < 0 Then
                table.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            Else
                table.RowStyles.Add(New RowStyle(SizeType.Absolute, height))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Far alignment pushes the caption text against the editor in the next column. UseTextOptions
    ''' must be True or the alignment setting is ignored.
    ''' </summary>
    Private Shared Sub ConfigurePairCaption(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        ConfigureCaption(label, name, text)
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
    End Sub

    ''' <summary>
    ''' With ConfigurePairTable, column should be 0 or 2 so that the editor lands in the percent
    ''' column at column + 1. The caption's name is built from editor.Name, so the editor must
    ''' already be named when this runs.
    ''' </summary>
    Private Shared Sub AddPair(table As TableLayoutPanel, label As DevExpress.XtraEditors.LabelControl, caption As String, editor As DevExpress.XtraEditors.BaseEdit, column As Integer, row As Integer)
        ConfigurePairCaption(label, editor.Name & "Caption", caption)
        table.Controls.Add(label, column, row)
        table.Controls.Add(editor, column + 1, row)
    End Sub

    Private Shared Sub AddTriStatePair(table As TableLayoutPanel, label As DevExpress.XtraEditors.LabelControl, caption As String, editor As DevExpress.XtraEditors.ComboBoxEdit, name As String, column As Integer, row As Integer)
        ' Naming the editor first matters because AddPair later builds the caption name from
        ' editor.Name.
        ConfigureEditor(editor, name)
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ' Clearing the buttons before adding the single dropdown button means a second call on the
        ' same editor does not stack extra buttons.
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)
        })
        ' The three items keep a fixed order: index 0 is the no-change choice, 1 is yes and 2 is
        ' no. Code that reads SelectedIndex sees 0, 1 or 2 in this order.
        editor.Properties.Items.AddRange(New Object() {"عدم التغيير", "نعم", "لا"})
        ' Hiding the text editor blocks typing, so the value can only be one of the three items.
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        editor.SelectedIndex = 0
        ' The editor is configured completely before AddPair places it in the table.
        AddPair(table, label, caption, editor, column, row)
    End Sub

    ''' <summary>
    ''' Buttons are appended in call order, so the flow panel shows them in the order the calls are
    ''' made. The small horizontal margin keeps a row of inline commands tight.
    ''' </summary>
    Private Shared Sub AddInlineCommand(panel As FlowLayoutPanel, button As DevExpress.XtraEditors.SimpleButton, resources As System.ComponentModel.ComponentResourceManager, key As String, controlName As String, text As String, toolTip As String)
        ConfigureTextButton(button, resources, key, controlName, text, toolTip)
        button.Margin = New Padding(2, 0, 2, 0)
        button.RightToLeft = RightToLeft.Yes
        panel.Controls.Add(button)
    End Sub

    ''' <summary>
    ''' This overrides the 128x41 size and 120x41 minimum set by ConfigureTextButton with 104x34 and
    ''' shrinks the icon to 18x18, so it must run after that call. Anchor None keeps the button
    ''' centered in its table cell.
    ''' </summary>
    Private Shared Sub ConfigureCompactCommand(button As DevExpress.XtraEditors.SimpleButton, resources As System.ComponentModel.ComponentResourceManager, key As String, controlName As String, text As String, toolTip As String)
        ConfigureTextButton(button, resources, key, controlName, text, toolTip)
        button.Anchor = AnchorStyles.None
        button.ImageOptions.SvgImageSize = New Size(18, 18)
        button.Margin = New Padding(4)
        button.MinimumSize = New Size(104, 34)
        button.RightToLeft = RightToLeft.Yes
        button.Size = New Size(104, 34)
    End Sub

    ''' <summary>
    ''' Both cells and headers are centered horizontally and vertically. FieldName binds the column
    ''' to the data source member, and MinWidth 60 stops the column from being dragged narrower.
    ''' </summary>
    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, fieldName As String, caption As String, visibleIndex As Integer, width As Integer)
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.Caption = caption
        column.FieldName = fieldName
        column.MinWidth = 60
        column.Name = name
        column.Visible = True
        column.VisibleIndex = visibleIndex
        column.Width = width
    End Sub

    ''' <summary>
    ''' This is the base setup for text buttons that the inline, compact and campaign helpers then
    ''' adjust. The SVG is loaded by resource key, and CType throws if the stored object is not an
    ''' SvgImage. The icon is square, with both sides taken from QrRenewTicks.
    ''' </summary>
    Private Shared Sub ConfigureTextButton(button As DevExpress.XtraEditors.SimpleButton, resources As System.ComponentModel.ComponentResourceManager, key As String, controlName As String, text As String, toolTip As String)
        button.Appearance.Font = New Drawing.Font("Segoe UI Semibold", 9.0F, Drawing.FontStyle.Bold)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = CType(resources.GetObject(key), DevExpress.Utils.Svg.SvgImage)
        button.ImageOptions.SvgImageSize = New Size(QrRenewTicks, QrRenewTicks)
        ' RightCenter places the icon to the right of the text, which suits the right-to-left
        ' buttons built on top of this.
        button.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        button.MinimumSize = New Size(120, 41)
        button.Name = controlName
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New Size(128, 41)
        button.Text = text
        button.ToolTip = toolTip
    End Sub

    ''' <summary>
    ''' This makes an icon-only button with no text. Its 41-pixel height matches the text buttons,
    ''' so both kinds line up in the same row.
    ''' </summary>
    Private Shared Sub ConfigureIconButton(button As DevExpress.XtraEditors.SimpleButton, resources As System.ComponentModel.ComponentResourceManager, key As String, controlName As String, toolTip As String)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        button.ImageOptions.SvgImage = CType(resources.GetObject(key), DevExpress.Utils.Svg.SvgImage)
        button.ImageOptions.SvgImageSize = New Size(22, 22)
        button.Name = controlName
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New Size(51, 41)
        button.ToolTip = toolTip
    End Sub

    ''' <summary>
    ''' Campaign buttons are narrower than the base 128 pixels (116) and get a 2-pixel margin on
    ''' every side.
    ''' </summary>
    Private Shared Sub AddCampaignText(panel As FlowLayoutPanel, button As DevExpress.XtraEditors.SimpleButton, resources As System.ComponentModel.ComponentResourceManager, key As String, controlName As String, text As String, toolTip As String)
        ConfigureTextButton(button, resources, key, controlName, text, toolTip)
        button.MinimumSize = New Size(116, 41)
        button.RightToLeft = RightToLeft.Yes
        button.Size = New Size(116, 41)
        button.Margin = New Padding(2)
        panel.Controls.Add(button)
    End Sub

    ''' <summary>
    ''' The grid and view are linked both ways: MainView and ViewCollection on the grid, and
    ''' GridControl on the view. readOnlyView sets Editable and ReadOnly to opposite values, so a
    ''' view is never both editable and read-only.
    ''' </summary>
    Private Shared Sub ConfigureGrid(grid As DevExpress.XtraGrid.GridControl, view As DevExpress.XtraGrid.Views.Grid.GridView, gridName As String, viewName As String, readOnlyView As Boolean)
        grid.Dock = DockStyle.Fill
        grid.MainView = view
        grid.Name = gridName
        grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {view})
        view.GridControl = grid
        view.Name = viewName
        view.OptionsBehavior.Editable = Not readOnlyView
        view.OptionsBehavior.ReadOnly = readOnlyView
        ' The focused cell gets no highlight color, but CellFocus still draws a focus rectangle
        ' around it.
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        ' RowAutoHeight lets rows grow beyond the 30-pixel RowHeight when cell text wraps.
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.EnableAppearanceEvenRow = True
        view.OptionsView.ShowGroupPanel = False
        view.RowHeight = 30
        view.ColumnPanelRowHeight = 32
        view.Appearance.HeaderPanel.Options.UseTextOptions = True
        view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.Row.Options.UseTextOptions = True
        view.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.EvenRow.Options.UseTextOptions = True
        view.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    ''' <summary>
    ''' TabIndex only orders controls within the same parent container, so each section uses its own
    ''' band: 100s for session commands, 300 for close, single digits for connection fields, then
    ''' 10s, 20s, 30s–40s, 50s, 60s and 70s for the later sections. Gaps between numbers leave room
    ''' to insert controls.
    ''' </summary>
    Private Sub ApplyCenterTabOrder()
        MainTabs.TabIndex = 0
        BtnCreateSession.TabIndex = 100
        BtnLinkExistingSession.TabIndex = 101
        BtnConnectSession.TabIndex = 102
        BtnCompleteDeletion.TabIndex = 103
        BtnDisconnectSession.TabIndex = 104
        BtnRestartSession.TabIndex = 105
        BtnTestSession.TabIndex = 106
        BtnDeleteSession.TabIndex = 107
        BtnRefreshStatus.TabIndex = 108
        BtnClose.TabIndex = 300
        BtnRetryQr.TabIndex = 3
        TxtSessionName.TabIndex = 4
        TxtPhone.TabIndex = 5
        TxtExistingSession.TabIndex = 6
        BtnToggleAdvanced.TabIndex = 7
        AccountName.TabIndex = 10
        TxtAccountNumber.TabIndex = 11
        TxtCountryCode.TabIndex = 12
        TxtMobile.TabIndex = 13
        TxtNormalizedMobile.TabIndex = 14
        ' This TabIndex comes from the QrRenewTicks constant rather than a literal, so changing
        ' that constant also moves this control in the focus order.
        IndividualMessage.TabIndex = QrRenewTicks
        IndividualAttachment.TabIndex = 21
        CmbIndividualAttachmentKind.TabIndex = 22
        ChkIndividualVerify.TabIndex = 23
        BtnIndividualVerify.TabIndex = 24
        BtnIndividualEnqueue.TabIndex = 26
        BulkMessage.TabIndex = 30
        BulkAttachment.TabIndex = 31
        CmbBulkAttachmentKind.TabIndex = 32
        BtnBulkAccountLookup.TabIndex = 33
        BtnImportRecipients.TabIndex = 34
        BtnAddRecipient.TabIndex = 35
        BtnRemoveRows.TabIndex = 36
        BtnSelectAll.TabIndex = 37
        BtnDeselectAll.TabIndex = 38
        BtnVerifyRecipients.TabIndex = 39
        BtnExportRecipients.TabIndex = 40
        BtnToggleBulkAdvanced.TabIndex = 41
        BulkGrid.TabIndex = 42
        BtnBulkPreview.TabIndex = 43
        BtnBulkEnqueue.TabIndex = 44
        BtnPauseBatch.TabIndex = 45
        BtnResumeBatch.TabIndex = 46
        BtnCancelBatch.TabIndex = 47
        TxtTemplateSearch.TabIndex = 50
        BtnRefreshTemplates.TabIndex = 51
        TemplatesGrid.TabIndex = 52
        BtnTemplateAdd.TabIndex = 53
        BtnTemplateEdit.TabIndex = 54
        BtnTemplateDelete.TabIndex = 55
        TxtTemplateCode.TabIndex = 56
        TxtTemplateName.TabIndex = 57
        TxtTemplateBody.TabIndex = 58
        BtnTemplateSave.TabIndex = 59
        BtnTemplateCancel.TabIndex = 60
        TxtRuleSearch.TabIndex = 60
        BtnRefreshRules.TabIndex = 61
        RulesGrid.TabIndex = 62
        BtnRuleAdd.TabIndex = 63
        BtnRuleEdit.TabIndex = 64
        BtnRuleDelete.TabIndex = 65
        CmbQueueStatus.TabIndex = 70
        TxtQueueBatchFilter.TabIndex = 71
        QueueGrid.TabIndex = 72
        BtnQueueRefresh.TabIndex = 73
        BtnToggleQueueDetails.TabIndex = 74
        BtnShowQueueTechnicalDetails.TabIndex = 75
        BtnQueuePause.TabIndex = 76
        BtnQueueResume.TabIndex = 77
        BtnQueueCancel.TabIndex = 78
    End Sub

End Class
