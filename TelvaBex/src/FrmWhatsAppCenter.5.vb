' Builds the control trees for two tabs of the form: a single-recipient send page and a bulk
' campaign page, each attached to its tab page. BuildIndividualPage and BuildBulkPage take the
' resource manager that supplies the SVG images for their buttons, and they nest TableLayoutPanels
' inside group boxes through shared helpers such as ConfigureRoot, ConfigureGroup and AddField.
' BuildBulkPage calls ConfigureBulkOptions to fill the advanced-options layout before placing that
' group. Every control these methods touch must already be instantiated, or the first property
' access throws a NullReferenceException. Only layout, captions, read-only flags, editor buttons
' and one timer interval are set here; no event handlers are wired.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab

Partial Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Lays out the single-send tab as three stacked bands: recipient fields on top, the message
    ''' and live preview in the middle, and an attachment and verification strip at the bottom.
    ''' </summary>
    Private Sub BuildIndividualPage(resources As System.ComponentModel.ComponentResourceManager)
        ' The five values line up with the rows used below: the fields go in row 0, the work area
        ' in row 2 and the attachment strip in row 4, with the 8.0 entries at rows 1 and 3 between
        ' them and -1.0 at the middle row.
        ConfigureRoot(IndividualLayout, "IndividualLayout", New Single() {112.0F, 8.0F, -1.0F, 8.0F, 38.0F})
        TabIndividualSend.Controls.Add(IndividualLayout)

        ConfigureGroup(IndividualFields, "IndividualFields", "بيانات المستلم")
        ConfigureSixColumnFields(IndividualFieldsLayout, "IndividualFieldsLayout")

        ConfigureCombo(AccountName, "AccountName")
        ' Clearing first leaves exactly the two buttons added next (drop-down and delete),
        ' whatever the editor or ConfigureCombo had already put there.
        AccountName.Properties.Buttons.Clear()
        AccountName.Properties.Buttons.AddRange(New EditorButton() {
            New EditorButton(ButtonPredefines.Combo),
            New EditorButton(ButtonPredefines.Delete)})
        ConfigureEditor(TxtAccountNumber, "TxtAccountNumber")
        ConfigureEditor(TxtCountryCode, "TxtCountryCode")
        ConfigureEditor(TxtMobile, "TxtMobile")
        ConfigureEditor(TxtNormalizedMobile, "TxtNormalizedMobile")
        ' Phone fields are forced to left-to-right so the digits keep their order instead of
        ' inheriting the right-to-left setting of their container.
        TxtMobile.RightToLeft = System.Windows.Forms.RightToLeft.No
        TxtNormalizedMobile.RightToLeft = System.Windows.Forms.RightToLeft.No
        ' The international number is shown for reading only, so users cannot type into it.
        TxtNormalizedMobile.Properties.ReadOnly = True

        AddField(IndividualFieldsLayout, LblAccountNameCaption, "اسم الحساب:", AccountName, 0, 0)
        ' Row 0 holds only one other field, placed from column 4, so the account name spans three
        ' columns to fill the space that row 1 gives to three fields at columns 0, 2 and 4.
        IndividualFieldsLayout.SetColumnSpan(AccountName, 3)
        AddField(IndividualFieldsLayout, LblAccountNumberCaption, "رقم الحساب:", TxtAccountNumber, 4, 0)
        AddField(IndividualFieldsLayout, LblCountryCodeCaption, "كود الدولة:", TxtCountryCode, 0, 1)
        AddField(IndividualFieldsLayout, LblMobileCaption, "رقم الهاتف:", TxtMobile, 2, 1)
        AddField(IndividualFieldsLayout, LblNormalizedMobileCaption, "الرقم الدولي:", TxtNormalizedMobile, 4, 1)

        ' The hidden AccountId goes straight into the group box, outside the field grid, so it
        ' takes no grid cell.
        AccountId.Visible = False
        IndividualFields.Controls.Add(IndividualFieldsLayout)
        IndividualFields.Controls.Add(AccountId)
        IndividualLayout.Controls.Add(IndividualFields, 0, 0)

        IndividualWorkLayout.ColumnCount = 2
        ' The two percentages add up to 100, so the message box gets about two thirds of the width
        ' and the preview the rest.
        IndividualWorkLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 68.0F))
        IndividualWorkLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.0F))
        IndividualWorkLayout.Dock = DockStyle.Fill
        ConfigureGroup(IndividualMessageGroup, "IndividualMessageGroup", "نص الرسالة")
        IndividualMessage.Dock = DockStyle.Fill
        IndividualMessage.Name = "IndividualMessage"
        IndividualMessageGroup.Controls.Add(IndividualMessage)

        ConfigureGroup(IndividualPreviewGroup, "IndividualPreviewGroup", "معاينة فورية")
        ' Four row values for four controls placed at rows 0 to 3; the memo sits at row 2, the row
        ' given -1.0, between the recipient and attachment labels above and the status label
        ' below.
        ConfigureTable(IndividualPreviewLayout, "IndividualPreviewLayout", New Single() {30.0F, 30.0F, -1.0F, 30.0F})
        ConfigureValue(LblIndividualPreviewRecipient, "LblIndividualPreviewRecipient", "المستلم: —")
        ConfigureValue(LblIndividualPreviewAttachment, "LblIndividualPreviewAttachment", "المرفق: بدون مرفق")
        MemoIndividualPreview.Dock = DockStyle.Fill
        ' The preview memo is read-only, so edits can only come through the message editor.
        MemoIndividualPreview.Properties.ReadOnly = True
        MemoIndividualPreview.Name = "MemoIndividualPreview"
        ConfigureValue(LblIndividualPreviewStatus, "LblIndividualPreviewStatus", "المعاينة لا ترسل الرسالة.")
        IndividualPreviewLayout.Controls.Add(LblIndividualPreviewRecipient, 0, 0)
        IndividualPreviewLayout.Controls.Add(LblIndividualPreviewAttachment, 0, 1)
        IndividualPreviewLayout.Controls.Add(MemoIndividualPreview, 0, 2)
        IndividualPreviewLayout.Controls.Add(LblIndividualPreviewStatus, 0, 3)
        IndividualPreviewGroup.Controls.Add(IndividualPreviewLayout)

        IndividualWorkLayout.Controls.Add(IndividualMessageGroup, 0, 0)
        IndividualWorkLayout.Controls.Add(IndividualPreviewGroup, 1, 0)
        ' Padding takes left, top, right and bottom, so only the right side gets an 8-pixel gap,
        ' which separates the message group from the preview.
        IndividualMessageGroup.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        IndividualLayout.Controls.Add(IndividualWorkLayout, 0, 2)

        IndividualAttachmentLayout.ColumnCount = 7
        ' Six absolute columns total 745 pixels (90+85+125+175+120+150), and the single 100%
        ' column, which holds the attachment editor, gets whatever width remains.
        IndividualAttachmentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0F))
        IndividualAttachmentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        IndividualAttachmentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 85.0F))
        IndividualAttachmentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 125.0F))
        IndividualAttachmentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 175.0F))
        IndividualAttachmentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0F))
        IndividualAttachmentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0F))
        IndividualAttachmentLayout.Dock = DockStyle.Fill
        ConfigureCaption(LblAttachmentCaption, "LblAttachmentCaption", "المرفق:")
        ConfigureEditor(IndividualAttachment, "IndividualAttachment")
        ' As with the account combo, the default buttons are cleared so only browse (ellipsis) and
        ' delete remain.
        IndividualAttachment.Properties.Buttons.Clear()
        IndividualAttachment.Properties.Buttons.AddRange(New EditorButton() {
            New EditorButton(ButtonPredefines.Ellipsis),
            New EditorButton(ButtonPredefines.Delete)})
        ' Hiding the text editor means the attachment path cannot be typed and can change only
        ' through the editor's buttons.
        IndividualAttachment.Properties.TextEditStyle = TextEditStyles.HideTextEditor
        ConfigureCaption(LblIndividualAttachmentKindCaption, "LblIndividualAttachmentKindCaption", "نوعه:")
        ConfigureCombo(CmbIndividualAttachmentKind, "CmbIndividualAttachmentKind")
        ' The same three kind choices are added to the bulk page's combo, so both pages offer
        ' matching options.
        CmbIndividualAttachmentKind.Properties.Items.AddRange(New Object() {"تلقائي", "صورة", "مستند"})
        ChkIndividualVerify.Properties.Caption = "تحقق من الرقم قبل الإرسال"
        ChkIndividualVerify.Name = "ChkIndividualVerify"
        ConfigureTextButton(BtnIndividualVerify, resources, "BtnIndividualVerify.ImageOptions.SvgImage", "BtnIndividualVerify", "تحقق الآن", "التحقق من وجود الرقم على واتساب")
        ConfigureValue(LblIndividualVerificationState, "LblIndividualVerificationState", "لم يتم التحقق")
        IndividualAttachmentLayout.Controls.Add(LblAttachmentCaption, 0, 0)
        IndividualAttachmentLayout.Controls.Add(IndividualAttachment, 1, 0)
        IndividualAttachmentLayout.Controls.Add(LblIndividualAttachmentKindCaption, 2, 0)
        IndividualAttachmentLayout.Controls.Add(CmbIndividualAttachmentKind, 3, 0)
        IndividualAttachmentLayout.Controls.Add(ChkIndividualVerify, 4, 0)
        IndividualAttachmentLayout.Controls.Add(BtnIndividualVerify, 5, 0)
        IndividualAttachmentLayout.Controls.Add(LblIndividualVerificationState, 6, 0)
        IndividualLayout.Controls.Add(IndividualAttachmentLayout, 0, 4)
    End Sub

    ''' <summary>
    ''' Lays out the campaign tab: message header, hidden advanced options, a wrapping command bar,
    ''' the recipient grid and a progress row, with the 8.0 rows between them as gaps.
    ''' </summary>
    Private Sub BuildBulkPage(resources As System.ComponentModel.ComponentResourceManager)
        ' Eight values for rows 0 to 7: header at row 0, advanced options at row 1 (given 0.0
        ' while hidden), commands at row 3, grid at row 5 (-1.0) and progress at row 7.
        ConfigureRoot(BulkLayout, "BulkLayout", New Single() {96.0F, 0.0F, 8.0F, 45.0F, 8.0F, -1.0F, 8.0F, 44.0F})
        ' Row 3 is switched to AutoSize after ConfigureRoot creates it, so the row can grow taller
        ' than 45 pixels when the command bar wraps onto more lines.
        BulkLayout.RowStyles(3).SizeType = System.Windows.Forms.SizeType.AutoSize
        TabBulkSend.Controls.Add(BulkLayout)

        ConfigureGroup(BulkTop, "BulkTop", "رسالة الحملة")
        BulkHeaderLayout.ColumnCount = 6
        ' Five absolute columns take 555 pixels (85+80+125+95+170), and the 100% column at index 1
        ' stretches with the form.
        BulkHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 85.0F))
        BulkHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        BulkHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0F))
        BulkHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 125.0F))
        BulkHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 95.0F))
        BulkHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170.0F))
        BulkHeaderLayout.Dock = DockStyle.Fill
        BulkHeaderLayout.RowCount = 2
        ' The two rows split the header height 55 to 45 between the message line and the
        ' attachment and account line.
        BulkHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0F))
        BulkHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0F))
        ConfigureCaption(LblBulkMessageCaption, "LblBulkMessageCaption", "نص الرسالة:")
        BulkMessage.Dock = DockStyle.Fill
        BulkMessage.Name = "BulkMessage"
        ConfigureCaption(LblBulkAttachmentCaption, "LblBulkAttachmentCaption", "المرفق:")
        ConfigureEditor(BulkAttachment, "BulkAttachment")
        BulkAttachment.Properties.Buttons.Clear()
        BulkAttachment.Properties.Buttons.AddRange(New EditorButton() {
            New EditorButton(ButtonPredefines.Ellipsis),
            New EditorButton(ButtonPredefines.Delete)})
        BulkAttachment.Properties.TextEditStyle = TextEditStyles.HideTextEditor
        ConfigureCaption(LblBulkAttachmentKindCaption, "LblBulkAttachmentKindCaption", "نوعه:")
        ConfigureCombo(CmbBulkAttachmentKind, "CmbBulkAttachmentKind")
        CmbBulkAttachmentKind.Properties.Items.AddRange(New Object() {"تلقائي", "صورة", "مستند"})
        ConfigureCaption(LblBulkAccountCaption, "LblBulkAccountCaption", "الحساب:")
        ConfigureEditor(TxtBulkAccountName, "TxtBulkAccountName")
        ' The account name is read-only, so the lookup button is the only way offered here to fill
        ' it.
        TxtBulkAccountName.Properties.ReadOnly = True
        ConfigureIconButton(BtnBulkAccountLookup, resources, "BtnBulkAccountLookup.ImageOptions.SvgImage", "BtnBulkAccountLookup", "اختيار حساب مرجعي للحملة")

        BulkHeaderLayout.Controls.Add(LblBulkMessageCaption, 0, 0)
        BulkHeaderLayout.Controls.Add(BulkMessage, 1, 0)
        ' A span of 5 runs the message editor from column 1 to the last column (5), across the
        ' width the second row splits among its attachment and account controls.
        BulkHeaderLayout.SetColumnSpan(BulkMessage, 5)
        BulkHeaderLayout.Controls.Add(LblBulkAttachmentCaption, 0, 1)
        BulkHeaderLayout.Controls.Add(BulkAttachment, 1, 1)
        BulkHeaderLayout.Controls.Add(LblBulkAttachmentKindCaption, 2, 1)
        BulkHeaderLayout.Controls.Add(CmbBulkAttachmentKind, 3, 1)
        BulkHeaderLayout.Controls.Add(LblBulkAccountCaption, 4, 1)
        BulkHeaderLayout.Controls.Add(TxtBulkAccountName, 5, 1)
        BtnBulkAccountLookup.Dock = DockStyle.Right
        BulkTop.Controls.Add(BulkHeaderLayout)
        ' Added after the Fill-docked layout, the button is further back in the z-order; WinForms
        ' docks from the back first, so the button claims the right edge and the layout fills what
        ' is left.
        BulkTop.Controls.Add(BtnBulkAccountLookup)
        BulkLayout.Controls.Add(BulkTop, 0, 0)

        ConfigureGroup(BulkAdvancedOptionsGroup, "BulkAdvancedOptionsGroup", "خيارات متقدمة")
        ' The group starts hidden with a fixed height of 82, and its row is given 0.0, so the page
        ' opens without the advanced options showing.
        BulkAdvancedOptionsGroup.Visible = False
        BulkAdvancedOptionsGroup.Height = 82
        ConfigureBulkOptions()
        BulkAdvancedOptionsGroup.Controls.Add(BulkOptionsLayout)
        BulkLayout.Controls.Add(BulkAdvancedOptionsGroup, 0, 1)

        BulkHeaderCommands.Dock = DockStyle.Fill
        BulkHeaderCommands.AutoSize = True
        BulkHeaderCommands.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' With RightToLeft.No set on the panel, this flow direction places the first added button
        ' (Import) at the right edge and each later one to its left.
        BulkHeaderCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        BulkHeaderCommands.Margin = New System.Windows.Forms.Padding(0)
        BulkHeaderCommands.MinimumSize = New System.Drawing.Size(0, 45)
        BulkHeaderCommands.Padding = New System.Windows.Forms.Padding(0)
        BulkHeaderCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        ' Wrapping, GrowAndShrink and a 45-pixel minimum height let the bar add lines on narrow
        ' windows without dropping below its original row height.
        BulkHeaderCommands.WrapContents = True
        AddCampaignText(BulkHeaderCommands, BtnImportRecipients, resources, "BtnImportRecipients.ImageOptions.SvgImage", "BtnImportRecipients", "استيراد", "استيراد CSV أو Excel")
        AddCampaignText(BulkHeaderCommands, BtnAddRecipient, resources, "BtnAddRecipient.ImageOptions.SvgImage", "BtnAddRecipient", "إضافة", "إضافة مستلم")
        AddCampaignText(BulkHeaderCommands, BtnRemoveRows, resources, "BtnRemoveRows.ImageOptions.SvgImage", "BtnRemoveRows", "إزالة", "إزالة المحدد")
        AddCampaignText(BulkHeaderCommands, BtnSelectAll, resources, "BtnSelectAll.ImageOptions.SvgImage", "BtnSelectAll", "تحديد الكل", "تحديد كل المستلمين")
        AddCampaignText(BulkHeaderCommands, BtnDeselectAll, resources, "SvgDeselectRecipients", "BtnDeselectAll", "إلغاء التحديد", "إلغاء تحديد الكل")
        AddCampaignText(BulkHeaderCommands, BtnVerifyRecipients, resources, "BtnVerifyRecipients.ImageOptions.SvgImage", "BtnVerifyRecipients", "تحقق", "التحقق المتتابع من الأرقام")
        AddCampaignText(BulkHeaderCommands, BtnExportRecipients, resources, "BtnExportRecipients.ImageOptions.SvgImage", "BtnExportRecipients", "تصدير", "تصدير القائمة الآمنة")
        AddCampaignText(BulkHeaderCommands, BtnToggleBulkAdvanced, resources, "BtnToggleBulkAdvanced.ImageOptions.SvgImage", "BtnToggleBulkAdvanced", "متقدم", "إظهار أو إخفاء الخيارات المتقدمة")
        BulkLayout.Controls.Add(BulkHeaderCommands, 0, 3)

        ConfigureGrid(BulkGrid, BulkView, "BulkGrid", "BulkView", False)
        BulkLayout.Controls.Add(BulkGrid, 0, 5)
        BulkProgressLayout.ColumnCount = 6
        BulkProgressLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        ' One 190-pixel column for the progress bar plus four 105-pixel count columns give 610
        ' fixed pixels, and the review label in column 0 takes the rest.
        BulkProgressLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190.0F))
        ' Index 0 through 3 adds four columns, which with the two above makes the six declared by
        ' ColumnCount.
        For index As Integer = 0 To 3
            BulkProgressLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 105.0F))
        Next
        BulkProgressLayout.Dock = DockStyle.Fill
        ConfigureValue(LblBulkReview, "LblBulkReview", "لم تبدأ حملة بعد.")
        BulkProgress.Dock = DockStyle.Fill
        ConfigureValue(LblBulkWaitingCount, "LblBulkWaitingCount", "قيد الانتظار: 0")
        ConfigureValue(LblBulkInProgressCount, "LblBulkInProgressCount", "قيد التنفيذ: 0")
        ConfigureValue(LblBulkProviderAcceptedCount, "LblBulkProviderAcceptedCount", "قبله المزود: 0")
        ConfigureValue(LblBulkNotCompletedCount, "LblBulkNotCompletedCount", "غير مكتملة: 0")
        BulkProgressLayout.Controls.Add(LblBulkReview, 0, 0)
        BulkProgressLayout.Controls.Add(BulkProgress, 1, 0)
        BulkProgressLayout.Controls.Add(LblBulkWaitingCount, 2, 0)
        BulkProgressLayout.Controls.Add(LblBulkInProgressCount, 3, 0)
        BulkProgressLayout.Controls.Add(LblBulkProviderAcceptedCount, 4, 0)
        BulkProgressLayout.Controls.Add(LblBulkNotCompletedCount, 5, 0)
        BulkLayout.Controls.Add(BulkProgressLayout, 0, 7)

        ' 1500 milliseconds is a 1.5-second interval; the timer is only configured here, not
        ' started.
        BatchRefreshTimer.Interval = 1500
    End Sub

    ''' <summary>
    ''' Builds the two-row grid of checkboxes, captions and spin editors that sits inside the
    ''' advanced-options group.
    ''' </summary>
    Private Sub ConfigureBulkOptions()
        BulkOptionsLayout.ColumnCount = 8

        ' Eight columns at 12.5% each total exactly 100%; row 0 fills columns 0 to 5 and row 1
        ' columns 0 to 6, so column 7 stays empty.
        For index As Integer = 0 To 7
            BulkOptionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.5F))
        Next

        BulkOptionsLayout.Dock = DockStyle.Fill
        BulkOptionsLayout.RowCount = 2
        BulkOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))
        BulkOptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0F))

        ChkBulkValidateNumbers.Properties.Caption = "تحقق من الأرقام"
        ChkBulkRetryDefiniteFailures.Properties.Caption = "أعد الفشل المؤكد"
        ChkBulkPeriodicPause.Properties.Caption = "توقف دوري"
        ' The min and max editors in each pair share the same last two arguments (0 and 3600 for
        ' delays, 1 and 86400 for pauses), while the first argument is lower for the min than for
        ' the max (5 and 6, then 30 and 45).
        ConfigureSpin(SpinDelayMinSeconds, "SpinDelayMinSeconds", 5D, 0D, 3600D)
        ConfigureSpin(SpinDelayMaxSeconds, "SpinDelayMaxSeconds", 6D, 0D, 3600D)
        ConfigureSpin(SpinPauseEveryCount, "SpinPauseEveryCount", 20D, 1D, 100000D)
        ConfigureSpin(SpinPauseMinSeconds, "SpinPauseMinSeconds", 30D, 1D, 86400D)
        ConfigureSpin(SpinPauseMaxSeconds, "SpinPauseMaxSeconds", 45D, 1D, 86400D)

        Dim labels As DevExpress.XtraEditors.LabelControl() = {
            LblDelayMinCaption, LblDelayMaxCaption, LblPauseEveryCaption, LblPauseMinCaption, LblPauseMaxCaption}
        Dim captions As String() = {"تأخير أدنى:", "تأخير أقصى:", "كل عدد:", "توقف أدنى:", "توقف أقصى:"}
        ' The loop runs over labels.Length and indexes captions with the same index, so both
        ' arrays must stay the same length; here both hold five entries, producing names
        ' BulkOptionCaption0 to BulkOptionCaption4.
        For index As Integer = 0 To labels.Length - 1
            ConfigureCaption(labels(index), "BulkOptionCaption" & index.ToString, captions(index))
        Next

        BulkOptionsLayout.Controls.Add(ChkBulkValidateNumbers, 0, 0)
        BulkOptionsLayout.Controls.Add(ChkBulkRetryDefiniteFailures, 1, 0)
        BulkOptionsLayout.Controls.Add(LblDelayMinCaption, 2, 0)
        BulkOptionsLayout.Controls.Add(SpinDelayMinSeconds, 3, 0)
        BulkOptionsLayout.Controls.Add(LblDelayMaxCaption, 4, 0)
        BulkOptionsLayout.Controls.Add(SpinDelayMaxSeconds, 5, 0)
        ' Row 1 groups the periodic-pause checkbox with its count and pause range, and row 0 holds
        ' the validation and retry checkboxes with the delay range.
        BulkOptionsLayout.Controls.Add(ChkBulkPeriodicPause, 0, 1)
        BulkOptionsLayout.Controls.Add(LblPauseEveryCaption, 1, 1)
        BulkOptionsLayout.Controls.Add(SpinPauseEveryCount, 2, 1)
        BulkOptionsLayout.Controls.Add(LblPauseMinCaption, 3, 1)
        BulkOptionsLayout.Controls.Add(SpinPauseMinSeconds, 4, 1)
        BulkOptionsLayout.Controls.Add(LblPauseMaxCaption, 5, 1)
        BulkOptionsLayout.Controls.Add(SpinPauseMaxSeconds, 6, 1)
    End Sub

End Class
