' Loads the selected instrument's connection settings into the editors and relabels them depending
' on whether the device connects in or the program connects out to the device. It keeps a status
' chip and a fuller text report refreshed on a timer, either from the in-process listener or, when
' a service does the receiving, from the service status lines already read. It also reads device
' code mappings through Shared functions that take no form state, and only afterwards binds the
' result to the code grid and its filter. The shared loading flag is raised while editors are
' filled so that change handlers ignore programmatic updates.
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraTab
Imports ZaldaTor.Common

Partial Public Class FrmLabDeviceCenter
    Inherits XtraForm

    Private Sub LoadConnection()
        Dim row = InstrumentRow()
        ' Raised so that ConnectionModeChanged returns early while the selectors are set from the
        ' row; the Finally block clears it even if a conversion throws.
        loading = True
        Try
            Dim hasRow = row IsNot Nothing
            FamilySelector.Enabled = hasRow AndAlso canConfigure
            ' A missing row or missing column yields an empty family, and IndexOf then returns -1,
            ' so Math.Max falls back to the first choice. A stored "bc" is trimmed and upper-cased
            ' to "BC" before the lookup.
            Dim fm = If(row Is Nothing OrElse Not row.Table.Columns.Contains("DeviceFamily"), "",
                Convert.ToString(row("DeviceFamily"), CultureInfo.InvariantCulture).Trim.ToUpperInvariant)
            FamilySelector.SelectedIndex = Math.Max(0, Array.IndexOf(FamilyChoices, fm))
            ProtocolSelector.Enabled = hasRow AndAlso canConfigure
            PortEditor.Enabled = hasRow AndAlso canConfigure
            HostEditor.Enabled = hasRow AndAlso canConfigure
            DeviceIpEditor.Enabled = hasRow AndAlso canConfigure
            CharsetSelector.Enabled = hasRow AndAlso canConfigure
            ListeningCheck.Enabled = hasRow AndAlso canConfigure
            ' Testing only needs a row; every editor above also needs the canConfigure permission.
            BtnTestPort.Enabled = hasRow
            ' With no row, everything is cleared and receiving mode is chosen, and
            ' ApplyConnectionMode still runs so the captions match index 0.
            If row Is Nothing Then
                PortEditor.EditValue = Nothing
                HostEditor.Text = String.Empty
                DeviceIpEditor.Text = String.Empty
                ListeningCheck.Checked = False
                ProtocolSelector.SelectedIndex = 0
                ApplyConnectionMode()
                Return
            End If
            ' Only the exact, case-sensitive text "HL7-MLLP-CLIENT" selects outbound index 1; any
            ' other protocol value shows as receiving.
            ProtocolSelector.SelectedIndex = If(
                String.Equals(Convert.ToString(row("Protocol"), CultureInfo.InvariantCulture),
                "HL7-MLLP-CLIENT", StringComparison.Ordinal), 1, 0)
            Dim port = Convert.ToInt32(row("ListenPort"), CultureInfo.InvariantCulture)
            ' A port of zero or less is shown as empty so the editor's NullText hint appears
            ' instead of a 0.
            PortEditor.EditValue = If(port > 0, CObj(port), Nothing)
            HostEditor.Text = Convert.ToString(row("HostMachine"), CultureInfo.CurrentCulture)
            DeviceIpEditor.Text = Convert.ToString(row("DeviceIp"), CultureInfo.CurrentCulture)
            Dim charset = Convert.ToString(row("CharsetName"), CultureInfo.InvariantCulture)
            Dim charsetIndex = CharsetSelector.Properties.Items.IndexOf(charset)
            ' A charset that is not in the list falls back to the first item rather than leaving
            ' the selector empty.
            CharsetSelector.SelectedIndex = If(charsetIndex >= 0, charsetIndex, 0)
            ListeningCheck.Checked = Convert.ToBoolean(row("IsListening"), CultureInfo.InvariantCulture)
            ApplyConnectionMode()
        Finally
            loading = False
        End Try
    End Sub

    Private ReadOnly Property ConnectsToDevice() As Boolean
        Get
            ' 0 = الجهاز يأتي إلينا (الاستقبال) ، 1 = نحن نتصل بالجهاز
            Return ProtocolSelector.SelectedIndex = 1
        End Get
    End Property

    Private Function PortValue() As Integer
        ' Nothing and DBNull both count as 0, so callers can test for "no port" with a single
        ' comparison against zero.
        Return If(PortEditor.EditValue Is Nothing OrElse Convert.IsDBNull(PortEditor.EditValue), 0,
            Convert.ToInt32(PortEditor.EditValue, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>إعادة صياغة خيارات الاتصال حسب اتجاهها.</summary>
    Friend Sub ApplyConnectionMode()
        ' Only captions, hints, the test button text and the firewall button's enabled state
        ' change here; no stored value is touched, so both LoadConnection and the selector handler
        ' can call it.
        Dim outbound = ConnectsToDevice
        PortLabel.Text = If(outbound, "منفذ الجهاز :", "منفذ الاستقبال :")
        HostLabel.Text = If(outbound, "الكمبيوتر الذي يتصل :", "كمبيوتر الاستقبال :")
        DeviceIpLabel.Text = If(outbound, "عنوان الجهاز :", "عنوان الجهاز (اختياري) :")
        PortEditor.Properties.NullText = If(outbound, "BC-20: 5100", "مثال: 5101")
        DeviceIpEditor.Properties.NullValuePrompt =
            If(outbound, "كما يظهر في شاشة الجهاز، مثل 192.168.88.211", "للتوثيق فقط، مثل 192.168.1.20")
        BtnTestPort.Text = If(outbound, "فحص الاتصال بالجهاز", "فحص المنفذ")
        ' The tooltip repeats the caption, which changes with the direction.
        BtnTestPort.ToolTip = BtnTestPort.Text
        ' زرّ جدار الحماية لا يصلح إلا حين نقبل نحن الاتصال.
        BtnFirewall.Enabled = canConfigure AndAlso Not outbound AndAlso InstrumentRow() IsNot Nothing
        HostEditor.ToolTip =
            "يُستعمل فقط حين لا تعمل خدمات سيلا للشركة؛ مع الخدمة يستقبل الجهاز الرئيسي كل الأجهزة."
    End Sub

    Private Sub ConnectionModeChanged(sender As Object, e As EventArgs) Handles ProtocolSelector.SelectedIndexChanged
        ' Skipped during LoadConnection so that loading a row does not overwrite its saved port
        ' and host with defaults.
        If loading Then Return
        ApplyConnectionMode()
        ' Switching to outbound with no port fills in 5100. Switching back to receiving leaves
        ' whatever port is already there.
        If ConnectsToDevice AndAlso PortValue() <= 0 Then PortEditor.EditValue = 5100
        If String.IsNullOrWhiteSpace(HostEditor.Text) Then HostEditor.Text = LabDeviceListener.MachineName
    End Sub

    Private Sub HostButton(sender As Object, e As ButtonPressedEventArgs) Handles HostEditor.ButtonClick
        HostEditor.Text = LabDeviceListener.MachineName
    End Sub

    Private Sub NewInstrumentClicked(sender As Object, e As EventArgs) Handles BtnNewInstrument.Click
        ' Toggles the new-device group. When it opens, the connection tab is brought forward so
        ' the name editor can take focus.
        NewDeviceGroup.Visible = Not NewDeviceGroup.Visible
        If NewDeviceGroup.Visible Then
            Tabs.SelectedTabPage = ConnectionPage
            NewDeviceName.Focus()
        End If
    End Sub

    Private Sub CancelInstrumentClicked(sender As Object, e As EventArgs) Handles BtnCancelInstrument.Click
        NewDeviceGroup.Visible = False
    End Sub

    ''' <summary>أول منفذ فارغ داخل النطاق المحجوز لأجهزة سيلا.</summary>
    Private Function SuggestListenPort(Optional usedOnHost As IEnumerable(Of Integer) = Nothing) As Integer
        ' Ports passed in are combined with the ports of every other loaded instrument. The
        ' current InstrumentID is skipped so its own port still counts as free.
        Dim used = New HashSet(Of Integer)(If(usedOnHost, Enumerable.Empty(Of Integer)()))
        If instruments IsNot Nothing Then
            For Each row As DataRow In instruments.Rows
                If Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture) = InstrumentID Then Continue For
                used.Add(Convert.ToInt32(row("ListenPort"), CultureInfo.InvariantCulture))
            Next
        End If
        ' Scans 5101 to 5199 for the first unused port. For example, if 5101 and 5102 are taken,
        ' the result is 5103. The range excludes 5100.
        For port = 5101 To 5199
            If Not used.Contains(port) Then Return port
        Next
        ' When all 99 ports in the range are used, 5101 is returned anyway.
        Return 5101
    End Function

    ''' <summary>هل الجهاز من محللات BC-20 / BC-30؟</summary>
    Friend Shared Function IsServerAnalyzer(modelText As String) As Boolean
        ' Null becomes empty, and the text is upper-cased with spaces removed, so "bc 20" becomes
        ' "BC20". Matching is by substring, so any text containing one of the four tokens counts.
        Dim model = If(modelText, "").ToUpperInvariant().Replace(" ", "")
        Return model.Contains("BC-20") OrElse model.Contains("BC-30") OrElse
            model.Contains("BC20") OrElse model.Contains("BC30")
    End Function

    Private Sub UpdateLiveChip()
        ' The chip has three sources: no instrument selected, a service line for this row, or this
        ' machine's own listener entry. Grey is the starting tone.
        Dim row = InstrumentRow()
        Dim tone = VelratoWorkspaceThemeHelper.DisabledTextColor
        Dim said As String
        Dim detail = ""
        If row Is Nothing Then
            said = "اختر الجهاز"
        ElseIf ServiceReceives Then
            ' الحالة الحقيقية لخدمات سيلا تأتي من الجهاز الرئيسي الذي يديرها.
            Dim line = ServiceLineFor(row)
            ' The service line is read as a prefix, then ": ", then parts joined by " — ". The
            ' first part is the state, and a later part may carry the last message time.
            Dim separator = line.IndexOf(": ", StringComparison.Ordinal)
            Dim words = If(separator >= 0,
                line.Substring(separator + 2).Split(New String() {" — "}, StringSplitOptions.None),
                New String() {})
            Dim state = If(words.Length > 0, words(0).Trim(), "")
            ' The "last message" part is ignored when it ends with the "none" wording, so no time
            ' is shown for instruments that have never sent anything.
            Dim lastShown = words.FirstOrDefault(Function(part) part.StartsWith("آخر رسالة ", StringComparison.Ordinal) AndAlso
                Not part.EndsWith("لا يوجد", StringComparison.Ordinal))
            ' Takes five characters starting eight from the end. A part ending in "14:32:07"
            ' therefore gives "14:32", dropping the seconds.
            Dim lastText = If(lastShown IsNot Nothing AndAlso lastShown.Length >= 8,
                lastShown.Substring(lastShown.Length - 8, 5), "")
            said = "الجهاز الرئيسي «" & ServiceMachineText() & "» يستقبل" &
                If(state.Length > 0, ": " & state, "") &
                If(lastText.Length > 0, " — آخر رسالة " & lastText, "")
            ' The tone comes from the state's prefix: listening or connected is success, a
            ' duplicate port or failure is danger, and anything else is a warning.
            If state.StartsWith("يستمع", StringComparison.Ordinal) OrElse
               state.StartsWith("متصل بالجهاز", StringComparison.Ordinal) Then
                tone = VelratoWorkspaceThemeHelper.SuccessColor
            ElseIf state.StartsWith("منفذ مكرر", StringComparison.Ordinal) OrElse
                   state.StartsWith("تعذر", StringComparison.Ordinal) Then
                tone = VelratoWorkspaceThemeHelper.DangerColor
            Else
                tone = VelratoWorkspaceThemeHelper.WarningColor
            End If
            detail = LabDeviceListener.YieldReason
        Else
            ' Looks for this instrument in the local listener's snapshot. If there is no entry,
            ' this machine is not receiving for it, and the chip stays grey.
            Dim item = LabDeviceListener.Describe().FirstOrDefault(Function(s) s.InstrumentID = InstrumentID)
            If item Is Nothing Then
                said = "لا يستقبل من هذا الجهاز على " & LabDeviceListener.MachineName
            ElseIf item.ConnectsToDevice Then
                ' For outbound links, success requires the state to equal the connected text
                ' exactly; any other state shows as a warning.
                Dim connected = item.State = "متصل بالجهاز"
                said = item.State & " (" & item.DeviceAddress & ":" & item.Port.ToString(CultureInfo.InvariantCulture) & ")"
                tone = If(connected, VelratoWorkspaceThemeHelper.SuccessColor, VelratoWorkspaceThemeHelper.WarningColor)
            ElseIf item.State = "يستمع" Then
                ' A listening port turns green only once at least one connection is open. Until
                ' then it is shown as waiting.
                If item.Connections > 0 Then
                    said = "الجهاز متصل على المنفذ " & item.Port.ToString(CultureInfo.InvariantCulture)
                    tone = VelratoWorkspaceThemeHelper.SuccessColor
                Else
                    said = "يستمع على المنفذ " & item.Port.ToString(CultureInfo.InvariantCulture) & " — بانتظار الجهاز"
                    tone = VelratoWorkspaceThemeHelper.WarningColor
                End If
            Else
                said = item.State & " (منفذ " & item.Port.ToString(CultureInfo.InvariantCulture) & ")"
                tone = VelratoWorkspaceThemeHelper.DangerColor
            End If
            If item IsNot Nothing Then
                ' The local time is appended as HH:mm, while the full report shows full date and
                ' time.
                If item.LastMessageAt.HasValue Then
                    said &= " — آخر رسالة " & item.LastMessageAt.Value.ToString("HH:mm", CultureInfo.InvariantCulture)
                End If
                detail = item.Detail
            End If
        End If
        ListenerLabel.Text = said
        ' The detail is added to the tooltip on a new line only when it is non-empty.
        ListenerLabel.ToolTip = said & If(detail.Length > 0, Environment.NewLine & detail, "")
        ListenerLabel.Appearance.BackColor = FrmLabWorklist.RowTint(tone)
        ListenerLabel.Appearance.Options.UseBackColor = True
    End Sub

    Private Sub StatusTimerTick(sender As Object, e As EventArgs) Handles StatusTimer.Tick
        ' Ticks do nothing unless IsLive allows it.
        If Not IsLive() Then Return
        ' Service lines are re-read at most once every 15 seconds, based on the UTC time of the
        ' last read.
        If ServiceReceives AndAlso DateTime.UtcNow - serviceLinesUtc > TimeSpan.FromSeconds(15) Then LoadServiceLinesAsync()
        ' المؤشر يكفي ما لم يكن المستخدم أمام صفحة الاتصال.
        If Tabs.SelectedTabPage Is ConnectionPage Then
            UpdateListenerInfo()
        Else
            UpdateLiveChip()
        End If
    End Sub

    Private Sub UpdateListenerInfo()
        ' The chip is refreshed first, so the connection page shows both the chip and the full
        ' report.
        UpdateLiveChip()
        Dim statuses = LabDeviceListener.Describe()
        Dim row = InstrumentRow()
        Dim info As New System.Text.StringBuilder()
        info.AppendLine("هذا الكمبيوتر: " & LabDeviceListener.MachineName)
        ' Shows an ellipsis until the address list has been filled.
        info.AppendLine("عناوين IP لهذا الكمبيوتر: " & If(addresses Is Nothing, "…", String.Join(" ، ", addresses)))
        info.AppendLine(LabDeviceListener.LastState)
        For Each item In statuses
            info.AppendLine("• " & item.InstrumentName & " — " &
                If(item.ConnectsToDevice, "يتصل بـ " & item.DeviceAddress & ":", "منفذ ") &
                item.Port.ToString(CultureInfo.InvariantCulture) & ": " & item.State &
                If(item.Detail.Length > 0, " — " & item.Detail, "") &
                If(item.LastMessageAt.HasValue, " — آخر رسالة " & item.LastMessageAt.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "") &
                " — رسائل هذه الجلسة: " & item.MessagesReceived.ToString(CultureInfo.CurrentCulture))
        Next
        If ServiceReceives Then
            info.AppendLine()
            info.AppendLine("الجهاز الرئيسي «" & ServiceMachineText() & "» عبر خدمات سيلا — آخر قراءة " &
                If(serviceLinesUtc = Nothing, "…", serviceLinesUtc.ToLocalTime().ToString("HH:mm:ss", CultureInfo.InvariantCulture)) & ":")
            If serviceLines.Count = 0 Then
                info.AppendLine("لم تُنشر حالة أجهزة المختبر من الخدمة بعد (حتى دقيقة).")
            Else
                For Each line In serviceLines
                    info.AppendLine(line.Trim())
                Next
            End If
        End If
        If row IsNot Nothing Then
            info.AppendLine()
            ' The stored time is marked as UTC before ToLocalTime, so the shown value is converted
            ' to this machine's zone.
            info.AppendLine("آخر رسالة محفوظة من هذا الجهاز: " & If(row.IsNull("LastMessageAt"), "لم تصل رسالة بعد",
                DateTime.SpecifyKind(CDate(row("LastMessageAt")), DateTimeKind.Utc).ToLocalTime().ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)))
            info.Append("قيم بانتظار المراجعة: " & Convert.ToString(row("PendingCount"), CultureInfo.CurrentCulture) &
                        " | رسائل تحتاج تدخلاً (7 أيام): " & Convert.ToString(row("QuarantineCount"), CultureInfo.CurrentCulture))
        End If
        Dim shownText = info.ToString()
        ' The memo is assigned only when the report text differs from the last one shown, so
        ' identical ticks leave the control untouched.
        If Not String.Equals(shownText, liveText, StringComparison.Ordinal) Then
            liveText = shownText
            LiveMemo.Text = shownText
        End If
    End Sub

    Private Shared Function ReadCodeData(cs As String, user As Long, clinicId As Long, instrumentId As Long, codeFamily As String) As CodeData
        ' Shared and bound only to its arguments, so it reads the database separately from
        ' BindCodes, which applies the result to the form.
        Dim data As New CodeData()
        data.Templates = LabDeviceConfigurationService.ReadTemplateChoices(cs, user, clinicId)
        ' A template is suggested only when the family is not a named family. For named families,
        ' Suggested keeps its default.
        If Not IsNamedFamily(codeFamily) Then
            Dim suggested = LabDeviceConfigurationService.SuggestDeviceTemplate(cs, user, instrumentId)
            ' When the service has no suggestion and the family is FamilyBc, the first template
            ' whose title or items mention CBC, "BLOOD COUNT" or the Arabic blood-count wording is
            ' used instead.
            If suggested <= 0 AndAlso codeFamily = FamilyBc Then
                Dim cbc = data.Templates.AsEnumerable().FirstOrDefault(
                    Function(template)
                        Dim source = (Convert.ToString(template("TemplateTitle"), CultureInfo.CurrentCulture) & " " &
                                      Convert.ToString(template("Items"), CultureInfo.CurrentCulture)).ToUpperInvariant()
                        Return source.Contains("CBC") OrElse source.Contains("BLOOD COUNT") OrElse source.Contains("صورة دم")
                    End Function)
                If cbc IsNot Nothing Then suggested = Convert.ToInt64(cbc("TemplateID"), CultureInfo.InvariantCulture)
            End If
            data.Suggested = suggested
        End If
        data.Choices = LabDeviceConfigurationService.ReadFieldChoices(cs, user, clinicId)
        data.Codes = LabDeviceConfigurationService.ReadCodeMaps(cs, user, instrumentId)
        ' The catalog for the family may be Nothing, in which case PrepareCodes skips unit display
        ' and name-based setting detection.
        PrepareCodes(data.Codes, data.Choices, LabAnalyteResolver.ForFamily(codeFamily))
        Return data
    End Function

    Private Shared Sub PrepareCodes(table As DataTable, choices As DataTable, catalog As LabAnalyteResolver)
        Dim canonical = catalog IsNot Nothing
        ' Derived columns are added only if missing, so the same table can be prepared again.
        If Not table.Columns.Contains("MapState") Then table.Columns.Add("MapState", GetType(String))
        If Not table.Columns.Contains("IsSetting") Then table.Columns.Add("IsSetting", GetType(Boolean))
        If Not table.Columns.Contains("Services") Then table.Columns.Add("Services", GetType(String))
        ' Maps each TemplateFieldID to its Items text. A later duplicate id overwrites the earlier
        ' one.
        Dim labels As New Dictionary(Of Long, String)()
        If choices IsNot Nothing Then
            For Each choice As DataRow In choices.Rows
                labels(Convert.ToInt64(choice("TemplateFieldID"), CultureInfo.InvariantCulture)) =
                    Convert.ToString(choice("Items"), CultureInfo.CurrentCulture)
            Next
        End If
        For Each row As DataRow In table.Rows
            ' A field id of 0 is turned into DBNull, so every later check for an unmapped row only
            ' needs IsNull.
            If Convert.ToInt64(row("TemplateFieldID"), CultureInfo.InvariantCulture) = 0 Then
                row("TemplateFieldID") = DBNull.Value
            End If
            If Not row.IsNull("LastSeenAt") Then
                ' LastSeenAt is stored as UTC and converted to local time for display.
                row("LastSeenAt") = DateTime.SpecifyKind(CDate(row("LastSeenAt")), DateTimeKind.Utc).ToLocalTime()
            End If
            Dim service As String = Nothing
            Dim serviceFieldId = If(row.IsNull("TemplateFieldID"), 0L,
                Convert.ToInt64(row("TemplateFieldID"), CultureInfo.InvariantCulture))
            ' Services stays empty for unmapped rows and for ids that have no choice row.
            row("Services") = If(serviceFieldId > 0 AndAlso labels.TryGetValue(serviceFieldId, service), service, "")
            If canonical Then ShowDeviceUnit(row)
            row("MapState") = MapStateOf(row, canonical)
            ' أسطر الإعداد التي ليست نتائج تُعلَّم لتُخفى من القائمة.
            Dim code = Convert.ToString(row("DeviceCode"), CultureInfo.InvariantCulture)
            Dim deviceName = Convert.ToString(row("DeviceName"), CultureInfo.CurrentCulture)
            ' A row is flagged as a setting only when it is unmapped, inactive, and either its
            ' code or, with a catalog, its device name is classed as non-result.
            row("IsSetting") = row.IsNull("TemplateFieldID") AndAlso
                Not Convert.ToBoolean(row("IsActive"), CultureInfo.InvariantCulture) AndAlso
                (LabAnalyzerCatalog.IsNonResultCode(code, "", "") OrElse
                 (canonical AndAlso catalog.IsNonResultName.Invoke(deviceName)))
        Next
        ' Accepting changes marks all these derived edits as unchanged, so they do not show up as
        ' pending changes to the codes.
        table.AcceptChanges()
    End Sub

    ''' <summary>عرض عمود المحلل بوحدته المقاسة المعتمدة لا بالوحدة القياسية.</summary>
    Private Shared Sub ShowDeviceUnit(row As DataRow)
        ' Applies only to mapped rows in tables that carry FieldOptions.
        If row.IsNull("TemplateFieldID") OrElse Not row.Table.Columns.Contains("FieldOptions") Then Return
        Dim factor = If(row.IsNull("UnitFactor"), 1D,
            Convert.ToDecimal(row("UnitFactor"), CultureInfo.InvariantCulture))
        ' A factor other than 1 means values are converted, so the target unit is kept. For
        ' example, a factor of 1000 leaves TargetUnit as it is.
        If factor <> 1D Then Return
        Dim deviceUnit = LabChemistryCatalog.MatchFieldUnit(
            Convert.ToString(row("TargetUnit"), CultureInfo.InvariantCulture),
            Convert.ToString(row("FieldOptions"), CultureInfo.InvariantCulture),
            Convert.ToString(row("DeviceUnit"), CultureInfo.InvariantCulture))
        ' TargetUnit is replaced only when MatchFieldUnit finds a unit; otherwise the stored unit
        ' stays.
        If Not String.IsNullOrEmpty(deviceUnit) Then row("TargetUnit") = deviceUnit
    End Sub

    Private Sub BindCodes(data As CodeData, focused As Long, top As Integer)
        ' Set so that editor change handlers ignore the programmatic rebinding below.
        loading = True
        Try
            If data Is Nothing Then
                codes = Nothing
                CodeGrid.DataSource = Nothing
                DeviceTemplateSelector.Properties.DataSource = Nothing
                DeviceTemplateSelector.EditValue = Nothing
                RepoField.DataSource = Nothing
                Return
            End If
            Dim selected = EditorId(DeviceTemplateSelector)
            DeviceTemplateSelector.Properties.DataSource = data.Templates
            ' A template already chosen by the user takes priority over the suggestion.
            Dim shown = If(selected > 0, selected, data.Suggested)
            ' A candidate id that is not among the loaded templates is dropped, so the selector is
            ' left empty rather than pointing at an unknown template.
            If shown > 0 AndAlso data.Templates.Select("TemplateID=" &
                shown.ToString(CultureInfo.InvariantCulture)).Length = 0 Then shown = 0
            DeviceTemplateSelector.EditValue = If(shown > 0, CObj(shown), Nothing)
            BindFieldChoices(data.Choices)
            ' The filter is applied before the grid receives the table, and both happen inside one
            ' data update.
            CodeView.BeginDataUpdate()
            Try
                codes = data.Codes
                ApplyCodeFilter()
                CodeGrid.DataSource = codes
            Finally
                CodeView.EndDataUpdate()
            End Try
            RestoreFocus(CodeView, focused, top)
            ' If filtering by the initial item fields leaves no rows, that filter is dropped and
            ' the full list is shown. Otherwise, with no focus to restore, the first row is
            ' focused.
            If initialItemFieldIds IsNot Nothing Then
                If CodeView.DataRowCount = 0 Then
                    initialItemFieldIds = Nothing
                    ApplyCodeFilter()
                ElseIf focused <= 0 AndAlso CodeView.DataRowCount > 0 Then
                    CodeView.FocusedRowHandle = 0
                End If
            End If
        Finally
            loading = False
        End Try
    End Sub

    ''' <summary>حقول القوالب المختارة.</summary>
    Private Shared Function FieldIdsOfTemplates(choices As DataTable, templates As List(Of Long)) As List(Of Long)
        Dim ids As New List(Of Long)()
        ' Returns an empty list when there are no choices or templates, or when either id column
        ' is missing.
        If choices Is Nothing OrElse templates Is Nothing OrElse templates.Count = 0 OrElse
           Not choices.Columns.Contains("TemplateID") OrElse Not choices.Columns.Contains("TemplateFieldID") Then Return ids
        Dim wanted As New HashSet(Of Long)(templates)
        For Each choice As DataRow In choices.Rows
            If wanted.Contains(Convert.ToInt64(choice("TemplateID"), CultureInfo.InvariantCulture)) Then
                ids.Add(Convert.ToInt64(choice("TemplateFieldID"), CultureInfo.InvariantCulture))
            End If
        Next
        Return ids
    End Function

    Private Sub BindFieldChoices(choices As DataTable)
        If choices Is Nothing Then
            RepoField.DataSource = Nothing
            Return
        End If
        ' الحقول التابعة للقالب المختار أولًا: هي أقرب للتوصية من حقول القوالب الأخرى.
        If Not choices.Columns.Contains("Rank") Then choices.Columns.Add("Rank", GetType(Integer))
        Dim current = EditorId(DeviceTemplateSelector)
        For Each choice As DataRow In choices.Rows
            choice("Rank") = If(Convert.ToInt64(choice("TemplateID"), CultureInfo.InvariantCulture) = current, 0, 1)
        Next
        ' Sorting puts fields of the current template first (rank 0), then by template title and
        ' display order. The grid editor binds to the sorted DefaultView.
        choices.DefaultView.Sort = "Rank,TemplateTitle,DisplayOrder"
        RepoField.DataSource = choices.DefaultView
    End Sub

    Private Sub ApplyCodeFilter()
        If codes Is Nothing Then Return
        ' Setting rows are hidden unless the check is ticked. IS NULL keeps rows whose flag was
        ' never set.
        Dim filter = If(ShowSettingsCheck.Checked, String.Empty,
            "IsSetting = False OR IsSetting IS NULL")
        If initialItemFieldIds IsNot Nothing AndAlso initialItemFieldIds.Count > 0 Then
            ' For example, ids {12, 15} with settings hidden give "(IsSetting = False OR IsSetting
            ' IS NULL) AND TemplateFieldID IN (12,15)".
            Dim byItem = "TemplateFieldID IN (" & String.Join(",", initialItemFieldIds) & ")"
            filter = If(filter.Length = 0, byItem, "(" & filter & ") AND " & byItem)
        End If
        codes.DefaultView.RowFilter = filter
    End Sub

End Class
