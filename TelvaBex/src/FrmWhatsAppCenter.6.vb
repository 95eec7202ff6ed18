' Builds the control trees for the templates-and-rules tab and the queue-history tab, and holds
' the shared helpers that size tables, groups, labels and editors. The row helpers share one
' convention: an array of heights where each negative entry becomes a fill row (Percent 100) and
' every other entry an absolute pixel height. The page builders call the table helpers before
' adding children at fixed row and column indices, and name each editor before pairing it with a
' caption, since the caption's name is built from the editor's name. Editor groups, the technical
' details group and the queue split's second panel start hidden.
Partial Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BuildTemplatesRulesPage(resources As ComponentModel.ComponentResourceManager)
        ' {-1} gives one row that fills the tab. ConfigureTable has already added a single 100%
        ' column, so the styles are cleared before the 60/40 pair is added; otherwise a stray
        ' third style would remain.
        ConfigureRoot(TemplatesRulesLayout, "TemplatesRulesLayout", {-1})
        TemplatesRulesLayout.ColumnStyles.Clear()
        TemplatesRulesLayout.ColumnCount = 2
        TemplatesRulesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60.0!))
        TemplatesRulesLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40.0!))
        TabTemplatesRules.Controls.Add(TemplatesRulesLayout)

        ConfigureGroup(TemplatesSection, "TemplatesSection", "قوالب الرسائل")
        ' The 6-pixel right margin here and the 6-pixel left margin on RulesSection add up to a
        ' 12-pixel gap between the two sections.
        TemplatesSection.Margin = New Padding(0, 0, 6, 0)
        ' Only two row styles come from {38, -1}: row 0 is the 38-pixel filter bar and row 1 fills
        ' with the grid. RowCount is then raised to 3 and an AutoSize style is added for row 2,
        ' which holds the hidden edit group.
        ConfigureTable(TemplatesSectionLayout, "TemplatesSectionLayout", {38, -1})
        TemplatesSectionLayout.RowCount = 3
        TemplatesSectionLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        BuildLibraryFilter(TemplatesSectionLayout, TxtTemplateSearch, "TxtTemplateSearch", "ابحث في القوالب...", BtnRefreshTemplates, "BtnRefreshTemplates", resources)
        ConfigureGrid(TemplatesGrid, TemplatesView, "TemplatesGrid", "TemplatesView", True)
        TemplatesSectionLayout.Controls.Add(TemplatesGrid, 0, 1)

        ConfigureGroup(TemplateEditGroup, "TemplateEditGroup", "قالب جديد")
        ' While the group is hidden its auto-size row takes no height. Once shown, it gets at
        ' least 240 pixels so the fill row for the template body still has room.
        TemplateEditGroup.MinimumSize = New Size(0, 240)
        TemplateEditGroup.Visible = False
        ' Rows: code (34), name (34), body (fill), buttons (46). Save and Cancel go in the two
        ' 116-pixel columns of the last row.
        BuildEditLayout(TemplateEditLayout, "TemplateEditLayout", {34, 34, -1, 46})
        ConfigureEditor(TxtTemplateCode, "TxtTemplateCode")
        ConfigureEditor(TxtTemplateName, "TxtTemplateName")
        ' These are the same three settings ConfigureEditor applies, set one by one. The name has
        ' to be set before AddEditRow, which derives the caption name from it.
        TxtTemplateBody.Dock = DockStyle.Fill
        TxtTemplateBody.Margin = New Padding(4)
        TxtTemplateBody.Name = "TxtTemplateBody"
        AddEditRow(TemplateEditLayout, LblTemplateCodeCaption, "رمز القالب:", TxtTemplateCode, 0)
        AddEditRow(TemplateEditLayout, LblTemplateNameCaption, "اسم القالب:", TxtTemplateName, 1)
        AddEditRow(TemplateEditLayout, LblTemplateBodyCaption, "نص القالب:", TxtTemplateBody, 2)
        ' The body row is the tall fill row, so its caption is pinned to the top instead of
        ' floating in the middle.
        LblTemplateBodyCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        ConfigureCompactCommand(BtnTemplateSave, resources, "BtnTemplateSave.ImageOptions.SvgImage", "BtnTemplateSave", "حفظ", "حفظ القالب")
        ConfigureCompactCommand(BtnTemplateCancel, resources, "BtnTemplateCancel.ImageOptions.SvgImage", "BtnTemplateCancel", "إلغاء", "إلغاء التعديل دون حفظ")
        TemplateEditLayout.Controls.Add(BtnTemplateSave, 2, 3)
        TemplateEditLayout.Controls.Add(BtnTemplateCancel, 3, 3)
        TemplateEditGroup.Controls.Add(TemplateEditLayout)
        TemplatesSectionLayout.Controls.Add(TemplateEditGroup, 0, 2)
        TemplatesSection.Controls.Add(TemplatesSectionLayout)
        TemplatesRulesLayout.Controls.Add(TemplatesSection, 0, 0)

        ConfigureGroup(RulesSection, "RulesSection", "قواعد الأتمتة")
        RulesSection.Margin = New Padding(6, 0, 0, 0)
        ConfigureTable(RulesSectionLayout, "RulesSectionLayout", {38, -1})
        RulesSectionLayout.RowCount = 3
        RulesSectionLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        BuildLibraryFilter(RulesSectionLayout, TxtRuleSearch, "TxtRuleSearch", "ابحث في القواعد...", BtnRefreshRules, "BtnRefreshRules", resources)
        ConfigureGrid(RulesGrid, RulesView, "RulesGrid", "RulesView", True)
        RulesSectionLayout.Controls.Add(RulesGrid, 0, 1)

        ConfigureGroup(RuleEditGroup, "RuleEditGroup", "قاعدة جديدة")
        RuleEditGroup.MinimumSize = New Size(0, 170)
        RuleEditGroup.Visible = False
        ' Here the 46-pixel button row comes directly after the two field rows, and the trailing
        ' fill row takes up the leftover height. This keeps the buttons right under the fields.
        ' The 170-pixel minimum covers the 114 pixels of fixed rows plus the group's caption and
        ' padding.
        BuildEditLayout(RuleEditLayout, "RuleEditLayout", {34, 34, 46, -1})
        ConfigureEditor(TxtRuleCode, "TxtRuleCode")
        ConfigureEditor(TxtRuleTrigger, "TxtRuleTrigger")
        AddEditRow(RuleEditLayout, LblRuleCodeCaption, "رمز القاعدة:", TxtRuleCode, 0)
        AddEditRow(RuleEditLayout, LblRuleTriggerCaption, "رمز المشغل:", TxtRuleTrigger, 1)
        ConfigureCompactCommand(BtnRuleSave, resources, "BtnRuleSave.ImageOptions.SvgImage", "BtnRuleSave", "حفظ", "حفظ القاعدة")
        ConfigureCompactCommand(BtnRuleCancel, resources, "BtnRuleCancel.ImageOptions.SvgImage", "BtnRuleCancel", "إلغاء", "إلغاء التعديل دون حفظ")
        RuleEditLayout.Controls.Add(BtnRuleSave, 2, 2)
        RuleEditLayout.Controls.Add(BtnRuleCancel, 3, 2)
        RuleEditGroup.Controls.Add(RuleEditLayout)
        RulesSectionLayout.Controls.Add(RuleEditGroup, 0, 2)
        RulesSection.Controls.Add(RulesSectionLayout)
        TemplatesRulesLayout.Controls.Add(RulesSection, 1, 0)
    End Sub

    ''' <summary>
    ''' Places a two-column strip in row 0 of the section: the search box takes all remaining width
    ''' and the refresh button a fixed 118 pixels. The strip's name is the search name plus "Bar",
    ''' for example "TxtTemplateSearchBar".
    ''' </summary>
    Private Sub BuildLibraryFilter(section As TableLayoutPanel, search As DevExpress.XtraEditors.TextEdit, searchName As String, prompt As String, refresh As DevExpress.XtraEditors.SimpleButton, refreshName As String, resources As ComponentModel.ComponentResourceManager)
        Dim filter As New TableLayoutPanel()
        filter.ColumnCount = 2
        filter.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        filter.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 118.0!))
        filter.Dock = DockStyle.Fill
        filter.Margin = New Padding(0)
        filter.Name = searchName & "Bar"
        filter.RowCount = 1
        filter.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        ConfigureEditor(search, searchName)
        search.Properties.NullValuePrompt = prompt
        ' Shows the prompt for an empty string as well as for a null value, so a cleared search
        ' box shows the hint again.
        search.Properties.NullValuePromptShowForEmptyValue = True
        ConfigureCompactCommand(refresh, resources, refreshName & ".ImageOptions.SvgImage", refreshName, "تحديث", "تحديث القائمة")
        filter.Controls.Add(search, 0, 0)
        filter.Controls.Add(refresh, 1, 0)
        section.Controls.Add(filter, 0, 0)
    End Sub

    ''' <summary>
    ''' Four columns: a 96-pixel caption column, a stretching editor column and two 116-pixel button
    ''' columns. Heights follow the shared convention; for example {34, 34, -1, 46} yields Absolute
    ''' 34, Absolute 34, Percent 100, Absolute 46. Styles are appended, not cleared, so the table is
    ''' expected to start empty. Unlike ConfigureTable, the margin is left unchanged.
    ''' </summary>
    Private Shared Sub BuildEditLayout(table As TableLayoutPanel, name As String, heights As Single())
        table.ColumnCount = 4
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 96.0!))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 116.0!))
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 116.0!))
        table.Dock = DockStyle.Fill
        table.Name = name
        table.RowCount = heights.Length
        For Each height As Single In heights
            table.RowStyles.Add(If(height < 0,
                New RowStyle(SizeType.Percent, 100.0!),
                New RowStyle(SizeType.Absolute, height)))
        Next
    End Sub

    ''' <summary>
    ''' The caption is named after the editor, for example "TxtTemplateCodeCaption", so the editor
    ''' must already carry its name.
    ''' </summary>
    Private Shared Sub AddEditRow(table As TableLayoutPanel, label As DevExpress.XtraEditors.LabelControl, caption As String, editor As DevExpress.XtraEditors.BaseEdit, row As Integer)
        ConfigurePairCaption(label, editor.Name & "Caption", caption)
        table.Controls.Add(label, 0, row)
        table.Controls.Add(editor, 1, row)
        ' The editor spans columns 1 to 3, so the two button columns are only used on rows without
        ' an editor.
        table.SetColumnSpan(editor, 3)
    End Sub

    Private Sub BuildQueuePage(resources As ComponentModel.ComponentResourceManager)
        ' Rows: filter bar (56), spacer (8), content (fill), spacer (8), note (30). Rows 1 and 3
        ' get no control and only add spacing.
        ConfigureRoot(QueueLayout, "QueueLayout", {56, 8, -1, 8, 30})
        TabQueueHistory.Controls.Add(QueueLayout)

        QueueFilterPanel.Dock = DockStyle.Fill
        ' Columns: status caption 95, status combo 200, batch caption 75, batch filter fills the
        ' rest.
        QueueFilterLayout.ColumnCount = 4
        QueueFilterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 95.0!))
        QueueFilterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 200.0!))
        QueueFilterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 75.0!))
        QueueFilterLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        QueueFilterLayout.Dock = DockStyle.Fill
        ConfigureCaption(LblQueueStatusCaption, "LblQueueStatusCaption", "حالة الرسالة:")
        ConfigureCombo(CmbQueueStatus, "CmbQueueStatus")
        ' ConfigureCombo hides the text box, so the status can only be picked from these nine
        ' fixed entries.
        CmbQueueStatus.Properties.Items.AddRange(New Object() {"الكل", "قيد الانتظار", "محجوزة للمعالجة", "جاري رفع المرفق", "جاري الإرسال", "مقبولة للإرسال", "فشلت", "تحتاج مراجعة", "ملغاة"})
        ConfigureCaption(LblQueueBatchCaption, "LblQueueBatchCaption", "الدفعة:")
        ConfigureEditor(TxtQueueBatchFilter, "TxtQueueBatchFilter")
        QueueFilterLayout.Controls.Add(LblQueueStatusCaption, 0, 0)
        QueueFilterLayout.Controls.Add(CmbQueueStatus, 1, 0)
        QueueFilterLayout.Controls.Add(LblQueueBatchCaption, 2, 0)
        QueueFilterLayout.Controls.Add(TxtQueueBatchFilter, 3, 0)
        QueueFilterPanel.Controls.Add(QueueFilterLayout)
        QueueLayout.Controls.Add(QueueFilterPanel, 0, 0)

        QueueContentSplit.Dock = DockStyle.Fill
        ' At construction only Panel1 (the grid) is visible. Panel2, holding the detail and
        ' technical groups, stays hidden until its visibility is changed.
        QueueContentSplit.Horizontal = True
        QueueContentSplit.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel1
        ConfigureGrid(QueueGrid, QueueView, "QueueGrid", "QueueView", True)
        QueueContentSplit.Panel1.Controls.Add(QueueGrid)
        ConfigureGroup(QueueDetailGroup, "QueueDetailGroup", "تفاصيل الرسالة")
        ' The 112-pixel row holds the six-column field grid (two 50% rows of about 56 pixels
        ' each), and the read-only message memo fills below it.
        ConfigureTable(QueueDetailBodyLayout, "QueueDetailBodyLayout", {112, -1})
        ConfigureSixColumnFields(QueueDetailFieldsLayout, "QueueDetailFieldsLayout")
        ConfigureReadOnlyEditor(TxtDetailStatus, "TxtDetailStatus")
        ConfigureReadOnlyEditor(TxtDetailRecipient, "TxtDetailRecipient")
        ' Recipient and created-time values are forced left-to-right so digits and separators keep
        ' their order inside a right-to-left form.
        TxtDetailRecipient.RightToLeft = RightToLeft.No
        ConfigureReadOnlyEditor(TxtDetailSource, "TxtDetailSource")
        ConfigureReadOnlyEditor(TxtDetailBatchId, "TxtDetailBatchId")
        ConfigureReadOnlyEditor(TxtDetailAttempts, "TxtDetailAttempts")
        ConfigureReadOnlyEditor(TxtDetailCreatedUtc, "TxtDetailCreatedUtc")
        TxtDetailCreatedUtc.RightToLeft = RightToLeft.No
        ' Labels go in columns 0, 2 and 4 and editors in columns 1, 3 and 5, giving three
        ' caption/value pairs on each of two rows.
        AddDynamicField(QueueDetailFieldsLayout, "الحالة:", TxtDetailStatus, 0, 0)
        AddDynamicField(QueueDetailFieldsLayout, "الرقم:", TxtDetailRecipient, 2, 0)
        AddDynamicField(QueueDetailFieldsLayout, "المصدر:", TxtDetailSource, 4, 0)
        AddDynamicField(QueueDetailFieldsLayout, "الدفعة:", TxtDetailBatchId, 0, 1)
        AddDynamicField(QueueDetailFieldsLayout, "المحاولات:", TxtDetailAttempts, 2, 1)
        AddDynamicField(QueueDetailFieldsLayout, "وقت الإضافة:", TxtDetailCreatedUtc, 4, 1)
        QueueDetailBodyLayout.Controls.Add(QueueDetailFieldsLayout, 0, 0)
        MemoQueueUserMessage.Dock = DockStyle.Fill
        MemoQueueUserMessage.Properties.ReadOnly = True
        MemoQueueUserMessage.Text = "اختر رسالة من الطابور."
        QueueDetailBodyLayout.Controls.Add(MemoQueueUserMessage, 0, 1)
        QueueDetailGroup.Controls.Add(QueueDetailBodyLayout)
        ConfigureTextButton(BtnShowQueueTechnicalDetails, resources, "SvgQueueTechnical", "BtnShowQueueTechnicalDetails", "تفاصيل تقنية", "عرض التفاصيل التقنية للمسؤول")
        ' The button is docked to the bottom edge of the detail group, below the filled body
        ' layout. It starts hidden.
        BtnShowQueueTechnicalDetails.Dock = DockStyle.Bottom
        BtnShowQueueTechnicalDetails.Visible = False
        QueueDetailGroup.Controls.Add(BtnShowQueueTechnicalDetails)
        ConfigureGroup(QueueTechnicalGroup, "QueueTechnicalGroup", "تفاصيل تقنية محمية")
        QueueTechnicalGroup.Visible = False
        ConfigureTable(QueueTechnicalLayout, "QueueTechnicalLayout", {104, -1})
        ConfigureTechnicalFields()
        QueueTechnicalGroup.Controls.Add(QueueTechnicalLayout)
        ' ConfigureGroup docks both groups to fill Panel2, so they overlap. The technical group
        ' starts hidden, which leaves the detail group visible.
        QueueContentSplit.Panel2.Controls.Add(QueueTechnicalGroup)
        QueueContentSplit.Panel2.Controls.Add(QueueDetailGroup)
        QueueLayout.Controls.Add(QueueContentSplit, 0, 2)
        ConfigureValue(LblQueueNote, "LblQueueNote", "قبول المزود لا يعني أن الرسالة سُلّمت إلى المستلم.")
        QueueLayout.Controls.Add(LblQueueNote, 0, 4)
    End Sub

    ''' <summary>
    ''' Lays out the eight read-only technical fields in a four-column grid of caption/value pairs
    ''' and adds the events grid beneath them.
    ''' </summary>
    Private Sub ConfigureTechnicalFields()
        QueueTechnicalLayout.ColumnCount = 4
        ' ConfigureTable has already added one column and two rows ({104, -1}) to this table, so
        ' both style lists are cleared before the 100/50%/100/50% columns and the four 40-pixel
        ' rows plus one fill row replace them.
        QueueTechnicalLayout.ColumnStyles.Clear()
        QueueTechnicalLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0!))
        QueueTechnicalLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        QueueTechnicalLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0!))
        QueueTechnicalLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        QueueTechnicalLayout.RowCount = 5
        QueueTechnicalLayout.RowStyles.Clear()
        For row As Integer = 0 To 3
            QueueTechnicalLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 40.0!))
        Next
        QueueTechnicalLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        ' editors, names and captions are parallel arrays of eight entries; element i of each
        ' belongs to the same field.
        Dim editors = New DevExpress.XtraEditors.TextEdit() {
            TxtDetailOutboxId, TxtDetailRequestId, TxtDetailMessageKind, TxtDetailAssignedDevice,
            TxtDetailProviderMessageId, TxtDetailProviderStatus, TxtDetailDiagnostic, TxtDetailCompletedUtc}
        Dim names = {"TxtDetailOutboxId", "TxtDetailRequestId", "TxtDetailMessageKind", "TxtDetailAssignedDevice", "TxtDetailProviderMessageId", "TxtDetailProviderStatus", "TxtDetailDiagnostic", "TxtDetailCompletedUtc"}
        Dim captions = {"رقم الطلب:", "هوية الطلب:", "نوع الرسالة:", "الجهاز المسند:", "رسالة المزود:", "حالة المزود:", "رمز التشخيص:", "وقت الاكتمال:"}
        For index As Integer = 0 To editors.Length - 1
            ConfigureReadOnlyEditor(editors(index), names(index))
            editors(index).RightToLeft = RightToLeft.No
            ' Docking is switched off and the editor is anchored only left and right. It then
            ' stretches across its cell at its natural height and sits vertically centred in the
            ' 40-pixel row.
            editors(index).Dock = DockStyle.None
            editors(index).Anchor = AnchorStyles.Left Or AnchorStyles.Right
            ' Pairs go two per row: column = (i Mod 2) * 2 and row = i \ 2. For example, index 5
            ' gets its label at column 2, row 2 and its editor at column 3, so the eight fields
            ' fill rows 0 to 3.
            AddDynamicField(QueueTechnicalLayout, captions(index), editors(index), (index Mod 2) * 2, index \ 2)
        Next
        ConfigureGroup(OutboxEventsGroup, "OutboxEventsGroup", "أحداث الطلب")
        ConfigureGrid(OutboxEventsGrid, OutboxEventsView, "OutboxEventsGrid", "OutboxEventsView", True)
        OutboxEventsGroup.Controls.Add(OutboxEventsGrid)
        QueueTechnicalLayout.Controls.Add(OutboxEventsGroup, 0, 4)
        ' The events group sits in the fill row and spans all four columns.
        QueueTechnicalLayout.SetColumnSpan(OutboxEventsGroup, 4)
    End Sub

    ''' <summary>
    ''' Same as ConfigureTable plus 12 pixels of inner padding for a tab's outer table.
    ''' </summary>
    Private Shared Sub ConfigureRoot(table As TableLayoutPanel, name As String, heights As Single())
        ConfigureTable(table, name, heights)
        table.Padding = New Padding(12)
    End Sub

    ''' <summary>
    ''' Creates one full-width column and one row style per height. Negative means fill and anything
    ''' else is absolute; for example {38, -1} gives a 38-pixel row and a fill row. Styles are
    ''' appended, so callers that need a different grid clear them afterwards.
    ''' </summary>
    Private Shared Sub ConfigureTable(table As TableLayoutPanel, name As String, heights As Single())
        table.ColumnCount = 1
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        table.Dock = DockStyle.Fill
        table.Margin = New Padding(0)
        table.Name = name
        table.RowCount = heights.Length
        For Each height As Single In heights
            table.RowStyles.Add(If(height < 0,
                New RowStyle(SizeType.Percent, 100.0!),
                New RowStyle(SizeType.Absolute, height)))
        Next
    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, text As String)
        group.AppearanceCaption.Font = New Font("Segoe UI Semibold", 9.0!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
        ' UseFont and UseTextOptions have to be enabled for the caption font and alignment set
        ' here to take effect.
        group.AppearanceCaption.Options.UseTextOptions = True
        group.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        group.AppearanceCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        group.Dock = DockStyle.Fill
        group.Margin = New Padding(0)
        group.Name = name
        group.Padding = New Padding(8)
        group.Text = text
    End Sub

    Private Shared Sub ConfigureTab(tab As DevExpress.XtraTab.XtraTabPage, resources As ComponentModel.ComponentResourceManager, key As String, name As String, text As String)
        ' DirectCast throws if the resource under key is not an SvgImage.
        tab.ImageOptions.SvgImage = DirectCast(resources.GetObject(key), DevExpress.Utils.Svg.SvgImage)
        tab.ImageOptions.SvgImageSize = New Size(18, 18)
        tab.Name = name
        tab.Text = text
    End Sub

    Private Shared Sub ConfigureValue(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' With auto-sizing off, the label takes the docked cell's size instead of its text's size,
        ' and the text is centred vertically in that cell.
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(4)
        label.Name = name
        label.Text = text
    End Sub

    ''' <summary>
    ''' Builds on ConfigureValue, so caption labels share its fill, margin and alignment, with bold
    ''' text added.
    ''' </summary>
    Private Shared Sub ConfigureCaption(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        ConfigureValue(label, name, text)
        label.Appearance.Font = New Font("Segoe UI Semibold", 9.0!, FontStyle.Bold)
        label.Appearance.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Three caption/value pairs: each caption column is 105 pixels and each value column takes a
    ''' third of the remaining width, across two equal rows.
    ''' </summary>
    Private Shared Sub ConfigureSixColumnFields(table As TableLayoutPanel, name As String)
        table.ColumnCount = 6
        For index = 0 To 2
            table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 105.0!))
            table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.333!))
        Next
        table.Dock = DockStyle.Fill
        table.Name = name
        table.RowCount = 2
        table.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
        table.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0!))
    End Sub

    ''' <summary>
    ''' Works like AddDynamicField but uses a label the caller already owns, keeping
    ''' ConfigureCaption's near alignment.
    ''' </summary>
    Private Shared Sub AddField(table As TableLayoutPanel, label As DevExpress.XtraEditors.LabelControl, caption As String, editor As DevExpress.XtraEditors.BaseEdit, column As Integer, row As Integer)
        ConfigureCaption(label, editor.Name & "Caption", caption)
        table.Controls.Add(label, column, row)
        table.Controls.Add(editor, column + 1, row)
    End Sub

    Private Shared Sub AddDynamicField(table As TableLayoutPanel, caption As String, editor As DevExpress.XtraEditors.TextEdit, column As Integer, row As Integer)
        ' A new label is created on each call and is kept only in the table's Controls collection,
        ' so it cannot be reached through a form field.
        Dim label As New DevExpress.XtraEditors.LabelControl()
        ConfigureCaption(label, editor.Name & "Caption", caption)
        label.Appearance.Options.UseTextOptions = True
        ' Overrides the Near alignment set by ConfigureValue, so these captions align to the far
        ' side of their cells.
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        table.Controls.Add(label, column, row)
        table.Controls.Add(editor, column + 1, row)
    End Sub

    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit, name As String)
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(4)
        editor.Name = name
    End Sub

    Private Shared Sub ConfigureReadOnlyEditor(editor As DevExpress.XtraEditors.TextEdit, name As String)
        ConfigureEditor(editor, name)
        editor.Properties.ReadOnly = True
    End Sub

    Private Shared Sub ConfigureCombo(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String)
        ' Replaces the default buttons with a single drop-down button.
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        ConfigureEditor(editor, name)
    End Sub

    Private Shared Sub ConfigureSpin(editor As DevExpress.XtraEditors.SpinEdit, name As String, value As Decimal, minimum As Decimal, maximum As Decimal)
        ' The default spin buttons are swapped for one drop-down button, and IsFloatValue = False
        ' restricts the value to whole numbers.
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.IsFloatValue = False
        editor.Properties.MinValue = minimum
        editor.Properties.MaxValue = maximum
        ' The limits are assigned before the value, so the new value is handled against the new
        ' range and not the previous one.
        editor.Value = value
        ConfigureEditor(editor, name)
    End Sub

    ''' <summary>
    ''' The table grows and shrinks with its content and docks to the top, with each row auto-sized.
    ''' If rows is 0, the loop adds no row styles.
    ''' </summary>
    Private Shared Sub ConfigureAutoTable(table As TableLayoutPanel, name As String, rows As Integer)
        table.AutoSize = True
        table.AutoSizeMode = AutoSizeMode.GrowAndShrink
        table.ColumnCount = 1
        table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        table.Dock = DockStyle.Top
        table.Margin = New Padding(0)
        table.Name = name
        table.RowCount = rows
        For row = 0 To rows - 1
            table.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
    End Sub

End Class
