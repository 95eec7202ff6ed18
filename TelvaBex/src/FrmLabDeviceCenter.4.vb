' This partial form drives two features: a grid that maps device result codes to template fields,
' and an inbox of received device messages. For mapping, MapStateOf turns each code row into a
' state label, CodeStateStyle colours the state cell from that text, and a field pick copies the
' field's data into the row and marks it unsaved. The auto-map text builders turn a plan into a
' confirmation message of at most 30 change lines. In the inbox, filter controls go through
' ReloadInbox, and focus changes restart DetailTimer so detail queries run only once the cursor
' rests. The shared loading flag makes the handlers ignore events raised while it is set.
Imports ZaldaTor

Partial Public Class FrmLabDeviceCenter
	Inherits DevExpress.XtraEditors.XtraForm

	'Mapping state of a device code row; chemistry devices check the unit against the field's options.
	Private Shared Function MapStateOf(row As DataRow, chemistry As Boolean) As String
		' The checks run in a fixed order: inactive, then unlinked, then stale template. An
		' inactive row reports disabled even when it is also unlinked, and only active, linked
		' rows reach the unit checks.
		If row.IsNull("IsActive") OrElse
			Not Convert.ToBoolean(row("IsActive"), System.Globalization.CultureInfo.InvariantCulture) Then
			Return "معطّل"
		End If
		If row.IsNull("TemplateFieldID") Then Return "غير مربوط"
		' The IsStale column may be missing from the table; a missing column or a null value
		' counts as not stale.
		If row.Table.Columns.Contains("IsStale") AndAlso Not row.IsNull("IsStale") AndAlso
			Convert.ToBoolean(row("IsStale"), System.Globalization.CultureInfo.InvariantCulture) Then
			Return "قالب قديم"
		End If

		Dim deviceUnit = Convert.ToString(row("DeviceUnit"), System.Globalization.CultureInfo.InvariantCulture)
		Dim targetUnit = Convert.ToString(row("TargetUnit"), System.Globalization.CultureInfo.InvariantCulture)
		' A null factor is read as 1, meaning no scaling.
		Dim factor = If(row.IsNull("UnitFactor"), 1D,
			Convert.ToDecimal(row("UnitFactor"), System.Globalization.CultureInfo.InvariantCulture))

		' For chemistry rows, any factor other than 1 is accepted as mapped without a unit check.
		' With factor 1, MatchFieldUnit must find the device unit against the target unit or the
		' field options. A missing FieldOptions column gives an empty options string.
		If chemistry Then
			If factor <> 1D Then Return "مربوط"
			Dim options = If(row.Table.Columns.Contains("FieldOptions"),
				Convert.ToString(row("FieldOptions"), System.Globalization.CultureInfo.InvariantCulture), "")
			Return If(LabChemistryCatalog.MatchFieldUnit(targetUnit, options, deviceUnit) Is Nothing,
				"وحدة مختلفة", "مربوط")
		End If

		Dim code = LabAnalyzerCatalog.Find(Convert.ToString(row("DeviceCode"),
			System.Globalization.CultureInfo.InvariantCulture))
		Dim target = LabAnalyzerCatalog.NormalizeUnit(targetUnit)
		If code IsNot Nothing Then
			' A Percent-class code whose normalized target unit is empty or "1" is mapped, and its
			' factor is not checked.
			If code.UnitClass = "Percent" AndAlso (target.Length = 0 OrElse target = "1") Then Return "مربوط"
			' The catalog computes the expected factor. When it gives no value the units cannot be
			' converted. When it gives a value that differs from the stored one, the row asks for
			' the factor to be checked. For example, an expected 1000 against a stored 1 gives
			' "راجع المعامل".
			Dim expected = LabAnalyzerCatalog.UnitFactor(code, deviceUnit, targetUnit, Nothing)
			If Not expected.HasValue Then Return "وحدة مختلفة"
			If expected.Value <> factor Then Return "راجع المعامل"
			Return "مربوط"
		End If

		' For codes missing from the catalog, a row is flagged only when both units are filled in,
		' the factor is 1, and SameUnit says the units differ. A factor other than 1 passes as
		' mapped.
		If deviceUnit.Length > 0 AndAlso targetUnit.Length > 0 AndAlso factor = 1D AndAlso
			Not LabAnalyzerCatalog.SameUnit(deviceUnit, targetUnit) Then
			Return "راجع الوحدة"
		End If
		Return "مربوط"
	End Function


	Private Sub CodeStateStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) _
		Handles CodeView.RowCellStyle
		' Group and other non-data rows have negative handles and are skipped. Any text not
		' listed, including the disabled state, gets the disabled-text colour.
		If e.Column Is ColMapState AndAlso e.RowHandle >= 0 Then
			Dim tint As Color
			Select Case Convert.ToString(CodeView.GetRowCellValue(e.RowHandle, ColMapState),
				System.Globalization.CultureInfo.CurrentCulture)
				Case "مربوط"
					tint = VelratoWorkspaceThemeHelper.SuccessColor
				Case "غير مربوط", "راجع المعامل", "راجع الوحدة", "غير محفوظ"
					tint = VelratoWorkspaceThemeHelper.WarningColor
				Case "قالب قديم", "وحدة مختلفة"
					tint = VelratoWorkspaceThemeHelper.DangerColor
				Case Else
					tint = VelratoWorkspaceThemeHelper.DisabledTextColor
			End Select
			' The state colour goes through RowTint before it becomes the cell background.
			e.Appearance.BackColor = FrmLabWorklist.RowTint(tint)
			e.Appearance.Options.UseBackColor = True
		End If
	End Sub


	'Picking a field copies its unit, label, template and services into the code row.
	Private Sub CodeCellChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) _
		Handles CodeView.CellValueChanged
		' Only edits to the field column are handled, and none while loading is set.
		If loading OrElse e.Column IsNot ColField Then Return
		Dim row = CodeView.GetDataRow(e.RowHandle)
		If row Is Nothing Then Return

		Dim field As DataRow = Nothing
		Dim choices = TryCast(RepoField.DataSource, DataView)
		' The field is looked up in the table behind the lookup's view, so a field that the view
		' filters out is still found. A null, DBNull or unmatched choice leaves field as Nothing,
		' and the copied columns are cleared to empty strings.
		If choices IsNot Nothing AndAlso e.Value IsNot Nothing AndAlso Not Convert.IsDBNull(e.Value) Then
			field = choices.Table.Select("TemplateFieldID=" &
				Convert.ToInt64(e.Value, System.Globalization.CultureInfo.InvariantCulture).ToString(
				System.Globalization.CultureInfo.InvariantCulture)).FirstOrDefault()
		End If
		SetIfPresent(row, "TargetUnit", If(field Is Nothing, "", field("UnitLabel")))
		SetIfPresent(row, "FieldLabel", If(field Is Nothing, "", field("FieldLabel")))
		SetIfPresent(row, "TemplateTitle", If(field Is Nothing, "", field("TemplateTitle")))
		SetIfPresent(row, "Services", If(field Is Nothing, "", field("Items")))
		' FieldOptions is always cleared and the stored state is set to unsaved, which
		' CodeStateStyle shows in the warning colour.
		SetIfPresent(row, "FieldOptions", "")
		SetIfPresent(row, "MapState", "غير محفوظ")
	End Sub


	''' <summary>
	''' Optional columns that the table lacks are skipped silently, so one routine serves tables of
	''' different shapes.
	''' </summary>
	Private Shared Sub SetIfPresent(row As DataRow, column As String, value As Object)
		If row.Table.Columns.Contains(column) Then
			row(column) = value
		End If
	End Sub


	Private Sub ShowSettingsChanged(sender As Object, e As EventArgs) Handles ShowSettingsCheck.CheckedChanged
		ApplyCodeFilter()
	End Sub


	''' <summary>
	''' A template change rebinds the field choices from the table already loaded. Nothing happens
	''' while loading or before any choices are bound.
	''' </summary>
	Private Sub DeviceTemplateChanged(sender As Object, e As EventArgs) Handles DeviceTemplateSelector.EditValueChanged
		If loading Then Return
		Dim choices = TryCast(RepoField.DataSource, DataView)
		If choices IsNot Nothing Then
			BindFieldChoices(choices.Table)
		End If
	End Sub


	Private Sub SetCodesBusy(busy As Boolean)
		If busy Then
			' Any open cell edit is committed before editing is locked, so the typed value reaches
			' the row. Editing comes back only if canConfigure is set.
			CodeView.CloseEditor()
			CodeView.UpdateCurrentRow()
		End If
		CodeView.OptionsBehavior.Editable = canConfigure AndAlso Not busy
	End Sub


	Private Function StillSameInstrument(instrument As Long, summary As String) As Boolean
		' If the user has switched instruments since this work started, the status reports the
		' earlier instrument's summary and False is returned.
		If InstrumentID = instrument Then Return True
		SetStatus("تم الربط التلقائي للجهاز السابق: " & summary &
			" (اخترت جهازًا آخر؛ «إعادة معالجة» لم تُشغَّل).", False)
		Return False
	End Function


	'Confirmation text for an analyzer auto-map plan: the first 30 changes.
	Friend Shared Function AutoMapText(plan As LabAutoMapPlan) As String
		Dim lines As New List(Of String) From {"قالب الجهاز: " & plan.TemplateTitle, plan.Summary(), ""}
		' Only lines that change something are listed: Keep actions and lines that are already
		' mapped are left out.
		Dim changes = plan.Lines.Where(Function(line) line.Action <> "Keep" AndAlso Not line.AlreadyMapped).ToList()
		For Each change In changes.Take(30)
			Dim field = If(change.FieldLabel.Length > 0,
				change.FieldLabel & If(change.FieldUnit.Length > 0, " (" & change.FieldUnit & ")", ""), "")
			' The factor is shown only for Map and Create lines whose factor is not 1.
			Dim scaled = (change.Action = "Map" OrElse change.Action = "Create") AndAlso change.UnitFactor <> 1D
			lines.Add("• " & change.DeviceCode & " " & change.DeviceName & ": " & change.ActionText &
				If(field.Length > 0, " ← " & field, "") &
				If(scaled, "   × " & LabAnalyzerCatalog.FormatFactor(change.UnitFactor), "") &
				If(change.Note.Length > 0, "   — " & change.Note, ""))
		Next
		' For example, 45 changes show 30 lines plus one line saying there are 15 more.
		If changes.Count > 30 Then
			lines.Add("… و" & (changes.Count - 30).ToString(System.Globalization.CultureInfo.CurrentCulture) &
				" سطرًا آخر.")
		End If
		lines.Add("")
		lines.Add("حفظ هذا الربط؟")
		Return String.Join(Environment.NewLine, lines)
	End Function


	'Summary text for a chemistry auto-map plan, grouped by action; asks for confirmation when requested.
	Friend Shared Function ChemistryAutoMapText(plan As LabChemistryMapPlan, ask As Boolean) As String
		Dim lines As New List(Of String) From {
			"ربط تلقائي بأسماء التحاليل: كل تحليل يُربط بخدمته في قوالب القسم بوحدة الجهاز كما هي.",
			plan.Summary(), ""}
		' This order both filters and sorts: actions not in the array are dropped, and ties within
		' an action sort by device code, ignoring case.
		Dim order = {"Map", "AddUnit", "Create", "Disable", "Ambiguous", "NoService", "Manual"}
		Dim shown = plan.Lines.Where(Function(line) Array.IndexOf(order, line.Action) >= 0).
			OrderBy(Function(line) Array.IndexOf(order, line.Action)).
			ThenBy(Function(line) line.DeviceCode, StringComparer.OrdinalIgnoreCase).ToList()
		For Each change In shown.Take(30)
			' The field falls back to the analyte label. The target is "template / field", and the
			' field part is dropped when it equals the template title.
			Dim field = If(change.FieldLabel.Length > 0, change.FieldLabel, change.AnalyteLabel)
			Dim target = If(change.TemplateTitle.Length > 0,
				change.TemplateTitle & If(field.Length > 0 AndAlso field <> change.TemplateTitle, " / " & field, ""),
				field)
			' The arrow, the target unit and the decimal places appear only on lines that write;
			' decimals also need a value.
			lines.Add("• " & change.DeviceCode & " " & change.DeviceName & ": " & change.ActionText &
				If(change.IsWrite AndAlso target.Length > 0,
					" ← " & target & If(change.TargetUnit.Length > 0, " (" & change.TargetUnit & ")", ""), "") &
				If(Not change.IsWrite OrElse Not change.Decimals.HasValue, "",
					"، منازل " & change.Decimals.Value.ToString(System.Globalization.CultureInfo.CurrentCulture)) &
				If(change.Note.Length > 0, "   — " & change.Note, ""))
		Next
		If shown.Count > 30 Then
			lines.Add("… و" & (shown.Count - 30).ToString(System.Globalization.CultureInfo.CurrentCulture) &
				" سطرًا آخر.")
		End If
		Dim missing = plan.MissingReferences
		' At most 12 missing reference names are listed, followed by an ellipsis when there are
		' more.
		If missing.Count > 0 Then
			lines.Add("")
			lines.Add("بلا مدى مرجعي بوحدة الجهاز (تظهر بلا علم مرتفع/منخفض حتى يضيفه المشرف): " &
				String.Join("، ", missing.Take(12)) & If(missing.Count > 12, "…", ""))
		End If
		' ask decides whether the closing save question is added.
		If ask Then
			lines.Add("")
			lines.Add("حفظ هذا الربط؟")
		End If
		Return String.Join(Environment.NewLine, lines)
	End Function


	Private Sub AddCodeClicked(sender As Object, e As EventArgs) Handles BtnAddCode.Click
		' A new row needs the codes table of a chosen instrument.
		If codes Is Nothing Then
			SetStatus("اختر الجهاز أولاً.", True)
			Return
		End If
		Dim row = codes.NewRow()
		' The defaults give an active row with factor 1 and no TemplateFieldID, while the stored
		' state shows unsaved until it is saved.
		row("IDNumber") = 0L
		SetIfPresent(row, "MapState", "غير محفوظ")
		SetIfPresent(row, "IsSetting", False)
		row("DeviceCode") = ""
		row("DeviceName") = ""
		row("DeviceUnit") = ""
		row("TargetUnit") = ""
		row("TemplateTitle") = ""
		row("FieldLabel") = ""
		row("UnitFactor") = 1D
		row("IsActive") = True
		codes.Rows.Add(row)

		' The grid handle comes from the row's position in the default view, which may be sorted
		' or filtered. If the view filters the new row out, index stays -1 and nothing is focused.
		Dim index = -1
		For i = 0 To codes.DefaultView.Count - 1
			If codes.DefaultView(i).Row Is row Then
				index = i
				Exit For
			End If
		Next
		If index >= 0 Then
			Dim handle = CodeView.GetRowHandle(index)
			CodeView.FocusedRowHandle = handle
			CodeView.FocusedColumn = ColCode
			CodeView.ShowEditor()
		End If
	End Sub


	'Opens the new-field panel prefilled from the focused, still unmapped code.
	Private Sub AddFieldClicked(sender As Object, e As EventArgs) Handles BtnAddField.Click
		Dim row = CodeView.GetFocusedDataRow()
		' A focused row and a positive ClinicID are both required.
		If row Is Nothing OrElse ClinicID <= 0 Then
			SetStatus("اختر سطر الكود الذي تريد إنشاء حقل له.", True)
			Return
		End If
		' The pending edit is committed first, so a field picked just now counts as a link.
		CodeView.CloseEditor()
		CodeView.UpdateCurrentRow()
		If Not row.IsNull("TemplateFieldID") AndAlso
			Convert.ToInt64(row("TemplateFieldID"), System.Globalization.CultureInfo.InvariantCulture) > 0 Then
			SetStatus("هذا الكود مربوط بحقل بالفعل؛ اختر كودًا غير مربوط.", True)
			Return
		End If
		' Templates come from the device template selector; a null source means they have not
		' loaded yet.
		Dim templates = TryCast(DeviceTemplateSelector.Properties.DataSource, DataTable)
		If templates Is Nothing Then
			SetStatus("انتظر تحميل قوالب القسم ثم أعد المحاولة.", True)
			Return
		End If

		FieldTemplateSelector.Properties.DataSource = templates
		' Named families get no preset template. Otherwise the device template is used, or the
		' only template when there is exactly one, or nothing.
		Dim templateId = If(IsNamedFamily(family), 0L, EditorId(DeviceTemplateSelector))
		FieldTemplateSelector.EditValue = If(templateId > 0, CObj(templateId),
			If(templates.Rows.Count = 1, templates.Rows(0)("TemplateID"), Nothing))

		Dim deviceCode = Convert.ToString(row("DeviceCode"), System.Globalization.CultureInfo.InvariantCulture)
		Dim deviceName = Convert.ToString(row("DeviceName"), System.Globalization.CultureInfo.CurrentCulture).Trim()
		' Families with a resolver look up the analyte by device name, and the others look up the
		' catalog by code. The label prefers the catalog label, then the analyte label, then the
		' device name, then the trimmed code. The unit prefers the catalog's SilaUnit over the
		' device unit.
		Dim resolver = LabAnalyteResolver.ForFamily(family)
		Dim known As LabAnalyzerCode = If(resolver IsNot Nothing, Nothing, LabAnalyzerCatalog.Find(deviceCode))
		Dim analyte As LabChemistryAnalyte = If(resolver IsNot Nothing, resolver.Resolve.Invoke(deviceName), Nothing)
		FieldLabelEditor.Text = If(known IsNot Nothing, known.Label,
			If(analyte IsNot Nothing, analyte.Label, If(deviceName.Length > 0, deviceName, deviceCode.Trim())))
		FieldUnitEditor.Text = If(known IsNot Nothing, known.SilaUnit,
			Convert.ToString(row("DeviceUnit"), System.Globalization.CultureInfo.CurrentCulture).Trim())
		FieldExpectedEditor.Text = String.Empty
		FieldPanel.Visible = True
		FieldTemplateSelector.Focus()
		SetStatus("اختر القالب واسم الحقل ثم «إنشاء الحقل وربط الكود».", False)
	End Sub


	Private Sub CancelFieldClicked(sender As Object, e As EventArgs) Handles BtnCancelField.Click
		FieldPanel.Visible = False
	End Sub


	'Inbox status filter for the current master selection.
	Private Function SelectedStatusFilter() As String
		' Index 0 and any index not listed return an empty string.
		Select Case InboxStatus.SelectedIndex
			Case 1
				Return "Parsed"
			Case 2
				Return "Quarantine"
			Case 3
				Return "Applied"
			Case 4
				Return "QC"
			Case 5
				Return "Ignored"
			Case 6
				Return "Error"
			Case 7
				Return "Unrequested"
		End Select
		Return ""
	End Function


	'Service date range. Dates travel as UTC instants (the grid shows local time).
	Private Function InboxFromUtc() As Date?
		If InboxFrom.EditValue Is Nothing OrElse IsDBNull(InboxFrom.EditValue) Then Return Nothing
		' The start bound is local midnight of the chosen day, converted to UTC.
		Return DateTime.SpecifyKind(InboxFrom.DateTime.Date,
			DateTimeKind.Local).ToUniversalTime()
	End Function


	Private Function InboxToUtc() As Date?
		If InboxTo.EditValue Is Nothing OrElse IsDBNull(InboxTo.EditValue) Then Return Nothing
		' The end bound is local midnight of the following day. Choosing the 5th as the end covers
		' the whole of the 5th, up to the start of the 6th.
		Return DateTime.SpecifyKind(InboxTo.DateTime.Date.AddDays(1),
			DateTimeKind.Local).ToUniversalTime()
	End Function


	'Pure read; receive times come back in local time.
	Private Shared Function ReadInbox(cs As String, user As Long, instrumentId As Long,
		status As String, search As String, fromUtc As Date?, toUtc As Date?) As DataTable

		' At most 300 messages are requested.
		Dim messages = LabDeviceConfigurationService.ReadMessages(cs, user, instrumentId,
			status, search, fromUtc, toUtc, 300)

		For Each row As DataRow In messages.Rows
			If Not row.IsNull("ReceivedAt") Then
				' Stored times are tagged as UTC and then converted to local time for display.
				row("ReceivedAt") = DateTime.SpecifyKind(CDate(row("ReceivedAt")), DateTimeKind.Utc).ToLocalTime()
			End If
		Next

		' AcceptChanges stops the time conversion from counting as pending row edits.
		messages.AcceptChanges()
		Return messages
	End Function


	Private Sub ClearInbox()
		' loading makes MessageFocused ignore the focus changes that unbinding raises; Finally
		' resets it even if unbinding throws.
		loading = True
		Try
			MessageGrid.DataSource = Nothing
		Finally
			loading = False
		End Try
		MessageView.HideLoadingPanel()
		ClearDetails()
		ApplyMessageActions()
	End Sub

	'Inbox state only: makes in-flight detail queries stale and stops the debounce.
	Private Sub ClearDetails()
		Threading.Interlocked.Increment(detailVersion)
		Threading.Interlocked.Increment(rawVersion)
		DetailTimer.Stop()
		ResultView.HideLoadingPanel()
		ResultGrid.DataSource = Nothing
		RawMemo.Text = String.Empty
		' Resetting rawMessageId to 0 lets DetailTabChanged fetch the raw body again for whichever
		' message is focused next.
		rawMessageId = 0
		BtnFullRaw.Enabled = False
		RawInfo.Text = "يُعرض أول 20 ألف حرف من الرسالة؛ «النص كاملًا» يقرأ الباقي."
	End Sub


	'Debounces the detail load: the queries run once the cursor rests. Every new
	'request outdates the one in flight; clear=False keeps the stale values visible.
	Private Sub ScheduleDetails(clear As Boolean)
		' clear=True wipes the detail panel; otherwise only the version is bumped.
		If clear Then
			ClearDetails()
		Else
			Threading.Interlocked.Increment(detailVersion)
		End If
		' Stop followed by Start restarts the interval, so repeated focus moves keep delaying the
		' load and only the last one fires.
		DetailTimer.Stop()
		DetailTimer.Start()
	End Sub

	Private Sub DetailTimerTick(sender As Object, e As EventArgs) Handles DetailTimer.Tick
		' Stopping the timer on its tick makes it fire once for each schedule. IsLive decides
		' whether the load runs at all.
		DetailTimer.Stop()
		If IsLive() Then LoadDetailsAsync()
	End Sub

	'The raw tab fetches its body lazily: only when it is actually viewed.
	Private Sub DetailTabChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles _
		DetailTabs.SelectedPageChanged
		If e.Page Is RawPage AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
			Dim id = FocusedId(MessageView)
			' No fetch happens when the raw tab already holds this message's body.
			If id > 0 AndAlso id <> rawMessageId Then LoadRawAsync(id, False)
		End If
	End Sub

	Private Sub FullRawClicked(sender As Object, e As EventArgs) Handles BtnFullRaw.Click
		Dim id = FocusedId(MessageView)
		' The button passes True, unlike the lazy load from the tab, in line with RawInfo's note
		' that it reads the remaining text.
		If id > 0 Then LoadRawAsync(id, True)
	End Sub

	'Actions and hint follow the focused message and its status.
	Private Sub ApplyMessageActions()
		Dim message = CType(MessageView.GetFocusedDataRow(), DataRow)
		' With no focused message, both actions are disabled. The caption says the list is empty
		' only when an instrument is chosen, the grid is bound and it has no rows.
		If message Is Nothing Then
			BtnLinkSpecimen.Enabled = False
			BtnIgnoreMessage.Enabled = False
			DetailCaption.Text = If(InstrumentID > 0 AndAlso MessageGrid.DataSource IsNot Nothing AndAlso
				MessageView.DataRowCount = 0, "لا رسائل في هذه الفترة بهذا الفلتر.",
				"اختر رسالة لعرض قيمها ونصها الخام؛ الرسائل بلا عينة تُربط يدويًا برقم العينة.")
			DetailCaption.ToolTip = String.Empty
			Return
		End If

		Dim status = Convert.ToString(message("Status"), System.Globalization.CultureInfo.InvariantCulture)
		' Linking is allowed for Parsed, Quarantine, Ignored and Received; ignoring is allowed
		' only for Parsed and Quarantine.
		BtnLinkSpecimen.Enabled = status = "Parsed" OrElse status = "Quarantine" OrElse
			status = "Ignored" OrElse status = "Received"
		BtnIgnoreMessage.Enabled = status = "Parsed" OrElse status = "Quarantine"

		' RemoteIp, MessageType and MessageControlID are optional columns and default to empty.
		Dim remoteIp = If(message.Table.Columns.Contains("RemoteIp"),
			Convert.ToString(message("RemoteIp"), System.Globalization.CultureInfo.InvariantCulture),
			String.Empty)
		Dim messageType = If(message.Table.Columns.Contains("MessageType"),
			Convert.ToString(message("MessageType"), System.Globalization.CultureInfo.InvariantCulture), "")
		Dim receivedText = If(message.IsNull("ReceivedAt"), "",
			CDate(message("ReceivedAt")).ToString("yyyy-MM-dd HH:mm:ss",
			System.Globalization.CultureInfo.InvariantCulture))
		Dim sampleId = Convert.ToString(message("SampleID"), System.Globalization.CultureInfo.CurrentCulture)
		Dim controlId = If(message.Table.Columns.Contains("MessageControlID"),
			Convert.ToString(message("MessageControlID"), System.Globalization.CultureInfo.InvariantCulture),
			String.Empty)
		' Each value is wrapped with Ltr, and segments whose value is empty are left out of the
		' caption.
		DetailCaption.Text = (If(sampleId.Length > 0, "العينة " & Ltr(sampleId), "بلا رقم عينة")) &
			" | " & Ltr(receivedText) &
			$"{If(controlId.Length > 0, " | رسالة " & Ltr(controlId), "")}" &
			$"{If(messageType.Length > 0, " | " & Ltr(messageType), "")}" &
			$"{If(remoteIp.Length > 0, " | من " & Ltr(remoteIp), "")}"
		DetailCaption.ToolTip = Convert.ToString(message("ErrorText"), System.Globalization.CultureInfo.CurrentCulture)
	End Sub


	'Wraps a value in a left-to-right embedding so it reads correctly inside the
	'right-to-left caption.
	Private Shared Function Ltr(text As String) As String
		' U+202A starts a left-to-right embedding and U+202C pops it, so digits and Latin text
		' keep their order.
		Return ChrW(&H202A) & text & ChrW(&H202C)
	End Function


	'Focus moves load the details of the newly focused message.
	Private Sub MessageFocused(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) _
		Handles MessageView.FocusedRowChanged
		' Focus changes raised while loading are ignored.
		If loading Then Return
		ApplyMessageActions()
		If Not String.IsNullOrEmpty(ConnectionString) Then ScheduleDetails(True)
	End Sub


	'A filter change reloads now when the inbox tab is visible; otherwise the next
	'selection of the tab reloads it.
	Private Sub ReloadInbox()
		' When another tab is selected, inboxStale records that the inbox needs a reload.
		If Tabs.SelectedTabPage Is InboxPage Then
			LoadInboxAsync(False)
		Else
			inboxStale = True
		End If
	End Sub


	Private Sub InboxFilterChanged(sender As Object, e As EventArgs) _
		Handles InboxStatus.SelectedIndexChanged, InboxFrom.EditValueChanged,
		InboxTo.EditValueChanged
		' Changes are ignored while loading, before the form's handle exists, or when there is no
		' connection string.
		If loading OrElse Not IsHandleCreated OrElse String.IsNullOrEmpty(ConnectionString) Then Return
		ReloadInbox()
	End Sub


	Private Sub InboxSearchKey(sender As Object, e As KeyEventArgs) Handles InboxSearch.KeyDown
		If e.KeyCode <> Keys.Enter Then Return
		' Handled stops the Enter key from being processed further.
		e.Handled = True
		ReloadInbox()
	End Sub

	Private Sub InboxSearchButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
		Handles InboxSearch.ButtonClick
		' The clear button empties the search before reloading; any other button reloads with the
		' current text.
		If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Clear Then
			InboxSearch.Text = String.Empty
		End If
		ReloadInbox()
	End Sub

End Class
