' Manages a lab device's code-to-field mappings and its message inbox. It saves added or changed
' mapping rows, reloads the mappings, and creates a template field linked to the focused code. It
' also loads the inbox messages into a grid. Each handler copies form values such as the
' connection string, user and instrument into locals before awaiting, then calls IsLive() after
' the await before touching controls. The codes table, canConfigure, codesStale, inboxVersion,
' inboxStale and loading are shared with the rest of the form.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

#Region "أكواد الجهاز — تعيين يحفظ وينشأ حقلاً مطابقاً"

    ''' <summary>
    ''' Converts every Added or Modified row into an edit. A null TemplateFieldID becomes 0, a null
    ''' UnitFactor becomes 1, a null DecimalPlaces stays Nothing, and a null IsActive becomes False.
    ''' </summary>
    Private Async Sub SaveCodesClicked(sender As Object, e As EventArgs) Handles BtnSaveCodes.Click
        If codes Is Nothing Then Return
        ' Commits the cell being edited into its DataRow, so the last typed value is reflected in
        ' RowState and is not skipped below.
        CodeView.CloseEditor()
        CodeView.UpdateCurrentRow()

        Dim edits As New List(Of LabDeviceCodeMapEdit)
        For Each dr As DataRow In codes.Rows
            ' Unchanged and Deleted rows are not sent, so deleting a row in the grid is not
            ' persisted by this handler.
            If dr.RowState <> DataRowState.Added AndAlso dr.RowState <> DataRowState.Modified Then Continue For
            edits.Add(New LabDeviceCodeMapEdit With {
                .ID = Convert.ToInt64(dr("IDNumber"), Globalization.CultureInfo.InvariantCulture),
                .DeviceCode = Convert.ToString(dr("DeviceCode"), Globalization.CultureInfo.CurrentCulture),
                .DeviceName = Convert.ToString(dr("DeviceName"), Globalization.CultureInfo.CurrentCulture),
                .TemplateFieldID = If(dr.IsNull("TemplateFieldID"), 0L, Convert.ToInt64(dr("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture)),
                .DeviceUnit = Convert.ToString(dr("DeviceUnit"), Globalization.CultureInfo.CurrentCulture),
                .UnitFactor = If(dr.IsNull("UnitFactor"), 1D, Convert.ToDecimal(dr("UnitFactor"), Globalization.CultureInfo.InvariantCulture)),
                .DecimalPlaces = If(dr.IsNull("DecimalPlaces"), CType(Nothing, Integer?), CInt(Convert.ToInt32(dr("DecimalPlaces"), Globalization.CultureInfo.InvariantCulture))),
                .IsActive = Not dr.IsNull("IsActive") AndAlso Convert.ToBoolean(dr("IsActive"), Globalization.CultureInfo.InvariantCulture)})
        Next
        If edits.Count = 0 Then SetStatus("لا تغييرات لحفظها.") : Return

        ' These are read on the UI thread so the write lambda never reads form properties while
        ' off the form.
        Dim connText = Me.ConnectionString
        Dim actingUser = Me.CurrentUser
        Dim instrumentKey = Me.InstrumentID
        BtnSaveCodes.Enabled = False
        SetCodesBusy(True)
        Try
            SetStatus("جارٍ حفظ الأكواد…")
            Await RunWriteResultAsync(Function() LabDeviceConfigurationService.SaveCodeMaps(connText, actingUser, instrumentKey, edits))
            If Not IsLive() Then Return
            ' Reloading replaces the rows, which clears their Added and Modified states so the
            ' same edits are not resent.
            Await LoadCodesAsync(True, False)
            SetStatus("حُفظ " & edits.Count.ToString(Globalization.CultureInfo.CurrentCulture) & _
                      " سطر تعيين. الرسائل القادمة تُطابق بالتعيين الجديد، والقيم المنتظرة لهذه الأكواد تصل الآن تلقائيًا.")
        Catch ex As Exception
            If IsLive() Then SetStatus("تعذر حفظ الأكواد: " & ex.Message, True)
        Finally
            If IsLive() Then
                SetCodesBusy(False)
                ' Re-enabling follows canConfigure rather than True, so a user without configure
                ' rights stays locked out after the save.
                BtnSaveCodes.Enabled = canConfigure
            End If
        End Try
    End Sub

    Private Async Sub ReloadCodesClicked(sender As Object, e As EventArgs) Handles BtnReloadCodes.Click
        ' Asks only when edits are pending, and the default button is the second one (No), so
        ' pressing Enter keeps the edits.
        If HasPendingCodeEdits() AndAlso
           XtraMessageBox.Show(Me, "تُلغى تعديلات الأكواد غير المحفوظة. متابعة؟", "أكواد الجهاز",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Try
            Await LoadCodesAsync(True, False)
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' ينشئ حقلاً في القالب ويربط به الكود المختار.
    ''' </summary>
    Private Async Sub CreateFieldClicked(sender As Object, e As EventArgs) Handles BtnCreateField.Click
        Dim dr = CodeView.GetFocusedDataRow()
        If dr Is Nothing Then SetStatus("اختر سطر الكود أولاً.", True) : Return
        BtnCreateField.Enabled = False
        Try
            ' A template id of zero or less counts as no selection and aborts before anything is
            ' written.
            Dim configuredTemplateId = EditorId(FieldTemplateSelector)
            If configuredTemplateId <= 0 Then Throw New ArgumentException("اختر قالب التحليل.")

            Dim fieldUnit = FieldUnitEditor.Text.Trim()
            Dim deviceUnit = Convert.ToString(dr("DeviceUnit"), Globalization.CultureInfo.CurrentCulture)
            Dim deviceCodeText = Convert.ToString(dr("DeviceCode"), Globalization.CultureInfo.CurrentCulture)
            ' For a named family the catalog lookup is skipped, so analyzer stays Nothing and
            ' unitFactor stays 1.
            Dim analyzer = If(IsNamedFamily(family), Nothing, LabAnalyzerCatalog.Find(Convert.ToString(dr("DeviceCode"), Globalization.CultureInfo.InvariantCulture)))
            Dim unitFactor = 1D
            If analyzer IsNot Nothing Then
                Dim expectedLow As Decimal? = Nothing
                Dim expectedHigh As Decimal? = Nothing
                LabResultService.ParseReferenceBounds(FieldExpectedEditor.Text, expectedLow, expectedHigh)
                ' An empty field unit is passed as "1", together with the upper bound taken from
                ' the expected-range text.
                Dim factor = LabAnalyzerCatalog.UnitFactor(analyzer, deviceUnit, If(fieldUnit.Length = 0, "1", fieldUnit), expectedHigh)
                ' No factor means the two units could not be reconciled. The ArgumentException is
                ' caught below and shown as a status message, so no field is created.
                If Not factor.HasValue Then Throw New ArgumentException(
                    "وحدة الحقل «" & fieldUnit & "» لا تناسب وحدة الجهاز «" & deviceUnit & "» لهذا الكود؛ اكتب وحدة سيلا الصحيحة، مثل " & analyzer.SilaUnit & ".")
                unitFactor = factor.Value
            End If

            Dim connText = Me.ConnectionString
            Dim actingUser = Me.CurrentUser
            Dim instrumentKey = Me.InstrumentID
            Dim deviceCodeId = Convert.ToInt64(dr("IDNumber"), Globalization.CultureInfo.InvariantCulture)
            Dim deviceName = Convert.ToString(dr("DeviceName"), Globalization.CultureInfo.CurrentCulture)
            Dim analyzerCode = If(analyzer Is Nothing, Nothing, analyzer.PrimaryKey)
            Dim fieldName = FieldLabelEditor.Text
            Dim expectedText = FieldExpectedEditor.Text
            ' An empty unit is stored as Nothing rather than as an empty string.
            Dim fieldUnitValue = If(fieldUnit.Length = 0, Nothing, fieldUnit)
            Dim decimalPlaces = If(dr.IsNull("DecimalPlaces"), CType(Nothing, Integer?), CInt(Convert.ToInt32(dr("DecimalPlaces"), Globalization.CultureInfo.InvariantCulture)))
            SetCodesBusy(True)
            Await RunWriteAsync(Sub()
                                    LabAnalyzerCodeServices.CreateFieldAndMappingFromAnalyzerCode(
                                        connText, configuredTemplateId, deviceCodeId, deviceName, deviceCodeText, fieldName,
                                        analyzerCode, deviceUnit, expectedText, unitFactor, fieldUnitValue, decimalPlaces,
                                        instrumentKey, actingUser)
                                End Sub)
            If Not IsLive() Then Return
            FieldPanel.Visible = False
            Dim status = "أُنشئ الحقل «" & fieldName.Trim() & "» في القالب ورُبط الكود به."
            ' Accepting the focused row's changes stops them from counting as pending, since the
            ' mapping was already written by the service call.
            If dr.RowState <> DataRowState.Detached Then dr.AcceptChanges()
            ' A full reload would throw away other rows' unsaved edits. Instead the list is marked
            ' stale and the user is told to save and then refresh.
            If HasPendingCodeEdits() Then
                codesStale = True
                SetStatus(status & " احفظ بقية التعديلات ثم «تحديث» (F5).")
                Return
            End If
            Await LoadCodesAsync(True, False)
            SetStatus(status & " الرسائل القادمة تُطابق مباشرة، والقيم المنتظرة لهذا الكود تصل الآن تلقائيًا.")
        Catch ex As Exception
            If IsLive() Then SetStatus("تعذر إنشاء الحقل: " & ex.Message, True)
        Finally
            If IsLive() Then
                SetCodesBusy(False)
                BtnCreateField.Enabled = canConfigure
            End If
        End Try
    End Sub

#End Region

    Private Async Function LoadInboxAsync(keepPosition As Boolean) As Task
        ' Each call takes a new version number, and its result is applied only if that number is
        ' still current. For example, if call A gets 5 and call B gets 6, then A returns without
        ' applying anything when it finishes after B, because 5 no longer equals 6.
        Dim version = Threading.Interlocked.Increment(inboxVersion)
        inboxStale = False
        Dim instrumentKey = Me.InstrumentID
        MessageView.HideLoadingPanel()
        ' Without an instrument or a connection string, the grid is cleared and no query runs.
        If instrumentKey <= 0 OrElse String.IsNullOrEmpty(Me.ConnectionString) Then
            ClearInbox()
            Return
        End If

        Dim connText = Me.ConnectionString
        Dim actingUser = Me.CurrentUser
        Dim statusFilter = SelectedStatusFilter()
        Dim searchText = InboxSearch.Text
        Dim fromUtc = InboxFromUtc()
        Dim toUtc = InboxToUtc()
        ' When keepPosition is False, focus and scroll reset to 0, so the restore below starts at
        ' the top.
        Dim focusedRowId As Long = If(keepPosition, FocusedId(MessageView), 0L)
        Dim topRow As Integer = If(keepPosition, MessageView.TopRowIndex, 0)
        ShowLoading(MessageView, MessageGrid)
        Try
            ' The query runs on the thread pool and is capped at 500 rows.
            Dim table As DataTable = Await Task.Run(Function() LabDeviceConfigurationService.ReadMessages(
                                                        connText, actingUser, instrumentKey, statusFilter, searchText, fromUtc, toUtc, 500))
            If Not IsLive() OrElse version <> inboxVersion Then Return
            MessageView.HideLoadingPanel()
            ' loading stays set while the data source is swapped and focus is restored. It is
            ' reset in Finally so an exception cannot leave it set.
            loading = True
            Try
                MessageView.BeginDataUpdate()
                Try
                    MessageGrid.DataSource = table
                Finally
                    MessageView.EndDataUpdate()
                End Try
                RestoreFocus(MessageView, focusedRowId, topRow)
            Finally
                loading = False
            End Try
            ApplyMessageActions()
            ' Passes True when the focused message changed after the reload, or when nothing was
            ' focused before it.
            ScheduleDetails(FocusedId(MessageView) <> focusedRowId OrElse focusedRowId = 0L)
        Catch ex As Exception
            ' Failures from superseded calls are ignored. A current failure marks the inbox stale
            ' and shows the error.
            If IsLive() AndAlso version = inboxVersion Then
                MessageView.HideLoadingPanel()
                inboxStale = True
                SetStatus("تعذر تحميل الرسائل الواردة: " & ex.Message, True)
            End If
        End Try
    End Function

End Class
