' Builds the connection-status tab as one scroll container holding a top-docked table with four
' rows: the live status group, a session row that puts the QR group beside the session editors, an
' advanced toggle button, and the advanced group. The QR group, its retry button and progress bar,
' the advanced toggle and the advanced group all start hidden, so other code must show them. The
' QR timer gets its interval here but is not started, and each control is placed into a parent
' only after its own settings are made.
Partial Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BuildConnectionPage(resources As System.ComponentModel.ComponentResourceManager)
        ConnectionScroll.Dock = System.Windows.Forms.DockStyle.Fill
        ConnectionScroll.Name = "ConnectionScroll"
        TabConnectionStatus.Controls.Add(ConnectionScroll)

        ConfigureAutoTable(ConnectionLayout, "ConnectionLayout", 4)
        ' Docking Top rather than Fill lets the layout take the height of its own rows instead of
        ' being squeezed to the tab's height inside ConnectionScroll.
        ConnectionLayout.Dock = System.Windows.Forms.DockStyle.Top
        ConnectionLayout.Padding = New System.Windows.Forms.Padding(12)
        ConnectionScroll.Controls.Add(ConnectionLayout)

        ConfigureGroup(ConnectionStatusGroup, "ConnectionStatusGroup", "حالة الاتصال")
        ConnectionStatusGroup.MinimumSize = New System.Drawing.Size(0, 132)
        ConnectionStatusGroup.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)

        ' The loop adds three pairs of a fixed 110-pixel caption column and a 33.333% value
        ' column. That makes six columns in all, so the captions keep their width while the three
        ' value columns share what remains equally.
        ConnectionStatusLayout.ColumnCount = 6
        For index As Integer = 0 To 2
            ConnectionStatusLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
            ConnectionStatusLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333!))
        Next
        ConnectionStatusLayout.Dock = System.Windows.Forms.DockStyle.Fill
        ConnectionStatusLayout.Name = "ConnectionStatusLayout"
        ConnectionStatusLayout.RowCount = 2
        ' Row 0 is a fixed 34 pixels for the caption and value line, and row 1 takes all remaining
        ' height for the wrapping guidance text.
        ConnectionStatusLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ConnectionStatusLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))

        ConfigurePairCaption(LblConnectedNumberCaption, "LblConnectedNumberCaption", "الرقم المتصل:")
        ConfigureValue(LblConnectedNumber, "LblConnectedNumber", "—")
        ' The phone number and timestamp are left-to-right text on an Arabic form. RightToLeft.No
        ' keeps their digits in order, and Far alignment pushes them to the far edge of their
        ' cells.
        LblConnectedNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        LblConnectedNumber.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ConfigurePairCaption(LblSessionStateCaption, "LblSessionStateCaption", "حالة الجلسة:")
        ConfigureValue(LblSessionState, "LblSessionState", "—")
        ConfigurePairCaption(LblLastRefreshCaption, "LblLastRefreshCaption", "آخر تحديث:")
        ConfigureValue(LblLastRefresh, "LblLastRefresh", "—")
        LblLastRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
        LblLastRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ConfigureValue(LblConnectionGuidance, "LblConnectionGuidance", "جارٍ قراءة حالة الاتصال...")
        LblConnectionGuidance.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        LblConnectionGuidance.Appearance.Options.UseFont = True
        LblConnectionGuidance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap

        ConnectionStatusLayout.Controls.Add(LblConnectedNumberCaption, 0, 0)
        ConnectionStatusLayout.Controls.Add(LblConnectedNumber, 1, 0)
        ConnectionStatusLayout.Controls.Add(LblSessionStateCaption, 2, 0)
        ConnectionStatusLayout.Controls.Add(LblSessionState, 3, 0)
        ConnectionStatusLayout.Controls.Add(LblLastRefreshCaption, 4, 0)
        ConnectionStatusLayout.Controls.Add(LblLastRefresh, 5, 0)
        ConnectionStatusLayout.Controls.Add(LblConnectionGuidance, 0, 1)
        ' Spanning all six columns lets the guidance message wrap across the full width of row 1.
        ConnectionStatusLayout.SetColumnSpan(LblConnectionGuidance, 6)
        ConnectionStatusGroup.Controls.Add(ConnectionStatusLayout)
        ConnectionLayout.Controls.Add(ConnectionStatusGroup, 0, 0)

        ' Column 0 auto-sizes to the QR group, and column 1 takes the remaining percentage for the
        ' session group. While QrGroup is hidden, the auto-size column has no visible content, so
        ' the session group can use the full width.
        SessionRow.ColumnCount = 2
        SessionRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        SessionRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        SessionRow.RowCount = 1
        SessionRow.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        SessionRow.AutoSize = True
        SessionRow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        SessionRow.Dock = System.Windows.Forms.DockStyle.Fill
        SessionRow.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        SessionRow.Name = "SessionRow"

        ConfigureGroup(SessionGroup, "SessionGroup", "الجلسة")
        SessionGroup.MinimumSize = New System.Drawing.Size(0, 150)
        SessionGroup.Margin = New System.Windows.Forms.Padding(0)
        ' These are three row heights for SessionLayout, and the third row holds LblSessionNote.
        ConfigurePairTable(SessionLayout, "SessionLayout", New Single() {34.0!, 34.0!, -1.0!})
        ConfigureEditor(TxtSessionName, "TxtSessionName")
        ConfigureEditor(TxtPhone, "TxtPhone")
        TxtPhone.RightToLeft = System.Windows.Forms.RightToLeft.No
        ConfigureEditor(TxtExistingSession, "TxtExistingSession")
        TxtExistingSession.RightToLeft = System.Windows.Forms.RightToLeft.No
        TxtExistingSession.Properties.NullValuePrompt = "الصق مفتاح الجلسة أو رابطها من موقع واتساب"
        TxtExistingSession.Properties.NullValuePromptShowForEmptyValue = True
        ' Caps a pasted session key or link at 2048 characters.
        TxtExistingSession.Properties.MaxLength = 2048

        AddPair(SessionLayout, LblSessionNameCaption, "اسم الجلسة:", TxtSessionName, 0, 0)
        ' The pairs start at columns 0 and 2 on row 0, so the table is caption, editor, caption,
        ' editor.
        AddPair(SessionLayout, LblPhoneCaption, "رقم الهاتف:", TxtPhone, 2, 0)
        AddPair(SessionLayout, LblExistingSessionCaption, "جلسة موجودة:", TxtExistingSession, 0, 1)
        ' Starting at column 1, a span of 3 stretches the existing-session editor across the
        ' remaining columns of row 1.
        SessionLayout.SetColumnSpan(TxtExistingSession, 3)
        ConfigureValue(LblSessionNote, "LblSessionNote", String.Empty)
        LblSessionNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblSessionNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        SessionLayout.Controls.Add(LblSessionNote, 0, 2)
        ' The note spans all four columns of row 2, and top alignment keeps wrapped text starting
        ' at the top.
        SessionLayout.SetColumnSpan(LblSessionNote, 4)
        SessionGroup.Controls.Add(SessionLayout)
        SessionRow.Controls.Add(SessionGroup, 1, 0)

        ConfigureGroup(QrGroup, "QrGroup", "رمز الربط QR")
        QrGroup.MinimumSize = New System.Drawing.Size(360, 340)
        QrGroup.Size = New System.Drawing.Size(360, 340)
        QrGroup.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        ' When shown, the QR group's 360 by 340 minimum sets the width of SessionRow's auto-size
        ' column.
        QrGroup.Visible = False

        ' The picture goes in row 0, the state label in row 1 and the retry and progress strip in
        ' row 2.
        ConfigureTable(QrLayout, "QrLayout", New Single() {-1.0!, 42.0!, 41.0!})
        QrPicture.Dock = System.Windows.Forms.DockStyle.Fill
        QrPicture.Name = "QrPicture"
        QrPicture.Properties.AllowFocused = False
        QrPicture.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        QrPicture.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ConfigureValue(LblQrState, "LblQrState", "امسح الرمز من تطبيق واتساب.")
        LblQrState.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        QrStatusLayout.Dock = System.Windows.Forms.DockStyle.Fill
        ' In a right-to-left flow without wrapping, the retry button is added first and so sits at
        ' the right edge, with the progress bar to its left on the same line.
        QrStatusLayout.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        QrStatusLayout.WrapContents = False
        QrProgress.Size = New System.Drawing.Size(150, 18)
        QrProgress.Visible = False
        ConfigureTextButton(BtnRetryQr, resources, "BtnRetryQr.ImageOptions.SvgImage", "BtnRetryQr", "طلب رمز جديد", "إعادة طلب رمز الربط")
        BtnRetryQr.Visible = False
        QrStatusLayout.Controls.Add(BtnRetryQr)
        QrStatusLayout.Controls.Add(QrProgress)
        QrLayout.Controls.Add(QrPicture, 0, 0)
        QrLayout.Controls.Add(LblQrState, 0, 1)
        QrLayout.Controls.Add(QrStatusLayout, 0, 2)
        QrGroup.Controls.Add(QrLayout)
        SessionRow.Controls.Add(QrGroup, 0, 0)
        ConnectionLayout.Controls.Add(SessionRow, 0, 1)

        ' Sets a 1.5-second tick for polling QR status, but this method never enables the timer.
        QrStatusTimer.Interval = 1500

        ConfigureTextButton(BtnToggleAdvanced, resources, "BtnToggleAdvanced.ImageOptions.SvgImage", "BtnToggleAdvanced", "متقدم", "إظهار أو إخفاء الإعدادات المتقدمة للجلسة (للمسؤول)")
        ' Left anchoring keeps the button at its natural size at the left of its row instead of
        ' stretching it.
        BtnToggleAdvanced.Anchor = System.Windows.Forms.AnchorStyles.Left
        BtnToggleAdvanced.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        BtnToggleAdvanced.Visible = False
        ConnectionLayout.Controls.Add(BtnToggleAdvanced, 0, 2)

        ConfigureGroup(AdvancedGroup, "AdvancedGroup", "متقدم — للمسؤول فقط")
        ' The 430-pixel minimum height gives AdvancedTabs room inside the advanced group once it
        ' is made visible.
        AdvancedGroup.MinimumSize = New System.Drawing.Size(0, 430)
        AdvancedGroup.Visible = False
        AdvancedGroup.Controls.Add(AdvancedTabs)
        ConnectionLayout.Controls.Add(AdvancedGroup, 0, 3)
    End Sub
End Class
