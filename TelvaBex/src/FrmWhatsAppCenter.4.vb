' Builds the advanced session area of the form as a tab control with four pages: device mode and
' key protection, the session account, per-session settings, and a paged event log. One method
' does all the work. It docks a layout table into each page, fills the table with group boxes,
' caption/editor pairs and command buttons, and sets the initial selections and visibility. Image
' resources come through the ComponentResourceManager argument and are looked up by string key for
' each tab and button. Only layout and starting state are set here. No event handlers are wired
' and no data is loaded.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTab

Partial Public Class FrmWhatsAppCenter

    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Calls the shared Configure and Add helpers for every control. The caller must supply the
    ''' resource manager that holds the SVG keys named below. Each page's controls are configured
    ''' first and then added to their layout, so the positions passed are column and row indexes in
    ''' a TableLayoutPanel.
    ''' </summary>
    Private Sub BuildSessionAdvanced(resources As ComponentResourceManager)
        AdvancedTabs.Dock = DockStyle.Fill
        AdvancedTabs.MultiLine = DefaultBoolean.[False]
        AdvancedTabs.Name = "AdvancedTabs"
        AdvancedTabs.PageImagePosition = TabPageImagePosition.Near
        ' The captions are Arabic, so the tab strip is mirrored to start from the right edge.
        AdvancedTabs.RightToLeftLayout = DefaultBoolean.[True]
        AdvancedTabs.TabPages.AddRange(New XtraTabPage() {TabAdvDevice, TabAdvUser, TabAdvSettings, TabAdvLogs})

        ConfigureTab(TabAdvDevice, resources, "TabAdvDevice.ImageOptions.SvgImage", "TabAdvDevice", "الجهاز والحماية")
        ConfigureTab(TabAdvUser, resources, "TabAdvUser.ImageOptions.SvgImage", "TabAdvUser", "حساب الجلسة")
        ConfigureTab(TabAdvSettings, resources, "TabAdvSettings.ImageOptions.SvgImage", "TabAdvSettings", "إعدادات الجلسة")
        ConfigureTab(TabAdvLogs, resources, "TabAdvLogs.ImageOptions.SvgImage", "TabAdvLogs", "سجل الجلسة")
        ' Set after AddRange so the selected page is already one of the control's pages.
        AdvancedTabs.SelectedTabPage = TabAdvDevice

        ' Only rows 0 and 2 of this table get a group box. Row 1 stays empty and separates the
        ' mode group from the security group.
        ConfigureTable(AdvDeviceLayout, "AdvDeviceLayout", New Single() {132.0F, 8.0F, -1.0F})
        AdvDeviceLayout.Padding = New Padding(8)
        TabAdvDevice.Controls.Add(AdvDeviceLayout)

        ConfigureGroup(DeviceSettingsGroup, "DeviceSettingsGroup", "وضع الجهاز")
        ConfigurePairTable(DeviceSettingsLayout, "DeviceSettingsLayout", New Single() {34.0F, 46.0F, -1.0F})
        ConfigureCombo(CmbDeviceMode, "CmbDeviceMode")
        CmbDeviceMode.Properties.Items.AddRange(New Object() {"مستقل", "موزع طابور مشترك", "عضو في طابور مشترك"})
        ' Index 0 is the first mode, "مستقل". The note below calls it the normal mode, so a new
        ' form starts there.
        CmbDeviceMode.SelectedIndex = 0
        ConfigureCombo(CmbDispatcherDevice, "CmbDispatcherDevice")
        AddPair(DeviceSettingsLayout, LblDeviceModeCaption, "وضع الجهاز:", CmbDeviceMode, 0, 0)
        ' The pairs sit at columns 0 and 2, so each caption/editor pair takes two cells. The save
        ' button at column 1 falls under the first editor, and the note starts under the second
        ' pair.
        AddPair(DeviceSettingsLayout, LblDispatcherCaption, "الجهاز الأصلي:", CmbDispatcherDevice, 2, 0)
        ConfigureTextButton(BtnSaveDevice, resources, "BtnSaveDevice.ImageOptions.SvgImage", "BtnSaveDevice", "حفظ الإعداد", "حفظ وضع جهاز واتساب والجهاز الأصلي")
        BtnSaveDevice.Anchor = AnchorStyles.Left
        ' The button starts disabled, and nothing in this method enables it.
        BtnSaveDevice.Enabled = False
        DeviceSettingsLayout.Controls.Add(BtnSaveDevice, 1, 1)
        ConfigureValue(LblDeviceNote, "LblDeviceNote", "الوضع العادي «مستقل». غيّره فقط إذا كانت عدة أجهزة تشترك في طابور رسائل واحد.")
        ' NoWrap keeps the note on a single line across the two columns it spans.
        LblDeviceNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        DeviceSettingsLayout.Controls.Add(LblDeviceNote, 2, 1)
        DeviceSettingsLayout.SetColumnSpan(LblDeviceNote, 2)
        DeviceSettingsGroup.Controls.Add(DeviceSettingsLayout)
        AdvDeviceLayout.Controls.Add(DeviceSettingsGroup, 0, 0)

        ConfigureGroup(SecurityStatusGroup, "SecurityStatusGroup", "الحماية والاسترداد")
        ' Two columns: a fixed 150-pixel caption column and a value column that takes the rest of
        ' the width. The rows are 30, 30 and the remaining height for the credential line, the
        ' recovery line and the command strip.
        SecurityStatusLayout.ColumnCount = 2
        SecurityStatusLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150.0F))
        SecurityStatusLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        SecurityStatusLayout.Dock = DockStyle.Fill
        SecurityStatusLayout.Name = "SecurityStatusLayout"
        SecurityStatusLayout.RowCount = 3
        SecurityStatusLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0F))
        SecurityStatusLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0F))
        SecurityStatusLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ConfigurePairCaption(LblCredentialCaption, "LblCredentialCaption", "اعتماد شركة نوفاتك:")
        ConfigureValue(LblCredentialState, "LblCredentialState", "—")
        ConfigureValue(LblRecoveryState, "LblRecoveryState", "لا توجد عملية استرداد معلقة.")
        SecurityStatusLayout.Controls.Add(LblCredentialCaption, 0, 0)
        SecurityStatusLayout.Controls.Add(LblCredentialState, 1, 0)
        ' The recovery message has no caption, so it spans both columns from column 0.
        SecurityStatusLayout.Controls.Add(LblRecoveryState, 0, 1)
        SecurityStatusLayout.SetColumnSpan(LblRecoveryState, 2)

        SecurityCommands.Dock = DockStyle.Fill
        ' The panel itself is left-to-right, but it flows right to left. Buttons therefore line up
        ' from the right edge in the order they are added, with the key-rotation button rightmost.
        ' With WrapContents off they stay in a single row.
        SecurityCommands.FlowDirection = FlowDirection.RightToLeft
        SecurityCommands.Name = "SecurityCommands"
        SecurityCommands.Padding = New Padding(0)
        SecurityCommands.RightToLeft = RightToLeft.No
        SecurityCommands.WrapContents = False
        AddInlineCommand(SecurityCommands, BtnRegenerateSessionKey, resources, "BtnRegenerateSessionKey.ImageOptions.SvgImage", "BtnRegenerateSessionKey", "تدوير المفتاح", "توليد مفتاح جلسة جديد")
        AddInlineCommand(SecurityCommands, BtnRecoverSessionKey, resources, "SvgRecoverProtectedKey", "BtnRecoverSessionKey", "استرداد محلي", "استرداد المفتاح المحمي محليًا")
        AddInlineCommand(SecurityCommands, BtnResolveRecoveryByRegenerate, resources, "SvgResolveProtectedKey", "BtnResolveRecoveryByRegenerate", "استكمال بمفتاح", "استكمال الاسترداد بمفتاح جديد")
        AddInlineCommand(SecurityCommands, BtnResolveRecoveryByDelete, resources, "BtnResolveRecoveryByDelete.ImageOptions.SvgImage", "BtnResolveRecoveryByDelete", "حسم بالحذف", "حسم الاسترداد بحذف الجلسة")
        ' Only the rotation command is shown at first. The three recovery commands start hidden,
        ' and a hidden control takes no space in the flow panel.
        BtnRecoverSessionKey.Visible = False
        BtnResolveRecoveryByRegenerate.Visible = False
        BtnResolveRecoveryByDelete.Visible = False
        SecurityStatusLayout.Controls.Add(SecurityCommands, 0, 2)
        SecurityStatusLayout.SetColumnSpan(SecurityCommands, 2)
        SecurityStatusGroup.Controls.Add(SecurityStatusLayout)
        AdvDeviceLayout.Controls.Add(SecurityStatusGroup, 0, 2)

        ' The same pattern as the device page: the account group goes in row 0, the technical
        ' details in row 2, and row 1 stays empty.
        ConfigureTable(AdvUserLayout, "AdvUserLayout", New Single() {168.0F, 8.0F, -1.0F})
        AdvUserLayout.Padding = New Padding(8)
        TabAdvUser.Controls.Add(AdvUserLayout)

        ConfigureGroup(SessionUserGroup, "SessionUserGroup", "معلومات آمنة عن حساب الجلسة")
        ConfigurePairTable(SessionUserLayout, "SessionUserLayout", New Single() {34.0F, 34.0F, -1.0F})
        ConfigureReadOnlyEditor(TxtSessionUserName, "TxtSessionUserName")
        ConfigureReadOnlyEditor(TxtSessionUserPhone, "TxtSessionUserPhone")
        ConfigureReadOnlyEditor(TxtSessionUserStatus, "TxtSessionUserStatus")
        ConfigureReadOnlyEditor(TxtSessionUserLastRefresh, "TxtSessionUserLastRefresh")
        ' Phone numbers and timestamps read left to right, so these two boxes opt out of the
        ' form's right-to-left direction.
        TxtSessionUserPhone.RightToLeft = RightToLeft.No
        TxtSessionUserLastRefresh.RightToLeft = RightToLeft.No
        AddDynamicField(SessionUserLayout, "اسم المستخدم:", TxtSessionUserName, 0, 0)
        AddDynamicField(SessionUserLayout, "الرقم:", TxtSessionUserPhone, 2, 0)
        AddDynamicField(SessionUserLayout, "الحالة:", TxtSessionUserStatus, 0, 1)
        AddDynamicField(SessionUserLayout, "آخر تحديث:", TxtSessionUserLastRefresh, 2, 1)
        ConfigureTextButton(BtnRefreshSessionUser, resources, "BtnRefreshSessionUser.ImageOptions.SvgImage", "BtnRefreshSessionUser", "تحديث البيانات", "تحديث معلومات حساب الجلسة")
        BtnRefreshSessionUser.Anchor = AnchorStyles.Left
        ' The refresh button goes at column 1 of row 2, below the first editor column, with the
        ' button anchored left.
        SessionUserLayout.Controls.Add(BtnRefreshSessionUser, 1, 2)
        SessionUserGroup.Controls.Add(SessionUserLayout)
        AdvUserLayout.Controls.Add(SessionUserGroup, 0, 0)

        ConfigureGroup(SessionTechnicalDetailsGroup, "SessionTechnicalDetailsGroup", "تفاصيل تقنية للمسؤول")
        MemoTechnicalDetails.Dock = DockStyle.Fill
        MemoTechnicalDetails.Name = "MemoTechnicalDetails"
        ' The technical memo fills its group and is read-only, so the details can be selected but
        ' not edited.
        MemoTechnicalDetails.Properties.ReadOnly = True
        SessionTechnicalDetailsGroup.Controls.Add(MemoTechnicalDetails)
        AdvUserLayout.Controls.Add(SessionTechnicalDetailsGroup, 0, 2)

        ' Rows 0–5 hold two pairs each, except row 5, which holds only the proxy field. Row 6
        ' holds the apply button and its note.
        ConfigurePairTable(SessionSettingsLayout, "SessionSettingsLayout", New Single() {34.0F, 34.0F, 34.0F, 34.0F, 34.0F, 34.0F, 46.0F, -1.0F})
        SessionSettingsLayout.Padding = New Padding(8)
        TabAdvSettings.Controls.Add(SessionSettingsLayout)
        ConfigureEditor(TxtSettingsSessionName, "TxtSettingsSessionName")
        ConfigureEditor(TxtSettingsPhone, "TxtSettingsPhone")
        TxtSettingsPhone.RightToLeft = RightToLeft.No
        ConfigureEditor(TxtProxyAddress, "TxtProxyAddress")
        ' The proxy address is masked like a password and kept left to right.
        TxtProxyAddress.Properties.UseSystemPasswordChar = True
        TxtProxyAddress.RightToLeft = RightToLeft.No
        AddPair(SessionSettingsLayout, LblSettingsSessionName, "اسم الجلسة:", TxtSettingsSessionName, 0, 0)
        AddPair(SessionSettingsLayout, LblSettingsPhone, "رقم الهاتف:", TxtSettingsPhone, 2, 0)
        ' Unlike AddPair, the combo's name is passed to AddTriStatePair, and no separate
        ' ConfigureCombo call is made for these eight combos in this method. They fill rows 1–4,
        ' two per row.
        AddTriStatePair(SessionSettingsLayout, LblAccountProtection, "حماية الحساب:", CmbAccountProtection, "CmbAccountProtection", 0, 1)
        AddTriStatePair(SessionSettingsLayout, LblAlwaysOnline, "البقاء متصلًا:", CmbAlwaysOnline, "CmbAlwaysOnline", 2, 1)
        AddTriStatePair(SessionSettingsLayout, LblLogMessages, "تسجيل الرسائل:", CmbLogMessages, "CmbLogMessages", 0, 2)
        AddTriStatePair(SessionSettingsLayout, LblReadIncomingMessages, "قراءة الرسائل الواردة:", CmbReadIncomingMessages, "CmbReadIncomingMessages", 2, 2)
        AddTriStatePair(SessionSettingsLayout, LblAutoRejectCalls, "رفض المكالمات تلقائيًا:", CmbAutoRejectCalls, "CmbAutoRejectCalls", 0, 3)
        AddTriStatePair(SessionSettingsLayout, LblIgnoreGroups, "تجاهل المجموعات:", CmbIgnoreGroups, "CmbIgnoreGroups", 2, 3)
        AddTriStatePair(SessionSettingsLayout, LblIgnoreChannels, "تجاهل القنوات:", CmbIgnoreChannels, "CmbIgnoreChannels", 0, 4)
        AddTriStatePair(SessionSettingsLayout, LblIgnoreBroadcasts, "تجاهل قوائم البث:", CmbIgnoreBroadcasts, "CmbIgnoreBroadcasts", 2, 4)
        AddPair(SessionSettingsLayout, LblProxyAddress, "عنوان الوكيل:", TxtProxyAddress, 0, 5)
        ' The proxy editor starts at column 1 and spans three columns, taking the whole row after
        ' its caption.
        SessionSettingsLayout.SetColumnSpan(TxtProxyAddress, 3)
        ConfigureTextButton(BtnApplySessionSettings, resources, "BtnApplySessionSettings.ImageOptions.SvgImage", "BtnApplySessionSettings", "اعتماد التحديث", "اعتماد إعدادات الجلسة التي غيّرتها فقط")
        BtnApplySessionSettings.Anchor = AnchorStyles.Left
        SessionSettingsLayout.Controls.Add(BtnApplySessionSettings, 1, 6)
        ' The note tells the user that only changed options are applied, and that incoming-message
        ' reading turns on only when "نعم" is chosen, after a confirmation.
        ConfigureValue(LblReadIncomingExplanation, "LblReadIncomingExplanation", "غيّر المطلوب فقط؛ تبقى الخيارات الأخرى دون تغيير. قراءة الرسائل الواردة لا تتفعل إلا إذا اخترت «نعم»، وسيُطلب تأكيدك قبل اعتمادها.")
        LblReadIncomingExplanation.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        SessionSettingsLayout.Controls.Add(LblReadIncomingExplanation, 2, 6)
        SessionSettingsLayout.SetColumnSpan(LblReadIncomingExplanation, 2)

        ' Three rows: row 0 for the paging header, row 1 for the grid and row 2 for the selected
        ' record's details.
        ConfigureTable(AdvLogsLayout, "AdvLogsLayout", New Single() {44.0F, -1.0F, 72.0F})
        AdvLogsLayout.Padding = New Padding(8)
        TabAdvLogs.Controls.Add(AdvLogsLayout)
        ' The six header columns, left to right, are: a 90-pixel caption, a 90-pixel page-size
        ' combo, a stretching page-state label, and three 112-pixel buttons added by the loop.
        LogsHeaderLayout.ColumnCount = 6
        LogsHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90.0F))
        LogsHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90.0F))
        LogsHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        For index = 0 To 2
            LogsHeaderLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 112.0F))
        Next
        LogsHeaderLayout.Dock = DockStyle.Fill
        LogsHeaderLayout.Name = "LogsHeaderLayout"
        LogsHeaderLayout.RowCount = 1
        LogsHeaderLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        ConfigurePairCaption(LblPageSizeCaption, "LblPageSizeCaption", "حجم الصفحة:")
        ConfigureCombo(CmbPageSize, "CmbPageSize")
        CmbPageSize.Properties.Items.AddRange(New Object() {"25", "50", "100"})
        ' Index 1 selects "50" as the starting page size out of 25, 50 and 100.
        CmbPageSize.SelectedIndex = 1
        ' With Dock cleared and anchored left and right, the combo stretches across its cell but
        ' keeps its own height, centred vertically in the 44-pixel row.
        CmbPageSize.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        CmbPageSize.Dock = DockStyle.None
        ' The starting text shows one empty page until log data replaces it.
        ConfigureValue(LblPageState, "LblPageState", "الصفحة 1 من 1 — الإجمالي 0")
        LblPageState.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LogsHeaderLayout.Controls.Add(LblPageSizeCaption, 0, 0)
        LogsHeaderLayout.Controls.Add(CmbPageSize, 1, 0)
        LogsHeaderLayout.Controls.Add(LblPageState, 2, 0)
        ConfigureCompactCommand(BtnPreviousPage, resources, "BtnPreviousPage.ImageOptions.SvgImage", "BtnPreviousPage", "السابقة", "الصفحة السابقة من السجل")
        ConfigureCompactCommand(BtnNextPage, resources, "BtnNextPage.ImageOptions.SvgImage", "BtnNextPage", "التالية", "الصفحة التالية من السجل")
        ConfigureCompactCommand(BtnRefreshLogs, resources, "BtnRefreshLogs.ImageOptions.SvgImage", "BtnRefreshLogs", "تحديث", "إعادة تحميل الصفحة الحالية")
        ' Previous, next and refresh take columns 3, 4 and 5, matching the three 112-pixel
        ' columns.
        LogsHeaderLayout.Controls.Add(BtnPreviousPage, 3, 0)
        LogsHeaderLayout.Controls.Add(BtnNextPage, 4, 0)
        LogsHeaderLayout.Controls.Add(BtnRefreshLogs, 5, 0)
        AdvLogsLayout.Controls.Add(LogsHeaderLayout, 0, 0)

        ConfigureGrid(LogsGrid, LogsView, "LogsGrid", "LogsView", True)
        LogsView.Columns.AddRange(New GridColumn() {ColLogId, ColLogEventType, ColLogStatus, ColLogOccurredAt})
        ' Visible order is 0 to 3. The widths are 70, 200, 120 and 150.
        ConfigureColumn(ColLogId, "ColLogId", "Id", "الرقم", 0, 70)
        ConfigureColumn(ColLogEventType, "ColLogEventType", "EventType", "الحدث", 1, 200)
        ConfigureColumn(ColLogStatus, "ColLogStatus", "Status", "الحالة", 2, 120)
        ConfigureColumn(ColLogOccurredAt, "ColLogOccurredAt", "OccurredAt", "الوقت", 3, 150)
        ' The id column is configured and then hidden, so the grid shows event, status and time.
        ' The id still appears in the details panel.
        ColLogId.Visible = False
        ' Timestamps in this column are drawn left to right even though the form is right to left.
        ColLogOccurredAt.AppearanceCell.TextOptions.RightToLeft = False
        ' With auto width on, the column widths are scaled so the visible columns fill the grid's
        ' width instead of scrolling.
        LogsView.OptionsView.ColumnAutoWidth = True
        AdvLogsLayout.Controls.Add(LogsGrid, 0, 1)

        ' The loop makes three pairs of a 100-pixel caption column and a one-third stretch column,
        ' six columns in all. With two equal rows there are six field slots, and five are used:
        ' three in row 0 and two in row 1.
        SelectedLogLayout.ColumnCount = 6
        For index = 0 To 2
            SelectedLogLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0F))
            SelectedLogLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.333F))
        Next
        SelectedLogLayout.Dock = DockStyle.Fill
        SelectedLogLayout.Name = "SelectedLogLayout"
        SelectedLogLayout.RowCount = 2
        SelectedLogLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        SelectedLogLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        ConfigureReadOnlyEditor(TxtSelectedLogId, "TxtSelectedLogId")
        ConfigureReadOnlyEditor(TxtSelectedLogSessionId, "TxtSelectedLogSessionId")
        ConfigureReadOnlyEditor(TxtSelectedLogEventType, "TxtSelectedLogEventType")
        ConfigureReadOnlyEditor(TxtSelectedLogStatus, "TxtSelectedLogStatus")
        ConfigureReadOnlyEditor(TxtSelectedLogOccurredAt, "TxtSelectedLogOccurredAt")
        TxtSelectedLogOccurredAt.RightToLeft = RightToLeft.No
        ' These boxes are read-only displays, so Tab skips them.
        For Each editor In New TextEdit() {TxtSelectedLogId, TxtSelectedLogSessionId, TxtSelectedLogEventType, TxtSelectedLogStatus, TxtSelectedLogOccurredAt}
            editor.TabStop = False
        Next
        AddDynamicField(SelectedLogLayout, "رقم السجل:", TxtSelectedLogId, 0, 0)
        AddDynamicField(SelectedLogLayout, "رقم الجلسة:", TxtSelectedLogSessionId, 2, 0)
        ' Column 4 is the third pair slot. Only row 0 fills it, so cell 4 of row 1 stays empty.
        AddDynamicField(SelectedLogLayout, "الحدث:", TxtSelectedLogEventType, 4, 0)
        AddDynamicField(SelectedLogLayout, "الحالة:", TxtSelectedLogStatus, 0, 1)
        AddDynamicField(SelectedLogLayout, "الوقت:", TxtSelectedLogOccurredAt, 2, 1)
        ' The details panel goes in the 72-pixel bottom row, below the grid.
        AdvLogsLayout.Controls.Add(SelectedLogLayout, 0, 2)

    End Sub

End Class
