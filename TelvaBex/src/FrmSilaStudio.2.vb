' Builds the report parameter panel and turns the operator's choices back into a report
' definition. ShowParameters finds the parameterised data source behind the definition and fills
' the period selector and the parameterRows grid; the "original" column records each value as
' loaded. ComposeDefinition later reads those same rows and the PeriodBox index. It writes only
' the changed values into a deep copy of the definition, together with either a period preset or
' explicit dates. The grid handlers choose an editor per row kind, show cached names for picked
' ids and open the lookup dialog, while RenderAsync and InvalidateDelivery serve the run and send
' flow.
Imports System.Globalization
Imports System.Threading
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    Private context As VelratoReportStudioContext
    ''' <summary>
    ''' Set while ShowParameters fills the editors, so that PeriodChanged does not overwrite the
    ''' dates loaded from the definition.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' While set, the picker button and the templates button do nothing.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' Passed to VelratoReportPeriod.Resolve when a preset is turned into dates.
    ''' </summary>
    Private fiscalYearStart As Date?
    ''' <summary>
    ''' Columns in the order of Rows.Add in ShowParameters: key, caption, value, kind ("named",
    ''' "date" or "text"), required and original.
    ''' </summary>
    Private parameterRows As DataTable
    ''' <summary>Source of the current dataset ("params" = filters, "raw_params" = raw parameters).</summary>
    Private parameterSource As JObject
    ''' <summary>
    ''' True when a date pair or at least one grid row exists; MissingRequiredParameter and
    ''' ComposeDefinition ignore the panel while it is False.
    ''' </summary>
    Private parametersShown As Boolean
    ''' <summary>
    ''' Together with sendRun and sendHash, reset by InvalidateDelivery.
    ''' </summary>
    Private sendAccountId As String
    Private sendRun As Guid
    Private sendHash As String

    Private Sub ShowParameters(definition As JObject)
        ' The previous flag is saved and restored rather than cleared, so a call made while
        ' already loading keeps the outer load suppressed.
        Dim priorLoading = loading
        loading = True
        Try
            HideParameters()
            Dim source As JObject = If(definition Is Nothing, Nothing, TryCast(definition("source"), JObject))
            If source Is Nothing Then Return
            ' A source without "kind" is treated as "semantic"; "query" sources never get a
            ' parameter panel.
            Dim kind = If(CStr(source("kind")), "semantic")
            If kind = "query" Then Return
            ' Catalog sources are looked up by report_key, all others by dataset_id.
            parameterSource = FindSource(kind, CStr(source(If(kind = "catalog", "report_key", "dataset_id"))))
            If parameterSource Is Nothing Then Return
            ' A missing or non-array "params" becomes an empty list, and entries that are not
            ' objects are dropped.
            Dim filters = If(TryCast(parameterSource("params"), JArray), New JArray()).OfType(Of JObject)().ToList()
            Dim raw = If(TryCast(parameterSource("raw_params"), JArray), New JArray()).OfType(Of JObject)().ToList()
            ' When the source has a date pair, its two keys drive the period selector and are left
            ' out of the grid rows.
            Dim pair = DatePair(parameterSource)
            If pair IsNot Nothing Then
                periodFromKey = pair.Item1
                periodToKey = pair.Item2
            End If
            Dim current As JObject = If(TryCast(source("params"), JObject), New JObject())
            Dim period As JObject = TryCast(source("period"), JObject)
            ParametersTable.Visible = pair IsNot Nothing
            If pair IsNot Nothing Then
                FromDate.EditValue = Nothing
                ToDate.EditValue = Nothing
                If period IsNot Nothing Then
                    ' A stored preset selects its index; an unknown or missing preset gives
                    ' IndexOf -1, which is clamped to 0, the first preset.
                    PeriodBox.SelectedIndex = Math.Max(0, Array.IndexOf(VelratoReportPeriod.Presets, If(CStr(period("preset")), "")))
                ElseIf TokenText(current(periodFromKey)) <> "" OrElse TokenText(current(periodToKey)) <> "" Then
                    ' Explicit dates with no stored preset select the custom index 3; ParseDay
                    ' yields Nothing for text not in yyyy-MM-dd, and ApplyPeriodEditors then fills
                    ' that side with its default.
                    PeriodBox.SelectedIndex = 3
                    FromDate.EditValue = ParseDay(TokenText(current(periodFromKey)))
                    ToDate.EditValue = ParseDay(TokenText(current(periodToKey)))
                Else
                    ' Index 4 falls into the last branch of ApplyPeriodEditors, which clears both
                    ' dates.
                    PeriodBox.SelectedIndex = 4
                End If
                ApplyPeriodEditors()
            End If
            For Each filter As JObject In filters
                Dim key = CStr(filter("key"))
                If key = periodFromKey OrElse key = periodToKey Then Continue For
                Dim window = raw.FirstOrDefault(Function(item) CStr(item("key")) = key)
                ' A parameter is required only when its raw entry holds a JSON boolean true; a
                ' string "true" does not count.
                Dim required = window IsNot Nothing AndAlso window("required") IsNot Nothing AndAlso window("required").Type = JTokenType.Boolean AndAlso CBool(window("required"))
                Dim value = TokenText(current(key))
                ' The value is stored twice, once for editing and once as the original, so
                ' ComposeDefinition can skip untouched rows.
                parameterRows.Rows.Add(key, ParameterLabel(key, CStr(filter("caption"))), value, If(NamedParameter(key), "named", If(CStr(filter("type")) = "date", "date", "text")), required, value)
            Next
            ParamsGrid.Visible = parameterRows.Rows.Count > 0
            ' At most four rows are sized in, at 27 px each plus 6; with six rows this gives
            ' 4*27+6 = 114, and with a date pair the group becomes 30+34+114 = 178.
            Dim rowsHeight = If(parameterRows.Rows.Count = 0, 0, Math.Min(parameterRows.Rows.Count, 4) * 27 + 6)
            ParametersGroup.Height = 30 + If(pair Is Nothing, 0, 34) + rowsHeight
            parametersShown = pair IsNot Nothing OrElse parameterRows.Rows.Count > 0
            ParametersGroup.Visible = parametersShown
        Finally
            loading = priorLoading
        End Try
        ' Runs only when the body reaches its end; each early Return inside Try skips it after
        ' Finally restores the flag.
        RefreshParameterNames()
    End Sub

    Private Shared Function TokenText(token As JToken) As String
        ' Null values, objects and arrays all read as "", so the grid treats them as empty.
        If token Is Nothing OrElse token.Type = JTokenType.Null OrElse TypeOf token Is JContainer Then Return ""
        ' Invariant culture keeps numbers culture-neutral, e.g. 1.5 becomes "1.5" whatever the
        ' operator's locale.
        Return Convert.ToString(DirectCast(token, JValue).Value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns Object so a failed parse gives Nothing, which leaves the date editor empty, instead
    ''' of Date.MinValue.
    ''' </summary>
    Private Shared Function ParseDay(text As String) As Object
        Dim day As Date
        If Date.TryParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, day) Then Return day
        Return Nothing
    End Function

    Private Sub ApplyPeriodEditors()
        ' Indexes 0 to 2 are presets, 3 is the custom range, and any other index, including -1,
        ' clears both dates.
        Dim index = PeriodBox.SelectedIndex
        Dim custom = index = 3
        FromDate.Enabled = custom
        ToDate.Enabled = custom
        If index >= 0 AndAlso index <= 2 Then
            ' The preset is resolved against today and the fiscal year start; Key is the start
            ' date and Value the end date.
            Dim range = (New VelratoReportPeriod() With {.Preset = VelratoReportPeriod.Presets(index)}).Resolve(Date.Today, fiscalYearStart)
            FromDate.EditValue = range.Key
            ToDate.EditValue = range.Value
        ElseIf custom Then
            ' Only empty sides get defaults, from the first of the current month to today, so
            ' dates parsed from the definition are kept.
            If FromDate.EditValue Is Nothing Then FromDate.EditValue = New Date(Date.Today.Year, Date.Today.Month, 1)
            If ToDate.EditValue Is Nothing Then ToDate.EditValue = Date.Today
        Else
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
        End If
    End Sub

    Private Sub PeriodChanged(sender As Object, e As EventArgs) Handles PeriodBox.SelectedIndexChanged
        If Not loading Then ApplyPeriodEditors()
    End Sub

    ''' <summary>Label of the first required parameter the operator has not filled, or "" when complete.</summary>
    Private Function MissingRequiredParameter() As String
        If parameterRows Is Nothing OrElse Not parametersShown Then Return ""
        ' Commits a cell still being edited into the DataTable, or a just-typed value would be
        ' read as empty.
        ParamsView.CloseEditor()
        ParamsView.UpdateCurrentRow()
        ' Whitespace-only values count as missing.
        Dim required = parameterRows.AsEnumerable().FirstOrDefault(Function(row) CBool(row("required")) AndAlso CStr(row("value")).Trim() = "")
        Return If(required Is Nothing, "", CStr(required("caption")))
    End Function

    Private Function ComposeDefinition() As JObject
        If currentDefinition Is Nothing Then Throw New ArgumentException("اكتب طلبك أولًا، أو اختر تقريرًا من «تقارير جاهزة».")
        ' Works on a copy, so a validation error thrown below leaves currentDefinition unchanged.
        Dim definition = DirectCast(currentDefinition.DeepClone(), JObject)
        If parameterSource Is Nothing OrElse Not parametersShown Then Return definition
        Dim missing = MissingRequiredParameter()
        If missing <> "" Then Throw New ArgumentException("اختر «" & missing & "» ثم اضغط «تشغيل».")
        Dim sourceObject = DirectCast(definition("source"), JObject)
        Dim params = TryCast(sourceObject("params"), JObject)
        If params Is Nothing Then
            params = New JObject()
            sourceObject("params") = params
        End If
        For Each row As DataRow In parameterRows.Rows
            Dim key = CStr(row("key"))
            Dim value = CStr(row("value")).Trim()
            ' Compared after trimming; original "5" and edited " 5 " count as unchanged, while
            ' clearing a loaded value removes its key.
            If value = CStr(row("original")) Then Continue For
            If value = "" Then params.Remove(key) Else params(key) = ParameterValue(CStr(row("kind")), value)
        Next
        ' Without a date pair there is no period to write.
        If periodFromKey = "" Then Return definition
        Select Case PeriodBox.SelectedIndex
            ' A preset replaces explicit dates with a period object that records the preset name
            ' and both keys.
            Case 0, 1, 2
                params.Remove(periodFromKey)
                params.Remove(periodToKey)
                sourceObject("period") = New JObject(New JProperty("preset", VelratoReportPeriod.Presets(PeriodBox.SelectedIndex)), New JProperty("from_key", periodFromKey), New JProperty("to_key", periodToKey))
            ' A custom range drops the period object and needs at least one date, with the start
            ' not after the end; each date is written as yyyy-MM-dd.
            Case 3
                sourceObject.Remove("period")
                Dim fromValue = If(TypeOf FromDate.EditValue Is Date, CType(FromDate.EditValue, Object), Nothing)
                Dim toValue = If(TypeOf ToDate.EditValue Is Date, CType(ToDate.EditValue, Object), Nothing)
                If fromValue Is Nothing AndAlso toValue Is Nothing Then Throw New ArgumentException("اختر تاريخ البداية أو النهاية، أو اختر «كل التواريخ».")
                If fromValue IsNot Nothing AndAlso toValue IsNot Nothing AndAlso CDate(fromValue) > CDate(toValue) Then Throw New ArgumentException("تاريخ البداية بعد تاريخ النهاية.")
                If fromValue Is Nothing Then params.Remove(periodFromKey) Else params(periodFromKey) = CDate(fromValue).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                If toValue Is Nothing Then params.Remove(periodToKey) Else params(periodToKey) = CDate(toValue).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            ' Every other index stands for no date restriction, so the period and both date keys
            ' are removed.
            Case Else
                sourceObject.Remove("period")
                params.Remove(periodFromKey)
                params.Remove(periodToKey)
        End Select
        Return definition
    End Function

    Private Shared Function ParameterValue(kind As String, text As String) As String
        If kind <> "date" Then Return text
        Dim day As Date
        ' Exact ISO text is tried first, then the operator's culture; anything else throws and
        ' aborts ComposeDefinition.
        If Date.TryParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, day) OrElse
           Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, day) Then
            Return day.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If
        Throw New ArgumentException("اختر التاريخ من التقويم.")
    End Function

    ''' <summary>Period that narrows list options; empty value = all periods.</summary>
    Private Function SelectedFilterPeriod() As Long?
        Dim row = parameterRows.AsEnumerable().FirstOrDefault(Function(value) CStr(value("key")) = "period_id")
        ' A missing or blank row gives 0, while text that is not plain digits, such as "-3" or "
        ' 7", gives Nothing because NumberStyles.None allows no sign or spaces.
        If row Is Nothing OrElse String.IsNullOrWhiteSpace(CStr(row("value"))) Then Return 0L
        Dim id As Long
        If Long.TryParse(CStr(row("value")), NumberStyles.None, CultureInfo.InvariantCulture, id) Then Return id
        Return Nothing
    End Function

    Private Sub ParameterEditor(sender As Object, e As CustomRowCellEditEventArgs) Handles ParamsView.CustomRowCellEdit
        ' Only value cells of data rows get a custom editor; text rows keep the column's default.
        If e.Column IsNot ParamValueColumn OrElse e.RowHandle < 0 Then Return
        Dim row = ParamsView.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        Select Case CStr(row("kind"))
            Case "named"
                e.RepositoryItem = ParamPickerEdit
            Case "date"
                e.RepositoryItem = ParamDateEdit
        End Select
    End Sub

    Private Sub ParameterCaption(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles ParamsView.CustomColumnDisplayText
        ' The index is checked against parameterRows, because the handler can fire for rows
        ' outside it.
        If e.Column IsNot ParamValueColumn OrElse e.ListSourceRowIndex < 0 OrElse e.ListSourceRowIndex >= parameterRows.Rows.Count Then Return
        Dim row = parameterRows.Rows(e.ListSourceRowIndex)
        If CStr(row("kind")) <> "named" Then Return
        Dim key = CStr(row("key"))
        Dim id = Convert.ToString(e.Value, CultureInfo.InvariantCulture)
        If id = "" Then
            e.DisplayText = "اختر بالاسم…"
            Return
        End If
        Dim label As String = Nothing
        ' Names are cached under "key:id", e.g. "issue_id:42"; an id without a cached name shows a
        ' placeholder text.
        e.DisplayText = If(parameterLabels.TryGetValue(key & ":" & id, label), label, "يقرأ الاسم…")
    End Sub

    Private Sub PickParameter(sender As Object, e As ButtonPressedEventArgs) Handles ParamPickerEdit.ButtonClick
        If busy OrElse context Is Nothing Then Return
        Dim row = ParamsView.GetFocusedDataRow()
        If row Is Nothing OrElse CStr(row("kind")) <> "named" Then Return
        ' A failed open only loses the click; the form stays usable.
        Try
            Dim key = CStr(row("key"))
            ' The right-hand button clears the value instead of opening the lookup.
            If e.Button.Kind = ButtonPredefines.Right Then
                ' Clearing the value returns the filter to "all".
                ParamsView.CloseEditor()
                row("value") = ""
                ClearDependentIssue(key)
                ParamsView.RefreshData()
                Return
            End If
            Using choice As New FrmReportStudioChoice()
                ' The lookup is narrowed by the chosen period_id, if there is one.
                choice.ConfigureLookup(context, key, CStr(row("caption")), SelectedFilterPeriod())
                If choice.ShowDialog(Me) <> DialogResult.OK Then Return
                ' The open editor is closed before the row is written, so its stale text cannot
                ' overwrite the picked id.
                ParamsView.CloseEditor()
                row("value") = choice.SelectedId
                ' Caching the label lets ParameterCaption show the name at once on refresh.
                parameterLabels(key & ":" & choice.SelectedId) = choice.SelectedLabel
                ClearDependentIssue(key)
                ParamsView.RefreshData()
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "SilaStudio.FilterChoice", "", Nothing)
            Status("لم تُفتح قائمة الاختيار. أعد المحاولة.")
        End Try
    End Sub

    Private Sub ClearDependentIssue(key As String)
        ' An issue chosen under the previous period is cleared, because issue lookups are narrowed
        ' by that period.
        If key = "period_id" Then
            For Each row As DataRow In parameterRows.Rows
                If CStr(row("key")) = "issue_id" Then row("value") = ""
            Next
        End If
    End Sub

    Private Shared Function RenderAsync(activeContext As VelratoReportStudioContext, definition As JObject, run As VelratoReportRunResult, token As CancellationToken) As Task(Of VelratoReportStudioRendered)
        ' RunContinuationsAsynchronously keeps awaiting code from running on the renderer thread
        ' inside SetResult.
        Dim source As New TaskCompletionSource(Of VelratoReportStudioRendered)(TaskCreationOptions.RunContinuationsAsynchronously)
        ' The renderer runs on its own STA thread.
        Dim thread As New Thread(
            Sub()
                Try
                    source.SetResult(VelratoReportStudioRenderer.Render(activeContext, definition, run))
                Catch ex As Exception
                    source.SetException(ex)
                End Try
            End Sub) With {.IsBackground = True}
        ' The apartment state must be set before Start; the thread is a background one, so it does
        ' not keep the process alive.
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return source.Task
    End Function

    Private Sub InvalidateDelivery()
        ' Clearing the account, run and hash means the next send must bind a recipient again for
        ' the current run.
        sendAccountId = Nothing
        sendRun = Guid.Empty
        sendHash = Nothing
        SendMessageBox.Enabled = True
        SendWhatsAppButton.Text = "إرسال"
        AccountValueLabel.Text = "اختر حساب المستلم"
        ' The phone belonged to the previous account of this run; stale digits must not travel.
        PhoneBox.Visible = False
        PhoneLabel.Visible = False
        PhoneBox.Text = ""
        DeliveryStatusLabel.Text = ""
        DeliveryGroup.Visible = False
    End Sub

    Private Sub TemplatesClicked(sender As Object, e As EventArgs) Handles TemplatesButton.Click
        If busy Then Return
        Try
            Using form As New FrmSilaStudioTemplates()
                VelratoFormPlacement.CenterOnOwner(form, Me, False)
                form.ShowDialog(Me)
            End Using
        Catch ex As Exception
            Status(FriendlyError(ex))
        End Try
    End Sub

    Private Async Sub Loaded(sender As Object, e As EventArgs) Handles MyBase.Load
        RestoreSplitter()
        ShowEmptyResult()
        ApplySuggestions(Nothing)
        ' Without a host, every capability is granted locally and nothing is loaded.
        If hostless Then
            capabilities = New JObject(New JProperty("generate", True), New JProperty("share", True),
                                       New JProperty("templates", True))
            whatsAppAllowed = True
            ApplyCapabilities()
            Status("اكتب طلبك، أو اختر تقريرًا من «تقارير جاهزة».")
        Else
            Await LoadStudioAsync()
            ' After the await, the form may already be disposed or the load may have failed, so
            ' focus is set only when the prompt is usable.
            If Not IsDisposed AndAlso loadFailure Is Nothing AndAlso PromptPanel.Visible AndAlso PromptBox.CanFocus Then PromptBox.Focus()
        End If
    End Sub
End Class
