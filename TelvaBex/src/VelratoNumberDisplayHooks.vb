' Rewrites how numbers appear in DevExpress grids and XtraReports, using per-kind formats (Price,
' Quantity, Amount, Cost, Rate) from a VelratoNumberFormat.Snapshot, and keeps each control's
' authored formatting so it can be put back. For grids, AttachGrid registers one GridAttachment
' per view. The attachment replaces cell display text and summary display formats. It steps aside
' while a layout is captured or restored, and it follows saved settings and changes of the live
' source. For reports, BindOutput stores an OutputContext, and ApplyReport rebuilds every label's
' expression and TextFormatString from a ReportBaseline taken the first time the report is seen,
' so repeated passes start from authored values. RestoreAuthoredOutputForDesign writes the
' authored values back and forgets the report. All per-object state lives in ConditionalWeakTables
' keyed by view or report.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

Public NotInheritable Class VelratoNumberDisplayHooks
    ' Grid attachments registered per view.
    Private Shared ReadOnly GridOwners As New ConditionalWeakTable(Of GridView, GridAttachment)()

    ' Output context and authored baseline kept per report instance.
    Private Shared ReadOnly Contexts As New ConditionalWeakTable(Of XtraReport, OutputContext)()
    ''' <summary>
    ''' Each report's baseline is created lazily through GetValue, by BeginOutputData, ApplyReport
    ''' or PrepareBound. It holds the label values as they were when first seen. Only
    ''' RestoreAuthoredOutputForDesign and AuthoredLayoutReloaded replace or drop it.
    ''' </summary>
    Private Shared ReadOnly Baselines As New ConditionalWeakTable(Of XtraReport, ReportBaseline)()

    ''' <summary>
    ''' The private constructor means no instances are made; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a new map on each call, so callers may change the result freely. Lookups are ordinal,
    ''' so a grid column's FieldName must match the spelling here exactly, including case.
    ''' </summary>
    Public Shared Function InvoiceFields() As IDictionary(Of String, VelratoNumberKind)
        Dim result As New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal)
        AddFields(result, VelratoNumberKind.Price, "CurrSar", "ItemSar", "ItemSarPay", "ItemSarPayJ")
        AddFields(result, VelratoNumberKind.Quantity, "UnitKmia", "FatoraKmia", "Kmia", "MaxUnitKmia", "DisplayMaxUnitKmia", "Aladad", "Altol", "Alard", "Alertefa", "ItemMelsavel", "StoreMelsavel")
        AddFields(result, VelratoNumberKind.Amount, "Sum", "ExpenseAllocated3", "ItemAlKhasm", "ItemAledafat", "ExpenseAllocated")
        AddFields(result, VelratoNumberKind.Cost, "ItemCost", "CostBeforeExpenses6", "CostAfterExpenses6", "CurrCost", "UnitCost", "InventoryCostTotal")
        AddFields(result, VelratoNumberKind.Rate, "CurrSarf")
        Return result
    End Function

    ''' <summary>
    ''' Same contract as InvoiceFields: a fresh ordinal map, here covering four amount fields and
    ''' one rate field.
    ''' </summary>
    Public Shared Function JournalFields() As IDictionary(Of String, VelratoNumberKind)
        Dim result As New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal)
        AddFields(result, VelratoNumberKind.Amount, "Currma", "Currda", "ma", "da")
        AddFields(result, VelratoNumberKind.Rate, "CurrSarf")
        Return result
    End Function

    ''' <summary>
    ''' A one-entry map for the receipt balance column, which ReceiptLegacyDisplay and
    ''' ReceiptLegacyValue also handle.
    ''' </summary>
    Public Shared Function ReceiptBalanceFields() As IDictionary(Of String, VelratoNumberKind)
        Return New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal) From {
            {"CurrMelsavel", VelratoNumberKind.Amount}
        }
    End Function

    ''' <summary>
    ''' Dictionary.Add throws ArgumentException on a repeated key, so a field listed twice, in one
    ''' call or across calls on the same target, fails the whole map build.
    ''' </summary>
    Private Shared Sub AddFields(target As IDictionary(Of String, VelratoNumberKind), kind As VelratoNumberKind, ParamArray fields As String())
        For Each field In fields
            target.Add(field, kind)
        Next
    End Sub

    ' Reads the grid's legacy display text without the configured override.
    Public Shared Function LegacyCellText(view As GridView, rowHandle As Integer, column As GridColumn) As String
        ' For an attached view, ReadLegacy raises a counter while the display text is read.
        ' DisplayValue then returns right after the legacy display handler, so the caller gets the
        ' pre-override text. A view that is not attached simply returns its ordinary display text.
        Dim owner As GridAttachment = Nothing
        If GridOwners.TryGetValue(view, owner) Then Return owner.ReadLegacy(rowHandle, column)
        Return view.GetRowCellDisplayText(rowHandle, column)
    End Function

    ''' <summary>
    ''' The returned lease is meant to be disposed once the layout has been saved. Views that are
    ''' not GridView, or that are not attached, get a no-op lease, so callers can wrap any view in
    ''' Using without checks.
    ''' </summary>
    Public Shared Function NativeLayoutCapture(view As Object) As IDisposable
        Dim grid = TryCast(view, GridView)
        Dim owner As GridAttachment = Nothing
        If grid IsNot Nothing AndAlso GridOwners.TryGetValue(grid, owner) Then Return owner.EnterLayoutCapture()
        Return New EmptyLayoutLease()
    End Function

    ''' <summary>
    ''' Same pattern as NativeLayoutCapture, but while the lease is open every summary-format update
    ''' is suppressed. Disposing the outermost lease re-baselines from whatever formats the restored
    ''' layout brought.
    ''' </summary>
    Public Shared Function NativeLayoutRestore(view As Object) As IDisposable
        Dim grid = TryCast(view, GridView)
        Dim owner As GridAttachment = Nothing
        If grid IsNot Nothing AndAlso GridOwners.TryGetValue(grid, owner) Then Return owner.EnterLayoutRestore()
        Return New EmptyLayoutLease()
    End Function

    ''' <summary>
    ''' Used when a layout was loaded outside the lease pair. The attachment treats the view's
    ''' current summary formats as the new authored ones.
    ''' </summary>
    Public Shared Sub GridAuthoredLayoutRestored(view As Object)
        Dim grid = TryCast(view, GridView)
        Dim owner As GridAttachment = Nothing
        If grid IsNot Nothing AndAlso GridOwners.TryGetValue(grid, owner) Then owner.AuthoredLayoutRestored()
    End Sub

    ''' <summary>
    ''' A no-op disposable returned when there is no attachment to manage.
    ''' </summary>
    Private NotInheritable Class EmptyLayoutLease
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' A Nothing view is answered with False before the lookup, because ConditionalWeakTable
    ''' rejects a null key.
    ''' </summary>
    Public Shared Function IsGridAttached(view As GridView) As Boolean
        Dim owner As GridAttachment = Nothing
        Return view IsNot Nothing AndAlso GridOwners.TryGetValue(view, owner)
    End Function

    ''' <summary>
    ''' A previous attachment is disposed first. This writes its authored summary formats back and
    ''' unhooks its events before the new attachment reads the summaries as its baseline. In the
    ''' other order, the new baseline would record already-rewritten formats as authored. The
    ''' returned object is the attachment itself; disposing it detaches the hooks.
    ''' </summary>
    Public Shared Function AttachGrid(owner As Control, view As GridView, capturedSource As String, liveSource As Func(Of String),
                       fields As IDictionary(Of String, VelratoNumberKind),
                       Optional legacyDisplay As Action(Of CustomColumnDisplayTextEventArgs) = Nothing,
                       Optional rawDisplayValue As Func(Of CustomColumnDisplayTextEventArgs, Object) = Nothing) As IDisposable
        Dim old As GridAttachment = Nothing
        If GridOwners.TryGetValue(view, old) Then old.Dispose()
        Dim hook As New GridAttachment(owner, view, capturedSource, liveSource, fields, legacyDisplay, rawDisplayValue, Nothing)
        ' ConditionalWeakTable.Add throws if the key is present. The old attachment removes itself
        ' only while it is still the registered one, so Remove guarantees that Add succeeds.
        GridOwners.Remove(view)
        GridOwners.Add(view, hook)
        Return hook
    End Function

    ''' <summary>
    ''' Works like AttachGrid but reuses a snapshot the caller already captured instead of reading
    ''' the settings again. The snapshot must report that it belongs to capturedSource. The check
    ''' runs before any existing attachment is touched, so a mismatch leaves the view's current
    ''' state intact.
    ''' </summary>
    Public Shared Function AttachGridCaptured(owner As Control, view As GridView, capturedSource As String, liveSource As Func(Of String),
                               fields As IDictionary(Of String, VelratoNumberKind),
                               snapshot As VelratoNumberFormat.Snapshot,
                               Optional legacyDisplay As Action(Of CustomColumnDisplayTextEventArgs) = Nothing,
                               Optional rawDisplayValue As Func(Of CustomColumnDisplayTextEventArgs, Object) = Nothing) As IDisposable
        If snapshot Is Nothing OrElse Not snapshot.BelongsTo(capturedSource) Then
            Throw New ArgumentException("GridNumberSourceMismatch")
        End If

        Dim old As GridAttachment = Nothing
        If GridOwners.TryGetValue(view, old) Then old.Dispose()
        Dim hook As New GridAttachment(owner, view, capturedSource, liveSource, fields, legacyDisplay, rawDisplayValue, snapshot)
        GridOwners.Remove(view)
        GridOwners.Add(view, hook)
        Return hook
    End Function

    ' Receipt grid stores a legacy display string per row. Return the legacy value
    ' only when the grid display requested that column.
    Public Shared Sub ReceiptLegacyDisplay(view As GridView, e As CustomColumnDisplayTextEventArgs)
        ' Only CurrMelsavel is handled. Rows with a negative list source index have no data row and
        ' keep their display text.
        If e.Column Is Nothing OrElse e.Column.FieldName <> "CurrMelsavel" OrElse e.ListSourceRowIndex < 0 Then Return
        ' The event supplies a list source index; GetRowHandle converts it to the handle that
        ' GetDataRow expects. When no DataRow backs the handle, row is Nothing and the grid's own
        ' text stays.
        Dim handle = view.GetRowHandle(e.ListSourceRowIndex)
        Dim row = view.GetDataRow(handle)
        ' The hidden __LegacyCurrMelsavel column exists only if the caller added it; without it the
        ' grid's own text stays.
        If row IsNot Nothing AndAlso row.Table.Columns.Contains("__LegacyCurrMelsavel") Then
            ' Invariant culture keeps the stored text exactly as written into the hidden column. A
            ' DBNull cell converts to an empty string.
            e.DisplayText = Convert.ToString(row("__LegacyCurrMelsavel"), CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' Returns the balance parsed by the caller's legacy parser. The hidden legacy column is
    ''' preferred. Otherwise the raw decimal is first rendered with "n3" in the current culture, so
    ''' the parser always receives text of the legacy shape. For example, 1234.5 under en-US is
    ''' passed as "1,234.500". An empty or DBNull cell yields 0 without calling the parser.
    ''' </summary>
    Public Shared Function ReceiptLegacyValue(view As GridView, rowHandle As Integer, parseLegacy As Func(Of Object, Decimal)) As Decimal
        If parseLegacy Is Nothing Then Throw New ArgumentNullException(NameOf(parseLegacy))
        Dim row = view.GetDataRow(rowHandle)
        If row IsNot Nothing AndAlso row.Table.Columns.Contains("__LegacyCurrMelsavel") Then Return parseLegacy(row("__LegacyCurrMelsavel"))

        Dim raw = view.GetRowCellValue(rowHandle, "CurrMelsavel")
        If raw Is Nothing OrElse Convert.IsDBNull(raw) Then Return 0D
        Return parseLegacy(Convert.ToDecimal(raw, CultureInfo.InvariantCulture).ToString("n3", CultureInfo.CurrentCulture))
    End Function

    ' Replaces the scoped context and resets the report's output data baseline.
    Public Shared Sub BindOutput(report As XtraReport, context As OutputContext)
        ' The order matters: the new context is stored first, then the bound-data amount state is
        ' reset, so the next ApplyReport pass re-reads every AmountText as original text. Label
        ' baselines are kept.
        UpdateOutputContext(report, context)
        BeginOutputData(report)
    End Sub

    Public Shared Sub UpdateOutputContext(report As XtraReport, context As OutputContext)
        ' Both arguments are checked together, so the exception carries no parameter name.
        If report Is Nothing OrElse context Is Nothing Then Throw New ArgumentNullException()
        ' Writes to Contexts are serialized on the table object, so the remove and add pair cannot
        ' interleave with another writer.
        SyncLock Contexts
            Contexts.Remove(report)
            Contexts.Add(report, context)
        End SyncLock
    End Sub

    ''' <summary>
    ''' If the report has no baseline yet, GetValue builds one from the labels as they are now.
    ''' Calling this before any pass therefore records the authored expressions. Clearing
    ''' AmountTexts and AmountTable makes ApplyVoucherAmountText treat each row's current text as
    ''' its original.
    ''' </summary>
    Public Shared Sub BeginOutputData(report As XtraReport)
        If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))
        Dim state = Baselines.GetValue(report, Function(r) New ReportBaseline(r))
        state.AmountTexts.Clear()
        state.AmountTable = Nothing
    End Sub

    ' A reloaded layout becomes the new label baseline; the amount text state
    ' of the bound data is carried over.
    Public Shared Sub AuthoredLayoutReloaded(report As XtraReport)
        ' A report never prepared has no baseline and is left alone; its first pass will capture
        ' one. Otherwise a new ReportBaseline re-reads every label from the reloaded controls,
        ' while the per-row amount state and its table are copied over. LastDiagnostics starts
        ' empty again.
        If report Is Nothing Then Return
        Dim previous As ReportBaseline = Nothing
        If Baselines.TryGetValue(report, previous) Then
            Dim fresh As New ReportBaseline(report) With {.AmountTable = previous.AmountTable}
            For Each entry In previous.AmountTexts
                fresh.AmountTexts.Add(entry.Key, entry.Value)
            Next
            ' Remove then Add, because ConditionalWeakTable cannot overwrite an existing key.
            Baselines.Remove(report)
            Baselines.Add(report, fresh)
        End If
    End Sub

    ' Restores the authored expressions, formats and amount texts before the
    ' report is opened in the designer, then forgets the report's runtime state.
    Public Shared Sub RestoreAuthoredOutputForDesign(report As XtraReport)
        If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))

        Dim state As ReportBaseline = Nothing
        If Baselines.TryGetValue(report, state) Then
            ' Labels without a single text binding have only their format restored.
            For Each baseline In state.Labels
                If baseline.Binding IsNot Nothing Then
                    baseline.Binding.Expression = baseline.Expression
                End If
                baseline.Label.TextFormatString = baseline.Format
            Next

            ' Amount texts are written back only while the report is still bound to the same table
            ' the amount state was recorded against. After a rebind the stored rows belong to
            ' another table.
            Dim table = DataTableOf(report)
            If table IsNot Nothing AndAlso ReferenceEquals(table, state.AmountTable) AndAlso
               table.Columns.Contains("AmountText") Then
                For Each amountRow In state.AmountTexts
                    Dim row = amountRow.Key
                    ' Only rows still showing our last emitted text are restored;
                    ' different text was edited meanwhile and stays.
                    If ReferenceEquals(row.Table, table) AndAlso
                       row.RowState <> DataRowState.Deleted AndAlso
                       row.RowState <> DataRowState.Detached AndAlso
                       String.Equals(Convert.ToString(row("AmountText"), CultureInfo.CurrentCulture),
                                     amountRow.Value.LastEmittedText,
                                     StringComparison.Ordinal) Then
                        row("AmountText") = amountRow.Value.OriginalText
                    End If
                Next
            End If
        End If

        ' The context and baseline are removed so the next PrepareBound captures a fresh context
        ' and the next pass treats designer edits as the new authored state.
        SyncLock Contexts
            Contexts.Remove(report)
        End SyncLock
        Baselines.Remove(report)
    End Sub

    ''' <summary>
    ''' Returns a copy, so callers cannot alter the stored diagnostics. An unknown report yields an
    ''' empty array.
    ''' </summary>
    Public Shared Function LastDiagnostics(report As XtraReport) As String()
        Dim state As ReportBaseline = Nothing
        If report Is Nothing OrElse Not Baselines.TryGetValue(report, state) Then Return New String() {}
        Return CType(state.LastDiagnostics.Clone(), String())
    End Function

    ' Uses the bound context, or captures one from the current connection when
    ' none was bound, then applies number formats and branding.
    Public Shared Function PrepareBound(report As XtraReport) As Boolean
        If report Is Nothing Then Return False
        Dim numberChanged = False
        Dim context As OutputContext = Nothing
        ' Without a bound context, one is captured from the module's current connection string and
        ' bound, which also resets the amount state. It is bound only when the settings could be
        ' read. Any exception during capture leaves the context empty, which is recorded as a
        ' diagnostic below.
        If Not Contexts.TryGetValue(report, context) Then
            Try
                Dim snapshot = VelratoNumberFormat.Capture(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                If snapshot IsNot Nothing AndAlso snapshot.IsReadable Then
                    context = New OutputContext(snapshot, Nothing, Nothing)
                    BindOutput(report, context)
                End If
            Catch
                context = Nothing
            End Try
        End If

        If context IsNot Nothing Then
            numberChanged = ApplyReport(report, context).Changed
        Else
            ' The missing-context diagnostic replaces the report's previous diagnostics, because
            ' ApplyReport does not run in this case.
            Baselines.GetValue(report, Function(r) New ReportBaseline(r)).LastDiagnostics =
                New String() {"OutputContextMissing:" & report.GetType().Name}
        End If
        ' Or rather than OrElse, so branding is always prepared even when the number pass already
        ' reported a change.
        Return numberChanged Or VelratoReportBranding.Prepare(report)
    End Function

    ''' <summary>
    ''' Makes one pass over every baselined label, starting from its authored expression and format,
    ''' and tries the known binding shapes in a fixed order. Running summaries come first, then the
    ''' marble invoice compounds, the per-family simple bindings, the thermal receipt and voucher
    ''' compounds, the reviewed specs, and finally the generic field map. The first handler that
    ''' recognizes the label wins. Results and diagnostics are returned, and the diagnostics are
    ''' also stored for LastDiagnostics.
    ''' </summary>
    Public Shared Function ApplyReport(report As XtraReport, context As OutputContext) As OutputResult
        If report Is Nothing OrElse context Is Nothing Then Throw New ArgumentNullException()

        Dim result As New OutputResult()
        ' An unreadable snapshot is reported but the pass still runs, so authored values are still
        ' written back.
        If Not context.Formats.IsReadable Then
            result.Diagnostics.Add(If(context.Formats.RequiresSchemaUpdate, "NumberSettingsSchemaUnavailable", "NumberSettingsReadFailed"))
        End If

        Dim state = Baselines.GetValue(report, Function(r) New ReportBaseline(r))

        Dim reportName = report.GetType().Name
        ' True when any of the kinds numbered 0 to 5 has an override set. Without an override,
        ' most branches below leave the authored values in place.
        Dim reportHasOverrides = Enumerable.Any(Enumerable.Range(0, 6),
                Function(i) context.Formats.GetOverride(CType(i, VelratoNumberKind)).HasValue)
        ' A report family counts as registered when its class name is on this fixed list or
        ' appears as the family of any reviewed binding spec. Names compare ordinally.
        Dim reportRegistered =
            Enumerable.Contains({"RptFatora", "RptEsal", "RptQaidHarakaGroup", "RptMezanAlmoraja",
                                 "RptFinancialVoucher", "RptFatoraReceipt", "RptShiftGridReport",
                                 "RptShiftHospitalCloseA4", "RptShiftAllDetailsA4",
                                 "RptShiftThermalClose", "RptProjectStatement"}, reportName, StringComparer.Ordinal) OrElse
            Enumerable.Any(SilaExplicitReportNumberBindings.AllReviewed(),
                           Function(spec) spec.Family = reportName)

        If reportHasOverrides AndAlso Not reportRegistered Then result.Diagnostics.Add("ReportFamilyUnregistered:" & reportName)

        ' kind and rawValue are shared across iterations and filled by ByRef calls. kind is
        ' meaningful only right after a call that returned True, because SimpleBinding does not
        ' reset it on failure.
        Dim kind As VelratoNumberKind
        Dim rawValue As Decimal
        For Each label In state.Labels
            Dim expression = label.Expression
            Dim format = label.Format

            ' The specialized handlers run only for labels that have exactly one text binding,
            ' belong to a registered family and print: the label and every ancestor must be
            ' visible.
            If label.Binding IsNot Nothing AndAlso reportRegistered AndAlso
               label.Expression IsNot Nothing AndAlso EffectivePrintVisibility(label.Label) Then
                Dim field As String = Nothing
                Dim parameter As String = Nothing

                ' Summary functions outside Avg, Sum, Min, Max and Median keep the authored format. The
                ' skip is reported only when an override is active.
                If Not NativeValueSummaryAllowed(label.Label) Then
                    If reportHasOverrides Then
                        result.Diagnostics.Add("ReportSummaryOverrideSkipped:" & reportName & ":" & label.Label.Name & ":" & label.Label.Summary.Func.ToString())
                    End If
                ElseIf label.Label.Summary IsNot Nothing AndAlso label.Label.Summary.Running <> SummaryRunning.None Then
                    ' Running summaries keep their expression; only their TextFormatString may be
                    ' rewritten.
                    ApplyNativeSummaryTextFormat(report, label, context, result, format)
                ElseIf TryMarbleNumberCompound(report, label, context, result, expression) Then
                ElseIf SimpleBinding(reportName, expression, kind, field, parameter) Then
                    ' With no override for the matched kind, the authored expression and format
                    ' stay.
                    If context.Formats.GetOverride(kind).HasValue Then
                        ' A parameter binding such as "?FatoraPCs" cannot take a numeric format
                        ' through the expression engine, so its value is formatted here and baked
                        ' into the expression as a literal.
                        If parameter IsNot Nothing Then
                            Dim formatted As String = Nothing
                            Dim markerFormat As String = Nothing
                            ' Passes for empty or null formats and for any format with visible
                            ' characters; only a whitespace-only format is skipped and kept as
                            ' authored.
                            If format Is Nothing OrElse format.Length = 0 OrElse Not String.IsNullOrWhiteSpace(format) Then
                                ' markerFormat is the authored format with its numeric placeholder
                                ' replaced by the configured one, keeping any literal prefix and
                                ' suffix.
                                If Not TryRewriteNumericDisplayFormat(format, context.Formats.ResolveFormat(kind, String.Empty), markerFormat) Then
                                    result.Diagnostics.Add("RawParameterFormatUnregistered:" & reportName & ":" & label.Label.Name)
                                ElseIf context.IsLiteralParameter(parameter) Then
                                    ' Literal parameters keep their authored text.
                                ElseIf context.TryParameter(report, parameter, rawValue) AndAlso
                                        context.Formats.TryFormatValue(kind, rawValue, formatted) Then
                                    ' Example: an authored "{0:n3}", a resolved "n2" and a raw
                                    ' 1234.5 give the expression "'1,234.50'" under en-US.
                                    ' TextFormatString is cleared so the already formatted text is
                                    ' not formatted a second time. TryFormatValue only acts as the
                                    ' gate; the text comes from markerFormat.
                                    expression = Quote(String.Format(CultureInfo.CurrentCulture, markerFormat, rawValue))
                                    format = String.Empty
                                Else
                                    result.Diagnostics.Add("RawParameterRequired:" & reportName & ":" & label.Label.Name & ":" & parameter)
                                End If
                            End If
                        ElseIf format Is Nothing OrElse format.Length = 0 OrElse Not String.IsNullOrWhiteSpace(format) Then
                            ' The rewrite needs the bound column to be numeric in the table this
                            ' label prints from. A text column would ignore a numeric format.
                            If NumericField(report, label.Label, field) Then
                                Dim newFormat As String = Nothing
                                If TryRewriteNumericDisplayFormat(format, context.Formats.ResolveFormat(kind, String.Empty), newFormat) Then
                                    format = newFormat
                                Else
                                    result.Diagnostics.Add("AuthoredNumericFormatUnregistered:" & reportName & ":" & label.Label.Name)
                                End If
                            Else
                                result.Diagnostics.Add("TypedFieldOrFormatRequired:" & reportName & ":" & label.Label.Name & ":" & field)
                            End If
                        End If
                    End If
                ElseIf reportName = "RptFatoraReceipt" Then
                    ' Receipt labels that SimpleBinding did not recognize are matched as whole
                    ' receipt lines and recomposed field by field.
                    expression = ThermalExpression(report, label, context, result)
                ElseIf reportName = "RptFinancialVoucher" Then
                    ' Voucher labels of the form quoted text plus a formatted parameter have the
                    ' parameter value baked in.
                    expression = VoucherInlineParameter(report, label, context, result)
                ElseIf ApplyReviewedBinding(report, label, context, result, expression, format) Then
                ElseIf GenericFieldBinding(report, label, context, expression, format) Then
                Else
                    ' No known pattern: the authored value and format stay.
                    If reportHasOverrides AndAlso SimpleNumericFormat(format) AndAlso
                       Not String.IsNullOrWhiteSpace(format) Then
                        ' A plain numeric format on an unrecognized binding is reported only while
                        ' overrides are active, since without them nothing would change anyway.
                        result.Diagnostics.Add("BindingUnregistered:" & reportName & ":" & label.Label.Name)
                    End If
                End If
            ElseIf reportHasOverrides AndAlso label.Binding IsNot Nothing AndAlso
                   Not reportRegistered AndAlso label.Expression IsNot Nothing AndAlso
                   EffectivePrintVisibility(label.Label) Then
                GenericFieldBinding(report, label, context, expression, format)
            End If

            ' Each pass starts from the authored baseline, so formats never compound.
            If label.Binding IsNot Nothing AndAlso
                Not String.Equals(label.Binding.Expression, expression, StringComparison.Ordinal) Then
                ' Values are written only when they differ, so Changed reports a real change
                ' rather than a pass that merely ran.
                label.Binding.Expression = expression
                result.Changed = True
            End If
            If Not String.Equals(label.Label.TextFormatString, format, StringComparison.Ordinal) Then
                label.Label.TextFormatString = format
                result.Changed = True
            End If
        Next

        ' Voucher amount texts live in the data rows rather than in label expressions, so they are
        ' handled once per pass, after the labels.
        If reportName = "RptFinancialVoucher" Then ApplyVoucherAmountText(report, context, state, result)
        ' Duplicate diagnostics from labels that share a problem are collapsed, keeping first-seen
        ' order.
        state.LastDiagnostics = result.Diagnostics.Distinct(StringComparer.Ordinal).ToArray()
        Return result
    End Function

    ' The marble invoice combines fixed text and a number in one expression;
    ' only the known lines are recomposed.
    Private Shared Function TryMarbleNumberCompound(report As XtraReport, baseline As LabelBaseline,
                                                    context As OutputContext, result As OutputResult,
                                                    ByRef expression As String) As Boolean
        ' True means the label was recognized and needs no further handler, even when it is left
        ' unchanged; False lets ApplyReport try the next handler.
        If report.GetType().Name <> "RptMarbleInvoice" Then Return False

        ' The quantity-and-unit line is rebuilt only when an override exists, the authored format
        ' is a plain single placeholder, Quantity is a typed numeric column and UnitName is a
        ' string column.
        If baseline.Expression = "[QuantityUnit]" Then
            If Not context.Formats.GetOverride(VelratoNumberKind.Quantity).HasValue Then Return True
            If Not SimpleNumericFormat(baseline.Format) Then Return True
            If Not NumericField(report, baseline.Label, "Quantity") Then
                result.Diagnostics.Add("TypedFieldRequired:RptMarbleInvoice:Quantity")
                Return True
            End If
            Dim sourceTable = ScopedPrintTable(report, baseline.Label)
            If sourceTable Is Nothing OrElse Not sourceTable.Columns.Contains("UnitName") OrElse
               sourceTable.Columns("UnitName").DataType IsNot GetType(String) Then
                result.Diagnostics.Add("TextFieldRequired:RptMarbleInvoice:UnitName")
                Return True
            End If
            ' Example: with a resolved "n2" the expression becomes "FormatString('{0:n2}',
            ' [Quantity]) + ' ' + [UnitName]". Formatting moves into the expression because the
            ' result is text.
            expression = "FormatString('{0:" & context.Formats.ResolveFormat(VelratoNumberKind.Quantity, "") & "}', [Quantity]) + ' ' + [UnitName]"
            Return True
        End If

        Dim p As Decimal
        For Each field In {"GrossTotal", "DiscountTotal", "NetTotal"}
            ' The expression must be exactly a quoted caption, a plus sign, and a FormatString
            ' call using {0:n3} with the total parameter. For example, "'Total: ' +
            ' FormatString('{0:n3}', ?NetTotal)" matches.
            Dim match = Regex.Match(If(baseline.Expression, ""), "^'[^']*' \+ FormatString\('\{0:n3\}', \?" & field & "\)$", RegexOptions.CultureInvariant)
            If Not match.Success Then Continue For
            If Not context.Formats.GetOverride(VelratoNumberKind.Amount).HasValue Then Return True

            Dim currency As String = Nothing
            If context.TryParameter(report, field, p) AndAlso context.Formats.TryFormatValue(VelratoNumberKind.Amount, p, currency) Then
                ' Only the FormatString call is replaced with the quoted formatted value, and the
                ' caption stays. A match evaluator is used so that a "$" in the formatted text is
                ' not read as a substitution token.
                expression = Regex.Replace(baseline.Expression,
                                           "FormatString\('\{0:n3\}', \?" & field & "\)",
                                           Function(found) Quote(currency), RegexOptions.CultureInvariant)
            Else
                result.Diagnostics.Add("RawParameterRequired:RptMarbleInvoice:" & field)
            End If
            ' The first matching total ends the search whether or not its value could be
            ' formatted.
            Return True
        Next
        Return False
    End Function

    Private Shared Function ApplyReviewedBinding(report As XtraReport, baseline As LabelBaseline, context As OutputContext,
                                                 result As OutputResult, ByRef expression As String, ByRef format As String) As Boolean
        ' Reviewed specs are matched by report family and by expression after whitespace outside
        ' quotes is removed.
        Dim matches = SilaExplicitReportNumberBindings.AllReviewed().Where(
            Function(spec) spec.Family = report.GetType().Name AndAlso
                           Canonical(spec.Expression) = Canonical(baseline.Expression)).ToArray()
        Dim reviewed = matches.FirstOrDefault(Function(s) s.Control = baseline.Label.Name)
        ' Without a spec naming this control, the match is still accepted when all candidates
        ' agree on kind and data member. For example, two specs with "Amount|T" give one distinct
        ' pair and the first is used, while "Amount|T" and "Rate|T" stay ambiguous and the label
        ' is not mapped.
        If reviewed Is Nothing AndAlso matches.Select(Function(s) s.KindName & "|" & s.DataMember).Distinct().Count() = 1 Then reviewed = matches.FirstOrDefault()
        If reviewed Is Nothing Then Return False

        ' Modes starting with "preserve-" claim the label so that later handlers leave its
        ' authored values alone.
        If reviewed.Mode.StartsWith("preserve-", StringComparison.Ordinal) Then
            Return True
        End If

        Dim kind As VelratoNumberKind
        ' TryParse is case-sensitive here (ignoreCase False), so KindName must match an enum
        ' member exactly.
        If Not [Enum].TryParse(reviewed.KindName, False, kind) Then
            result.Diagnostics.Add("ReviewedBindingUnresolved:" & reviewed.Family & ":" & reviewed.Control)
            Return True
        End If
        If Not context.Formats.GetOverride(kind).HasValue Then Return True

        Dim newFormat As String = Nothing
        ' The format rewrite must succeed before anything else changes. On failure, both the
        ' expression and the format stay as authored.
        If Not TryRewriteNumericDisplayFormat(format, context.Formats.ResolveFormat(kind, String.Empty), newFormat) Then
            result.Diagnostics.Add("AuthoredNumericFormatPreserved:" & reviewed.Family & ":" & baseline.Label.Name)
            Return True
        End If

        Dim expressionText = If(baseline.Expression, String.Empty).Trim()
        ' A parameter expression "?Name" is baked into a literal string, as for simple parameter
        ' bindings.
        If expressionText.StartsWith("?", StringComparison.Ordinal) Then
            Dim formatted As String = Nothing
            Dim rawValue As Decimal
            If context.IsLiteralParameter(expressionText.Substring(1)) Then
                ' Literal parameters keep their authored text.
            ElseIf context.TryParameter(report, expressionText.Substring(1), rawValue) AndAlso
                   context.Formats.TryFormatValue(kind, rawValue, formatted) Then
                ' The value is rendered through the rewritten format, so an authored prefix or
                ' suffix around the placeholder stays in the text.
                expression = Quote(String.Format(CultureInfo.CurrentCulture, newFormat, rawValue))
                format = String.Empty
            Else
                result.Diagnostics.Add("RawParameterRequired:" & reviewed.Family & ":" & baseline.Label.Name & ":" & expressionText)
            End If
            Return True
        End If

        ' Accepts only a single bracketed field. "[a] + [b]" starts and ends with brackets, but
        ' its first "]" is not the last character, so it is rejected.
        If expressionText.StartsWith("[", StringComparison.Ordinal) AndAlso
           expressionText.EndsWith("]", StringComparison.Ordinal) AndAlso
           expressionText.IndexOf("]", StringComparison.Ordinal) = expressionText.Length - 1 Then
            ' For "[Amount]" the raw column looked for is "__Number_Amount", read through the
            ' spec's DataMember.
            Dim field = expressionText.Substring(1, expressionText.Length - 2)
            Dim rawField = "__Number_" & field
            ' A typed raw column, when present, is preferred over the display column.
            If NumericField(report, baseline.Label, rawField, reviewed.DataMember) Then
                ' Rebinding to the typed raw column lets the numeric format apply, while the
                ' display column may hold preformatted text.
                expression = "[" & rawField & "]"
            ElseIf Not NumericField(report, baseline.Label, field, reviewed.DataMember) Then
                result.Diagnostics.Add("TypedFieldRequired:" & reviewed.Family & ":" & baseline.Label.Name & ":" & field)
                Return True
            End If
        ElseIf reviewed.Mode <> "numeric-expression" AndAlso reviewed.Mode <> "conditional-legacy-numeric-expression" Then
            result.Diagnostics.Add("ReviewedCompoundProducerRequired:" & reviewed.Family & ":" & baseline.Label.Name)
            Return True
        End If

        ' Reached for bracketed fields that are typed and for accepted compound expressions.
        format = newFormat
        Return True
    End Function

    ''' <summary>
    ''' Maps a trimmed expression to a kind and to either a field or a parameter, using hard-coded
    ''' per-family shapes. Comparisons are exact, so different spacing inside the expression does
    ''' not match. On False, field and parameter are Nothing and kind keeps its previous value.
    ''' Families not listed fall through with an empty field list and return False.
    ''' </summary>
    Private Shared Function SimpleBinding(family As String, expression As String,
                                          ByRef kind As VelratoNumberKind,
                                          ByRef field As String, ByRef parameter As String) As Boolean
        field = Nothing
        parameter = Nothing
        Dim b = If(expression, String.Empty).Trim()
        Dim fields As String() = New String() {}

        Select Case family
            Case "RptFatora"
                If b = "?FatoraPCs" Then
                    kind = VelratoNumberKind.Quantity : parameter = "FatoraPCs" : Return True
                ElseIf b = "[CurrSar]" Then
                    kind = VelratoNumberKind.Price : field = "CurrSar" : Return True
                ElseIf b = "[FatoraKmia]" Then
                    kind = VelratoNumberKind.Quantity : field = "FatoraKmia" : Return True
                End If
                ' These fields are checked after the specific shapes by the shared loop at the
                ' end, which maps each one to Amount.
                fields = {"Sum", "CurrFatoraAlkhasm", "CurrFatoraAlsafy", "CurrFatoraTotal"}
            Case "RptEsal"
                If b = "[CurrSarf_da]" OrElse b = "[CurrSarf_ma]" Then
                    ' The brackets are stripped, so "[CurrSarf_da]" yields the field
                    ' "CurrSarf_da".
                    kind = VelratoNumberKind.Rate : field = b.Substring(1, b.Length - 2) : Return True
                End If
                fields = {"CurrEsalAlkhasm", "CurrEsalAlQema", "CurrEsalAlQema_da", "CurrEsalAlQema_ma"}
            Case "RptQaidHarakaGroup"
                fields = {"sum_ma", "sum_da", "TreeMelsavelBefor", "ma", "da", "TreeMelsavelAfter"}
            Case "RptMezanAlmoraja"
                ' Each field matches either its bare binding, such as "[ma1]", or its sum summary,
                ' such as "sumSum([ma1])".
                For Each p In {"ma1", "da1", "ma", "da", "ma2", "da2"}
                    If b = "[" & p & "]" OrElse b = "sumSum([" & p & "])" Then
                        kind = VelratoNumberKind.Amount : field = p : Return True
                    End If
                Next
            Case "RptFinancialVoucher"
                fields = {"Amount", "Debit", "Credit"}
                ' The list of Amount fields is set before the rate check, so "[Amount]" still
                ' reaches the shared loop when no parameter matched.
                If b = "[CurrencyRate]" Then
                    kind = VelratoNumberKind.Rate : field = "CurrencyRate" : Return True
                End If
                For Each p In {"TotalIncoming", "TotalOutgoing", "NetAmount"}
                    If b = "?" & p Then
                        kind = VelratoNumberKind.Amount : parameter = p : Return True
                    End If
                Next
            Case "RptFatoraReceipt"
                fields = {"Sum", "CurrFatoraAlsafy"}
                If b = "[Sar]" Then
                    kind = VelratoNumberKind.Price : field = "Sar" : Return True
                ElseIf b = "[FatoraKmia]" Then
                    kind = VelratoNumberKind.Quantity : field = "FatoraKmia" : Return True
                ElseIf b = "?FinalAlsafy" Then
                    kind = VelratoNumberKind.Amount : parameter = "FinalAlsafy" : Return True
                End If
        End Select

        ' Only a bare "[name]" binding of a listed field matches here.
        For Each current In fields
            If b = "[" & current & "]" Then
                kind = VelratoNumberKind.Amount : field = current : Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Finds the table behind the report's own DataSource. Unlike ResolvePrintTable, a DataSet
    ''' needs a DataMember naming one of its tables; there is no single-table fallback.
    ''' </summary>
    Private Shared Function DataTableOf(report As XtraReport) As DataTable
        Dim table = TryCast(report.DataSource, DataTable)
        If table IsNot Nothing Then Return table

        Dim view = TryCast(report.DataSource, DataView)
        If view IsNot Nothing Then Return view.Table

        Dim dataSet = TryCast(report.DataSource, DataSet)
        If dataSet IsNot Nothing AndAlso dataSet.Tables.Contains(report.DataMember) Then
            Return dataSet.Tables(report.DataMember)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' A DataSet source needs a member naming one of its tables. With no member, it resolves only
    ''' when the set has exactly one table. For example, an empty member over a two-table set
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function ResolvePrintTable(source As Object, member As String) As DataTable
        Dim table = TryCast(source, DataTable)
        If table IsNot Nothing Then Return table
        Dim view = TryCast(source, DataView)
        If view IsNot Nothing Then Return view.Table
        Dim dataSet = TryCast(source, DataSet)
        If dataSet Is Nothing Then Return Nothing
        If Not String.IsNullOrEmpty(member) AndAlso dataSet.Tables.Contains(member) Then Return dataSet.Tables(member)
        If String.IsNullOrEmpty(member) AndAlso dataSet.Tables.Count = 1 Then Return dataSet.Tables(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' A declared member takes precedence over band members. The walk stops at the first enclosing
    ''' DetailReportBand that has its own DataSource, even if that source cannot be resolved, so the
    ''' report's source is never used beneath such a band.
    ''' </summary>
    Private Shared Function ScopedPrintTable(report As XtraReport, owner As XRControl, Optional declaredMember As String = Nothing) As DataTable
        Dim member = declaredMember
        Dim current = owner.Parent
        ' Use the nearest enclosing detail report's data source and member,
        ' falling back to the report's own.
        While current IsNot Nothing AndAlso current IsNot report
            Dim detail = TryCast(current, DetailReportBand)
            If detail IsNot Nothing Then
                If String.IsNullOrEmpty(member) AndAlso Not String.IsNullOrEmpty(detail.DataMember) Then member = detail.DataMember
                If detail.DataSource IsNot Nothing Then Return ResolvePrintTable(detail.DataSource, member)
            End If
            current = current.Parent
        End While
        If String.IsNullOrEmpty(member) Then member = report.DataMember
        Return ResolvePrintTable(report.DataSource, member)
    End Function

    ''' <summary>
    ''' True only when the scoped table exists, contains the column, and the column's type is one of
    ''' the numeric types below.
    ''' </summary>
    Private Shared Function NumericField(report As XtraReport, owner As XRControl, field As String, Optional declaredMember As String = Nothing) As Boolean
        Dim table = ScopedPrintTable(report, owner, declaredMember)
        Return table IsNot Nothing AndAlso table.Columns.Contains(field) AndAlso IsNumericType(table.Columns(field).DataType)
    End Function

    ''' <summary>
    ''' Only the built-in integer and floating-point type codes count. Boolean, Char, String and
    ''' DateTime columns are not numeric.
    ''' </summary>
    Private Shared Function IsNumericType(valueType As Type) As Boolean
        Select Case Type.GetTypeCode(valueType)
            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16,
                 TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64,
                 TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Nothing and DBNull are rejected before the type check.
    ''' </summary>
    Private Shared Function IsNumericObject(value As Object) As Boolean
        Return value IsNot Nothing AndAlso Not Convert.IsDBNull(value) AndAlso IsNumericType(value.GetType())
    End Function

    ' Summary labels take the numeric override only for these functions;
    ' any other function keeps its authored format.
    Private Shared Function NativeValueSummaryAllowed(label As XRLabel) As Boolean
        ' Labels that are not running summaries always pass, so this test only stops summaries
        ' with functions such as Count.
        If label.Summary Is Nothing OrElse label.Summary.Running = SummaryRunning.None Then Return True
        Select Case label.Summary.Func
            Case SummaryFunc.Avg, SummaryFunc.Sum, SummaryFunc.Min, SummaryFunc.Max, SummaryFunc.Median
                Return True
            Case Else
                Return False
        End Select
    End Function

    ' Resolves the operand of a summary expression such as sumSum([field]) to
    ' a number kind, and reports whether it is a typed numeric field.
    Private Shared Function TryMappedValueSummaryOperand(report As XtraReport, baseline As LabelBaseline,
                                                          context As OutputContext, ByRef kind As VelratoNumberKind,
                                                          ByRef proved As Boolean) As Boolean
        ' Example: "sumSum([Debit])" yields the operand "[Debit]". True means the operand maps to
        ' a kind; proved tells whether that field is typed numeric in the label's scope.
        ' Expressions of any other shape return False and leave the other lookups to the caller.
        proved = False
        Dim match = Regex.Match(If(baseline.Expression, String.Empty),
                                 "^\s*(?:sumSum|sumAvg|sumMin|sumMax)\s*\(\s*(?<operand>\[[A-Za-z_][A-Za-z0-9_]*\])\s*\)\s*$",
                                 RegexOptions.CultureInvariant)
        If Not match.Success Then Return False

        Dim operand = match.Groups("operand").Value
        Dim field As String = Nothing
        Dim parameter As String = Nothing
        Dim numericTable As String = Nothing
        ' SimpleBinding is tried on the bare operand first. The reviewed specs are used only as a
        ' fallback and only in their field modes, since a summary needs a field operand.
        If Not SimpleBinding(report.GetType().Name, operand, kind, field, parameter) Then
            Dim matches = SilaExplicitReportNumberBindings.AllReviewed().Where(
                Function(spec) spec.Family = report.GetType().Name AndAlso
                               Canonical(spec.Expression) = Canonical(operand)).ToArray()
            Dim mapped = matches.FirstOrDefault(Function(s) s.Control = baseline.Label.Name)
            If mapped Is Nothing AndAlso matches.Select(Function(s) s.KindName & "|" & s.DataMember).Distinct().Count() = 1 Then
                mapped = matches.FirstOrDefault()
            End If
            If mapped Is Nothing OrElse Not {"numeric-field", "conditional-legacy-numeric-field"}.Contains(mapped.Mode, StringComparer.Ordinal) Then Return False
            If Not [Enum].TryParse(Of VelratoNumberKind)(mapped.KindName, False, kind) Then Return False
            numericTable = mapped.DataMember
            field = operand.Substring(1, operand.Length - 2)
        End If
        ' An operand mapped to a parameter cannot be summed, so it is treated as unmapped.
        If parameter IsNot Nothing OrElse String.IsNullOrWhiteSpace(field) Then Return False
        proved = NumericField(report, baseline.Label, field, numericTable)
        Return True
    End Function

    ''' <summary>
    ''' Decides a kind and a proof for a running summary label from three sources in order: the
    ''' summary operand, a simple binding on the whole expression, or a reviewed spec. It then
    ''' rewrites TextFormatString only when an override exists, the authored format is not
    ''' whitespace-only, and the source is proven numeric.
    ''' </summary>
    Private Shared Sub ApplyNativeSummaryTextFormat(report As XtraReport, baseline As LabelBaseline, context As OutputContext,
                                                    result As OutputResult, ByRef format As String)
        Dim kind As VelratoNumberKind
        Dim field As String = Nothing
        Dim parameter As String = Nothing
        Dim proved = False
        Dim rawValue As Decimal
        If Not TryMappedValueSummaryOperand(report, baseline, context, kind, proved) Then
            If SimpleBinding(report.GetType().Name, baseline.Expression, kind, field, parameter) Then
                ' A parameter is proven by a readable numeric value that is not marked literal; a
                ' field is proven by its own column or by its "__Number_" raw column being
                ' numeric.
                proved = If(parameter IsNot Nothing, Not context.IsLiteralParameter(parameter) AndAlso
                                                     context.TryParameter(report, parameter, rawValue),
                            NumericField(report, baseline.Label, field) OrElse
                            NumericField(report, baseline.Label, "__Number_" & field))
            Else
                Dim reviewedMatches = SilaExplicitReportNumberBindings.AllReviewed().Where(
                    Function(spec) spec.Family = report.GetType().Name AndAlso
                                   Canonical(spec.Expression) = Canonical(baseline.Expression)).ToArray()
                Dim reviewed = reviewedMatches.FirstOrDefault(Function(s) s.Control = baseline.Label.Name)
                If reviewed Is Nothing AndAlso reviewedMatches.Select(Function(s) s.KindName & "|" & s.DataMember).Distinct().Count() = 1 Then reviewed = reviewedMatches.FirstOrDefault()
                ' An unmatched expression, or one in a preserve mode, leaves the summary fully
                ' authored.
                If reviewed Is Nothing OrElse reviewed.Mode.StartsWith("preserve-", StringComparison.Ordinal) Then Return
                If Not [Enum].TryParse(Of VelratoNumberKind)(reviewed.KindName, False, kind) Then
                    result.Diagnostics.Add("NativeSummaryBindingUnresolved:" & report.GetType().Name & ":" & baseline.Label.Name)
                    Return
                End If

                Dim expressionText = If(baseline.Expression, "").Trim()
                If expressionText.StartsWith("?", StringComparison.Ordinal) Then
                    proved = Not context.IsLiteralParameter(expressionText.Substring(1)) AndAlso
                             context.TryParameter(report, expressionText.Substring(1), rawValue)
                ElseIf expressionText.StartsWith("[", StringComparison.Ordinal) AndAlso
                       expressionText.EndsWith("]", StringComparison.Ordinal) AndAlso
                       expressionText.IndexOf("]", StringComparison.Ordinal) = expressionText.Length - 1 Then
                    field = expressionText.Substring(1, expressionText.Length - 2)
                    proved = NumericField(report, baseline.Label, field, reviewed.DataMember) OrElse
                             NumericField(report, baseline.Label, "__Number_" & field, reviewed.DataMember)
                Else
                    ' Compound expressions cannot be checked against a column, so only the
                    ' reviewed mode vouches for them.
                    proved = reviewed.Mode = "numeric-expression" OrElse
                             reviewed.Mode = "conditional-legacy-numeric-expression"
                End If
            End If
        End If
        If Not context.Formats.GetOverride(kind).HasValue Then Return
        ' A whitespace-only authored format is kept as authored, matching
        ' TryRewriteNumericDisplayFormat.
        If format IsNot Nothing AndAlso format.Length > 0 AndAlso String.IsNullOrWhiteSpace(format) Then Return
        If Not proved Then
            ' A summary whose source could not be proven keeps its authored format, and the fact
            ' is reported.
            result.Diagnostics.Add("NativeSummaryRawSourceRequired:" & report.GetType().Name & ":" & baseline.Label.Name)
            Return
        End If

        Dim newFormat As String = Nothing
        If TryRewriteNumericDisplayFormat(format, context.Formats.ResolveFormat(kind, ""), newFormat) Then
            format = newFormat
        Else
            result.Diagnostics.Add("NativeSummaryFormatUnregistered:" & report.GetType().Name & ":" & baseline.Label.Name)
        End If
    End Sub

    ''' <summary>
    ''' Visible is read on the control and on each ancestor until Parent is Nothing, so a label
    ''' inside a hidden band counts as not printed.
    ''' </summary>
    Private Shared Function EffectivePrintVisibility(control As XRControl) As Boolean
        ' A hidden parent hides its descendants as well.
        Dim current = control
        While current IsNot Nothing
            If Not current.Visible Then Return False
            current = current.Parent
        End While
        Return True
    End Function

    ''' <summary>
    ''' Example: "Total: {0:n3}" with "n2" becomes "Total: {0:n2}", and "{0:#,##0.000;-#,##0.000}"
    ''' also counts as one placeholder. Formats such as "{0:c2}" or "{0:n2} / {0:n2}" fail, because
    ''' they have no recognized placeholder or more than one.
    ''' </summary>
    Private Shared Function TryRewriteNumericDisplayFormat(original As String, numericFormat As String,
                                                           ByRef rewritten As String) As Boolean
        ' An empty format takes the selected numeric format directly; a
        ' whitespace-only format is kept as authored.
        rewritten = original
        If String.IsNullOrEmpty(original) Then
            rewritten = "{0:" & numericFormat & "}"
            Return True
        End If
        If String.IsNullOrWhiteSpace(original) Then Return False

        ' Exactly one numeric placeholder is replaced; the literal text around
        ' it is kept.
        Dim placeholders = Regex.Matches(original,
                                        "\{0:(?:[nNfF]\d+|[#0,]+(?:\.[#0]+)?(?:;[-#0,.]+)?)\}",
                                        RegexOptions.CultureInvariant)
        If placeholders.Count <> 1 Then Return False
        Dim placeholder = placeholders(0)
        Dim prefix = original.Substring(0, placeholder.Index)
        Dim suffix = original.Substring(placeholder.Index + placeholder.Length)
        ' The text around the placeholder must contain no other placeholder, such as "{1}", or any
        ' stray brace.
        If Not LiteralDisplayAffix(prefix) OrElse Not LiteralDisplayAffix(suffix) Then Return False
        rewritten = prefix & "{0:" & numericFormat & "}" & suffix
        Return True
    End Function

    ''' <summary>
    ''' Braces are allowed only as the doubled escapes "{{" and "}}" of composite formatting. For
    ''' example, "{{x}}" passes and "{x" fails.
    ''' </summary>
    Private Shared Function LiteralDisplayAffix(text As String) As Boolean
        Dim i = 0
        While i < text.Length
            Dim c = text(i)
            If c = "{"c OrElse c = "}"c Then
                If i + 1 >= text.Length OrElse text(i + 1) <> c Then Return False
                i += 2
            Else
                i += 1
            End If
        End While
        Return True
    End Function

    ' Plain field bindings, optionally wrapped in a summary function, whose
    ' field is registered in the global field map.
    Private Shared Function GenericFieldBinding(report As XtraReport, baseline As LabelBaseline, context As OutputContext,
                                                ByRef expression As String, ByRef format As String) As Boolean
        ' Matches a bare field such as "[Amount]" or one wrapped in a sum summary function, such
        ' as "sumSum([Amount])".
        Dim match = Regex.Match((If(baseline.Expression, String.Empty)).Trim(),
                                "^(?:sum(?:Sum|Avg|Min|Max)\()?\[([A-Za-z_][A-Za-z0-9_]*)\]\)?$",
                                RegexOptions.CultureInvariant)
        If Not match.Success Then Return False
        Dim field = match.Groups(1).Value
        Dim kind As VelratoNumberKind
        ' The field must be in SilaNumberGlobalHooks.Fields. Unknown fields return False so the
        ' caller can report the binding.
        If Not SilaNumberGlobalHooks.Fields.TryGetValue(field, kind) Then Return False
        ' From here on the label is recognized, so True is returned even when nothing changes.
        If Not context.Formats.GetOverride(kind).HasValue Then Return True
        If format IsNot Nothing AndAlso format.Length > 0 AndAlso String.IsNullOrWhiteSpace(format) Then Return True
        ' A complex authored format or a non-numeric column leaves the label unchanged.
        If Not SimpleNumericFormat(format) OrElse Not NumericField(report, baseline.Label, field) Then Return True
        Dim newFormat As String = Nothing
        If TryRewriteNumericDisplayFormat(format, context.Formats.ResolveFormat(kind, String.Empty), newFormat) Then format = newFormat
        Return True
    End Function

    ''' <summary>
    ''' Null or empty counts as simple. Otherwise the whole format must be exactly one placeholder
    ''' with no surrounding text. For example, "{0:n3}" passes and "Total {0:n3}" fails, although
    ''' TryRewriteNumericDisplayFormat would accept the latter.
    ''' </summary>
    Private Shared Function SimpleNumericFormat(format As String) As Boolean
        Return String.IsNullOrEmpty(format) OrElse
               Regex.IsMatch(format, "^\{0:(?:[nNfF]\d+|[#0,]+(?:\.[#0]+)?(?:;[-#0,.]+)?)\}$", RegexOptions.CultureInvariant)
    End Function

    ''' <summary>
    ''' Builds a single-quoted literal for report expressions, doubling embedded quotes. For
    ''' example, it's becomes 'it''s'.
    ''' </summary>
    Private Shared Function Quote(value As String) As String
        Return "'" & value.Replace("'", "''") & "'"
    End Function

    ' Removes whitespace outside single-quoted text so two expressions can be
    ' compared; quoted text stays exact.
    Private Shared Function Canonical(expression As String) As String
        Dim result As New StringBuilder()
        Dim quoted = False
        Dim text = If(expression, String.Empty)
        Dim i = 0
        While i < text.Length
            Dim c = text(i)
            If c = "'"c Then
                result.Append(c)
                ' Inside quoted text a doubled quote is an escaped quote, so both characters are
                ' kept and the quoted state does not flip. For example, "'a  b' + [x]" becomes "'a
                ' b'+[x]".
                If quoted AndAlso i + 1 < text.Length AndAlso text(i + 1) = "'"c Then
                    result.Append("'"c)
                    i += 2
                    Continue While
                End If
                quoted = Not quoted
            ElseIf quoted OrElse Not Char.IsWhiteSpace(c) Then
                result.Append(c)
            End If
            i += 1
        End While
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Matches "FormatString('fmt', [field])" with optional whitespace after the comma. The field
    ''' name is escaped and the inner format is captured; the format cannot contain a quote.
    ''' </summary>
    Private Shared Function FieldCallPattern(field As String) As String
        Return "FormatString\('(?<format>[^']*)',\s*\[" & Regex.Escape(field) & "\]\)"
    End Function

    ''' <summary>
    ''' Example: "FormatString('{0:n3}', [Sar])" becomes "[Sar]". This lets a formatted line and an
    ''' unformatted line compare as equal.
    ''' </summary>
    Private Shared Function StripFieldFormat(expression As String, field As String) As String
        Return Regex.Replace(expression, FieldCallPattern(field), "[" & field & "]", RegexOptions.CultureInvariant)
    End Function

    ' Replaces the format of one field inside a compound expression, or wraps
    ' the bare field in a FormatString call with the selected format.
    Private Shared Function RenderField(expression As String, report As XtraReport, context As OutputContext,
                                        field As String, kind As VelratoNumberKind,
                                        result As OutputResult, control As XRLabel) As String
        ' With no override the expression is returned untouched and no diagnostic is added.
        If Not context.Formats.GetOverride(kind).HasValue Then Return expression
        If Not NumericField(report, control, field) Then
            result.Diagnostics.Add("TypedFieldRequired:" & control.Name & ":" & field)
            Return expression
        End If
        Dim pattern As String = FieldCallPattern(field)
        Dim legacyMatches = Regex.Matches(expression, pattern, RegexOptions.CultureInvariant)
        Dim replacement As String = "FormatString('{0:" & context.Formats.ResolveFormat(kind, String.Empty) & "}',[" & field & "])"
        ' Exactly one existing FormatString call for the field is replaced, but only when its
        ' inner format is a plain single placeholder. A match evaluator keeps "$" characters
        ' literal.
        If legacyMatches.Count = 1 Then
            If Not SimpleNumericFormat(legacyMatches(0).Groups("format").Value) Then
                result.Diagnostics.Add("InlineFormatUnregistered:" & control.Name & ":" & field)
                Return expression
            End If
            Return Regex.Replace(expression, pattern, Function(m) replacement, RegexOptions.CultureInvariant)
        End If
        Dim legacyField = "[" & field & "]"
        ' A bare field is wrapped only when it occurs exactly once and has no FormatString call.
        ' Two occurrences would make the target ambiguous and fall through to the diagnostic.
        If legacyMatches.Count = 0 AndAlso Regex.Matches(expression, Regex.Escape(legacyField)).Count = 1 Then
            Return expression.Replace(legacyField, replacement)
        End If
        result.Diagnostics.Add("InlineFieldUnregistered:" & control.Name & ":" & field)
        Return expression
    End Function

    Private Shared Function ThermalExpression(report As XtraReport, baseline As LabelBaseline, context As OutputContext, result As OutputResult) As String
        Dim expression = baseline.Expression
        ' Only the known receipt line shapes are recomposed; all others stay as authored.
        Dim itemExpression = "' - ' + [ItemName] + ' .' + NewLine() + '   ' +[FatoraKmia] + ' ' + [UnitName] + ' × ' + [Sar] + ' د.ل . ' + NewLine() + [ItemAledafat]"
        ' The receipt item line is compared after removing the FormatString wrappers around
        ' quantity and price and removing whitespace outside quotes, so a formatted or unformatted
        ' line matches the same shape. The quantity is then rendered first and the price second.
        If Canonical(StripFieldFormat(StripFieldFormat(expression, "FatoraKmia"), "Sar")) = Canonical(itemExpression) Then
            Return RenderField(RenderField(expression, report, context, "FatoraKmia", VelratoNumberKind.Quantity, result, baseline.Label),
                               report, context, "Sar", VelratoNumberKind.Price, result, baseline.Label)
        End If
        ' Total lines are a single amount field followed by a fixed quoted suffix.
        For Each field In {"Sum", "CurrFatoraAlsafy"}
            If Canonical(StripFieldFormat(expression, field)) = Canonical("[" & field & "] + ' د.ل . '") Then
                Return RenderField(expression, report, context, field, VelratoNumberKind.Amount, result, baseline.Label)
            End If
        Next
        ' The count line is a fixed quoted prefix plus a FormatString call on the FatoraPCs
        ' parameter. Only that call is replaced with the formatted value.
        If context.Formats.GetOverride(VelratoNumberKind.Quantity).HasValue AndAlso
           Regex.IsMatch(expression, "^\s*'الكمية :  '\s*\+\s*FormatString\('[^']*',\s*\?FatoraPCs\)\s*$", RegexOptions.CultureInvariant) Then
            If context.IsLiteralParameter("FatoraPCs") Then Return expression
            Dim replacement As String = Nothing
            Dim count As Decimal
            ' The label text stays; only the formatted count is replaced.
            If context.TryParameter(report, "FatoraPCs", count) AndAlso
               context.Formats.TryFormatValue(VelratoNumberKind.Quantity, count, replacement) Then
                Return Regex.Replace(expression,
                                     "FormatString\('[^']*',\s*\?FatoraPCs\)",
                                     Function(m) Quote(replacement),
                                     RegexOptions.CultureInvariant)
            End If
            ' If the value could not be read or formatted, the expression stays authored and the
            ' format check below still runs.
            result.Diagnostics.Add("RawParameterRequired:RptFatoraReceipt:FatoraPCs")
        End If

        ' A plain numeric format on an unrecognized receipt line is reported, because it is not
        ' rewritten here.
        If Not String.IsNullOrEmpty(baseline.Format) AndAlso SimpleNumericFormat(baseline.Format) Then
            result.Diagnostics.Add("ThermalBindingUnregistered:" & baseline.Label.Name)
        End If
        Return expression
    End Function

    ''' <summary>
    ''' Recognizes voucher labels made of a quoted caption and one FormatString call on a total
    ''' parameter. The call is replaced with the quoted amount formatted under the Amount override.
    ''' Without that override the expression is returned as authored.
    ''' </summary>
    Private Shared Function VoucherInlineParameter(report As XtraReport, baseline As LabelBaseline, context As OutputContext, result As OutputResult) As String
        Dim expression = baseline.Expression
        If Not context.Formats.GetOverride(VelratoNumberKind.Amount).HasValue Then Return expression
        For Each field In {"TotalIncoming", "TotalOutgoing", "NetAmount"}
            Dim inlinePattern As String = "^\s*'[^']*'\s*\+\s*FormatString\('(?<format>[^']*)',\s*\?" & field & "\)\s*$"
            Dim inline = Regex.Match(expression, inlinePattern, RegexOptions.CultureInvariant)
            If inline.Success Then
                ' An inline format that is not a plain single placeholder is kept, and the loop
                ' stops for this label.
                If Not SimpleNumericFormat(inline.Groups("format").Value) Then
                    result.Diagnostics.Add("InlineParameterFormatUnregistered:" & baseline.Label.Name & ":" & field)
                    Return expression
                End If
                Dim replacement As String = Nothing
                Dim amount As Decimal
                If context.TryParameter(report, field, amount) AndAlso
                   context.Formats.TryFormatValue(VelratoNumberKind.Amount, amount, replacement) Then
                    Return Regex.Replace(expression,
                                         "FormatString\('[^']*',\s*\?" & field & "\)",
                                         Function(m) Quote(replacement),
                                         RegexOptions.CultureInvariant)
                End If
                ' The expression is left unchanged, so the remaining field patterns cannot match
                ' it and the format check still runs.
                result.Diagnostics.Add("RawParameterRequired:RptFinancialVoucher:" & field)
            End If
        Next
        ' AmountText bindings are excluded because ApplyVoucherAmountText rewrites that column's
        ' data.
        If expression <> "[AmountText]" AndAlso Not String.IsNullOrEmpty(baseline.Format) AndAlso SimpleNumericFormat(baseline.Format) Then
            result.Diagnostics.Add("VoucherBindingUnregistered:" & baseline.Label.Name)
        End If
        Return expression
    End Function

    ''' <summary>
    ''' Keeps the voucher's AmountText column in step with the Amount override while remembering
    ''' each row's own text. Each row's baseline records its original text, the last text written
    ''' here and the last raw amount, so outside edits and amount changes can be told apart.
    ''' </summary>
    Private Shared Sub ApplyVoucherAmountText(report As XtraReport, context As OutputContext, state As ReportBaseline, result As OutputResult)
        Dim table = DataTableOf(report)
        ' A different bound table makes the stored rows meaningless, so the state starts over for
        ' the new table.
        If Not ReferenceEquals(table, state.AmountTable) Then
            state.AmountTexts.Clear()
            state.AmountTable = table
        End If

        ' Both columns are needed. A missing column is reported only while an Amount override
        ' would have applied.
        If table Is Nothing OrElse Not table.Columns.Contains("AmountText") OrElse Not table.Columns.Contains("Amount") Then
            If context.Formats.GetOverride(VelratoNumberKind.Amount).HasValue Then
                result.Diagnostics.Add("VoucherAmountSourceRequired")
            End If
            Return
        End If

        ' Rows that were deleted, detached or moved to another table are collected first, because
        ' the dictionary cannot be changed while it is being enumerated.
        Dim detached = state.AmountTexts.Keys.Where(Function(row)
            Return row.RowState = DataRowState.Detached OrElse row.RowState = DataRowState.Deleted OrElse
                   Not ReferenceEquals(row.Table, table)
        End Function).ToArray()
        ' Forget rows that left the table.
        For Each row In detached
            state.AmountTexts.Remove(row)
        Next

        ' Example: on the first pass, "1,234.500" is stored as the original and the formatted
        ' "1,234.50" is written. Later passes find the last emitted text and the same amount, so
        ' the original is kept and the same text is produced again.
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim current = Convert.ToString(row("AmountText"), CultureInfo.CurrentCulture)
            Dim amount = row("Amount")
            Dim baseline As AmountTextBaseline = Nothing
            If Not state.AmountTexts.TryGetValue(row, baseline) Then
                baseline = New AmountTextBaseline(current, amount)
                state.AmountTexts.Add(row, baseline)
            ElseIf Not String.Equals(current, baseline.LastEmittedText, StringComparison.Ordinal) Then
                ' The text was changed elsewhere; it becomes the new original.
                baseline.OriginalText = current
            ElseIf Not Object.Equals(amount, baseline.LastRawAmount) Then
                ' The amount changed, so the previous original text is stale.
                If IsNumericObject(amount) Then
                    ' The original is rebuilt from the new amount with three fixed decimals. For
                    ' example, 1234.5 becomes "1,234.500" under en-US.
                    baseline.OriginalText = CType(amount, IFormattable).ToString("#,##0.000;-#,##0.000", CultureInfo.CurrentCulture)
                Else
                    baseline.OriginalText = current
                End If
            End If

            ' The original text is used whenever the Amount format cannot produce text, for
            ' example when no override is active, so the row falls back to its own wording.
            Dim fallback = baseline.OriginalText
            Dim display As String = Nothing
            If context.Formats.TryFormatValue(VelratoNumberKind.Amount, amount, display) Then
                fallback = display
            End If
            ' The row is written only when its text really changes, so Changed stays accurate and
            ' no needless row edits occur.
            If Not String.Equals(current, fallback, StringComparison.Ordinal) Then
                row("AmountText") = fallback
                result.Changed = True
            End If
            ' Both values are recorded after every row, so the next pass can tell its own writes
            ' from outside changes.
            baseline.LastRawAmount = amount
            baseline.LastEmittedText = fallback
        Next
    End Sub

    ''' <summary>
    ''' Writes an amount in words. The whole part comes from the legacy callback; the fraction and
    ''' the sign are derived from the amount as shown under the Amount override. Without a snapshot,
    ''' without an Amount override, or when the value cannot be formatted, the legacy text for the
    ''' full amount is returned.
    ''' </summary>
    Public Shared Function AmountWords(snapshot As VelratoNumberFormat.Snapshot,
                                       amount As Decimal,
                                       currency As String,
                                       subcurrency As String,
                                       legacy As Func(Of Decimal, String, String, String)) As String
        If legacy Is Nothing Then Throw New ArgumentNullException(NameOf(legacy))
        If snapshot Is Nothing OrElse Not snapshot.GetOverride(VelratoNumberKind.Amount).HasValue Then
            Return legacy(amount, currency, subcurrency)
        End If

        ' The override value is the number of decimal places used for the fraction below.
        Dim decimals = snapshot.GetOverride(VelratoNumberKind.Amount).Value
        Dim gross As String = Nothing
        If Not snapshot.TryFormatValue(VelratoNumberKind.Amount, amount, gross) Then
            Return legacy(amount, currency, subcurrency)
        End If

        Dim nf = CultureInfo.CurrentCulture.NumberFormat
        Dim shownGross = gross.Trim()
        ' Negativity is read from the displayed text, either from the culture's negative sign or
        ' from enclosing parentheses. The words therefore follow what is printed, including an
        ' amount that rounds to zero.
        Dim shownNegative = (Not String.IsNullOrEmpty(nf.NegativeSign) AndAlso
                             shownGross.Contains(nf.NegativeSign)) OrElse
                            (shownGross.StartsWith("(", StringComparison.Ordinal) AndAlso
                             shownGross.EndsWith(")", StringComparison.Ordinal))

        ' The whole part is written by the legacy words; the shown fraction is
        ' appended as "(residue of 10^decimals)".
        Dim magnitudeText = Math.Abs(amount).ToString("f" & decimals.ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        ' |amount| is rounded to the decimal count and parsed back. For example, -12.3456 with 2
        ' decimals gives "12.35", a shown magnitude of 12.35 and a whole part of 12.
        Dim shownMagnitude = Decimal.Parse(magnitudeText, NumberStyles.Number, CultureInfo.InvariantCulture)
        Dim wholeMagnitude = Decimal.Truncate(shownMagnitude)
        Dim words = legacy(wholeMagnitude, currency, subcurrency)
        ' A zero amount whose legacy words are blank gets a fixed zero phrase built from the
        ' currency name. For example, 0.004 with 2 decimals shows as 0.00 and takes this path.
        If shownMagnitude = 0D AndAlso String.IsNullOrWhiteSpace(words) Then words = "فقط صفر " & currency & " لاغير"

        If decimals > 0 AndAlso shownMagnitude <> wholeMagnitude Then
            ' The digits after the point form the residue ("35" in the example), and place becomes
            ' "100". The fraction reads as the residue out of place, followed by the currency.
            Dim residue = magnitudeText.Substring(magnitudeText.IndexOf("."c) + 1)
            Dim place = CInt(10 ^ decimals).ToString(CultureInfo.InvariantCulture)
            Dim part = "(" & residue & " من " & place & ") " & currency
            ' With no whole part, only the fraction phrase is emitted, framed by the same fixed
            ' opening and closing words.
            If wholeMagnitude = 0D Then
                words = "فقط " & part & " لاغير"
            ElseIf words.EndsWith("لاغير", StringComparison.Ordinal) Then
                words = words.Substring(0, words.Length - "لاغير".Length).TrimEnd() & " و " & part & " لاغير"
            Else
                words = words & " و " & part
            End If
        End If

        ' A sign prefix is added only for shown negatives and only once, whether or not the legacy
        ' words already carry it.
        If Not shownNegative OrElse words.StartsWith("فقط سالب ", StringComparison.Ordinal) _
           OrElse words.StartsWith("سالب ", StringComparison.Ordinal) Then Return words
        If words.StartsWith("فقط ", StringComparison.Ordinal) Then
            Return "فقط سالب " & words.Substring("فقط ".Length)
        End If
        Return "سالب " & words
    End Function

    Public Shared Function TextOrLegacy(snapshot As VelratoNumberFormat.Snapshot, kind As VelratoNumberKind,
                                        raw As Object, legacyText As String) As String
        Dim formatted As String = Nothing
        ' The configured text is used when the snapshot formats the raw value; otherwise,
        ' including for a Nothing snapshot, the caller's legacy text is returned.
        If snapshot IsNot Nothing AndAlso snapshot.TryFormatValue(kind, raw, formatted) Then Return formatted
        Return legacyText
    End Function

    ' Renders the voucher currency caption; only the trailing exchange-rate
    ' segment of the legacy caption is replaced by the configured rate format.
    Public Shared Function VoucherCurrencyCaption(snapshot As VelratoNumberFormat.Snapshot,
                                                  currency As String, rate As Decimal,
                                                  legacy As Func(Of String, Decimal, String)) As String
        If legacy Is Nothing Then Throw New ArgumentNullException(NameOf(legacy))
        Dim label = legacy(currency, rate)
        If snapshot Is Nothing Then Return label
        Dim formatted As String = Nothing
        If Not snapshot.TryFormatValue(VelratoNumberKind.Rate, rate, formatted) Then Return label
        ' The legacy caption ends with the rate written with up to four decimals in invariant
        ' culture, for example 4.8125 or 3.5. The caption is changed only when it ends in exactly
        ' that segment.
        Dim legacySegment = "   |   الصرف: " & rate.ToString("0.####", CultureInfo.InvariantCulture)
        If Not label.EndsWith(legacySegment, StringComparison.Ordinal) Then Return label
        Return label.Substring(0, label.Length - legacySegment.Length) & "   |   الصرف: " & formatted
    End Function

    ''' <summary>
    ''' Holds one view's override state: the snapshot in use, a baseline per summary item, the
    ''' layout lease depths, and the event hooks. The view is registered in GridOwners. Every
    ''' summary write goes through ApplySummaryNumberFormats, which compares formats against their
    ''' baselines so that outside edits become the new authored formats.
    ''' </summary>
    Private NotInheritable Class GridAttachment
        Implements IDisposable

        ''' <summary>
        ''' OriginalFormat is the authored format and LastEmittedFormat is what was last written to
        ''' the item. When the item's current format differs from LastEmittedFormat, something else
        ''' changed it, and that value becomes the new original.
        ''' </summary>
        Private NotInheritable Class SummaryBaseline
            Public ReadOnly Item As GridSummaryItem
            Public Field As String
            Public OriginalFormat As String
            Public LastEmittedFormat As String

            Public Sub New(item As GridSummaryItem, field As String)
                Me.Item = item
                Me.Field = field
                OriginalFormat = item.DisplayFormat
                LastEmittedFormat = item.DisplayFormat
            End Sub
        End Class

        ' While a layout is restored, summary formats are left alone; afterwards
        ' the restored formats become the new baseline.
        Private NotInheritable Class LayoutRestoreLease
            Implements IDisposable

            Private ReadOnly Owner As GridAttachment
            Private disposed As Boolean

            Public Sub New(owner As GridAttachment)
                Me.Owner = owner
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                ' Repeated Dispose calls are ignored, so the depth is decremented only once per
                ' lease.
                If disposed Then Return
                disposed = True
                Owner._layoutRestoreDepth -= 1
                ' Only the outermost restore lease re-baselines, and only while the attachment is
                ' alive.
                If Owner._layoutRestoreDepth = 0 AndAlso Not Owner._disposed Then Owner.AuthoredLayoutRestored()
            End Sub
        End Class

        ' While a layout is captured, the authored summary formats are in place.
        Private NotInheritable Class LayoutCaptureLease
            Implements IDisposable

            Private ReadOnly Owner As GridAttachment
            Private disposed As Boolean

            Public Sub New(owner As GridAttachment)
                Me.Owner = owner
            End Sub

            ''' <summary>
            ''' On release, formats are reapplied with ownership checked again. While an outer
            ''' capture lease is still open, ApplySummaryNumberFormats forces the authored formats,
            ''' so only the last release actually restores the overrides.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                If disposed Then Return
                disposed = True
                Owner._layoutCaptureDepth -= 1
                If Not Owner._disposed AndAlso Not Owner._owner.IsDisposed AndAlso
                    Not Owner._owner.Disposing Then _
                    Owner.ApplySummaryNumberFormats(Owner.StillOwnCompany())
            End Sub
        End Class

        Private ReadOnly _owner As Control
        Private ReadOnly _view As GridView
        Private ReadOnly _source As String
        Private ReadOnly _liveSource As Func(Of String)
        Private ReadOnly _fields As Dictionary(Of String, VelratoNumberKind)
        Private ReadOnly _legacyDisplay As Action(Of CustomColumnDisplayTextEventArgs)
        Private ReadOnly _rawDisplayValue As Func(Of CustomColumnDisplayTextEventArgs, Object)
        ''' <summary>
        ''' Replaced by SettingsSaved when settings for the same source are saved.
        ''' </summary>
        Private _snapshot As VelratoNumberFormat.Snapshot
        Private ReadOnly _summaryFormats As New List(Of SummaryBaseline)()
        ''' <summary>
        ''' Records whether the last summary pass applied overrides. DisplayValue compares it with
        ''' the current ownership to detect a source switch and queue a reconcile.
        ''' </summary>
        Private _summaryOwnsCompany As Boolean = True
        Private _layoutCaptureDepth As Integer
        Private _layoutRestoreDepth As Integer
        ''' <summary>
        ''' Guards against re-entry when handlers fire while formats are being applied or restored.
        ''' </summary>
        Private _applyingSummaryFormats As Boolean
        ''' <summary>
        ''' Ensures at most one reconcile is pending on the owner's message queue.
        ''' </summary>
        Private _summaryRefreshQueued As Boolean
        ''' <summary>
        ''' The summary collections whose CollectionChanged event is currently hooked, kept so they
        ''' can be unhooked.
        ''' </summary>
        Private ReadOnly _summaryCollections As New List(Of GridSummaryItemCollection)()
        ''' <summary>
        ''' Greater than zero while ReadLegacy is reading display text; DisplayValue then keeps the
        ''' legacy result.
        ''' </summary>
        Private _legacyReads As Integer
        Private _disposed As Boolean

        Public Sub New(owner As Control, view As GridView, source As String, liveSource As Func(Of String),
                       fields As IDictionary(Of String, VelratoNumberKind),
                       legacyDisplay As Action(Of CustomColumnDisplayTextEventArgs),
                       rawDisplayValue As Func(Of CustomColumnDisplayTextEventArgs, Object),
                       Optional capturedSnapshot As VelratoNumberFormat.Snapshot = Nothing)
            If owner Is Nothing OrElse view Is Nothing OrElse liveSource Is Nothing OrElse fields Is Nothing Then Throw New ArgumentNullException()
            _owner = owner
            _view = view
            _source = source
            _liveSource = liveSource
            ' The field map is copied into a private ordinal dictionary, so later changes to the
            ' caller's map do not affect this attachment.
            _fields = New Dictionary(Of String, VelratoNumberKind)(fields, StringComparer.Ordinal)
            _legacyDisplay = legacyDisplay
            _rawDisplayValue = rawDisplayValue
            ' Without a supplied snapshot, the settings are captured for the source the grid was
            ' attached with.
            _snapshot = If(capturedSnapshot, VelratoNumberFormat.Capture(source))

            ' Initial baselines cover summaries of mapped fields. SynchronizeSummaryItems then
            ' adds every other item in the view, so unmapped summaries are tracked too.
            For Each column As GridColumn In view.Columns
                If _fields.ContainsKey(column.FieldName) Then
                    For Each item As GridColumnSummaryItem In column.Summary
                        _summaryFormats.Add(New SummaryBaseline(item, column.FieldName))
                    Next
                End If
            Next
            For Each item As GridGroupSummaryItem In view.GroupSummary
                If _fields.ContainsKey(item.FieldName) Then
                    _summaryFormats.Add(New SummaryBaseline(item, item.FieldName))
                End If
            Next
            ' Overrides are applied at once, without checking the live source.
            ApplySummaryNumberFormats(active:=True)
            AddHandler view.ColumnChanged, AddressOf SummaryStructureChanged
            AddHandler view.DataSourceChanged, AddressOf SummaryStructureChanged
            AddHandler view.GridMenuItemClick, AddressOf SummaryMenuChanging
            AddHandler owner.VisibleChanged, AddressOf SummaryStructureChanged
            AddHandler view.CustomColumnDisplayText, AddressOf DisplayValue
            AddHandler owner.Disposed, AddressOf OwnerDisposed
            AddHandler view.Disposed, AddressOf OwnerDisposed
            AddHandler VelratoNumberFormat.SettingsSaved, AddressOf SettingsSaved
        End Sub

        ''' <summary>
        ''' The depth is raised before the format pass, so that pass and any nested one see the
        ''' authored formats. If the pass throws, disposing the lease undoes the depth before the
        ''' exception propagates.
        ''' </summary>
        Public Function EnterLayoutCapture() As IDisposable
            _layoutCaptureDepth += 1
            Dim lease = New LayoutCaptureLease(Me)
            Try
                ApplySummaryNumberFormats(active:=False)
                Return lease
            Catch
                lease.Dispose()
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Authored formats are put back only when the first lease opens. After that the depth
        ''' blocks every summary update until the last lease is disposed.
        ''' </summary>
        Public Function EnterLayoutRestore() As IDisposable
            If _layoutRestoreDepth = 0 Then ApplySummaryNumberFormats(active:=False)
            _layoutRestoreDepth += 1
            Return New LayoutRestoreLease(Me)
        End Function

        ' A freshly loaded layout is the new authored baseline.
        Public Sub AuthoredLayoutRestored()
            ' Clearing the baselines makes SynchronizeSummaryItems record each item's current,
            ' restored format as authored.
            _summaryFormats.Clear()
            ApplySummaryNumberFormats(StillOwnCompany())
        End Sub

        ' Keeps the watched summary collections and the summary baselines in
        ' step with the view's current columns and group summaries.
        Private Sub SynchronizeSummaryItems()
            ' The group summary collection and each column's summary collection are watched, so
            ' added or removed items trigger a fresh pass.
            Dim current As New List(Of GridSummaryItemCollection) From {DirectCast(_view.GroupSummary, GridSummaryItemCollection)}
            Dim currentItems As New List(Of Tuple(Of GridSummaryItem, String))()
            For Each column As GridColumn In _view.Columns
                current.Add(DirectCast(column.Summary, GridSummaryItemCollection))
                For Each item As GridColumnSummaryItem In column.Summary
                    Dim fieldName As String
                    ' A column summary without its own FieldName is filed under its column's
                    ' field.
                    If Not String.IsNullOrEmpty(item.FieldName) Then
                        fieldName = item.FieldName
                    Else
                        fieldName = If(column.FieldName, String.Empty)
                    End If
                    currentItems.Add(Tuple.Create(Of GridSummaryItem, String)(item, fieldName))
                Next
            Next
            For Each item As GridGroupSummaryItem In _view.GroupSummary
                currentItems.Add(Tuple.Create(Of GridSummaryItem, String)(item, If(item.FieldName, String.Empty)))
            Next
            ' Collections that no longer belong to the view are unhooked, so they do not keep
            ' calling back into this attachment.
            For Each entry In _summaryCollections.Where(Function(c) Not current.Any(Function(existing) ReferenceEquals(existing, c))).ToArray()
                RemoveHandler entry.CollectionChanged, AddressOf SummaryStructureChanged
                _summaryCollections.Remove(entry)
            Next
            For Each collection In current
                If Not _summaryCollections.Any(Function(existing) ReferenceEquals(existing, collection)) Then
                    AddHandler collection.CollectionChanged, AddressOf SummaryStructureChanged
                    _summaryCollections.Add(collection)
                End If
            Next

            ' Items no longer in the view get their original format back and
            ' are forgotten.
            For Each baseline In _summaryFormats.Where(Function(b) Not currentItems.Any(Function(pair) ReferenceEquals(b.Item, pair.Item1))).ToArray()
                RestoreSummaryFormat(baseline)
                _summaryFormats.Remove(baseline)
            Next
            ' New items get a baseline; known items take their current field.
            For Each item In currentItems
                Dim known = _summaryFormats.FirstOrDefault(Function(b) ReferenceEquals(b.Item, item.Item1))
                If known Is Nothing Then
                    _summaryFormats.Add(New SummaryBaseline(item.Item1, item.Item2))
                Else
                    known.Field = item.Item2
                End If
            Next
        End Sub

        ''' <summary>
        ''' Example: authored "{0:n3}", emitted "{0:n2}" and current "{0:n2}" are set back to
        ''' "{0:n3}". If the current format is "{0:n0}" instead, it was changed elsewhere, so it
        ''' becomes the original and stays.
        ''' </summary>
        Private Sub RestoreSummaryFormat(baseline As SummaryBaseline)
            Dim current = baseline.Item.DisplayFormat
            If Not String.Equals(current, baseline.LastEmittedFormat, StringComparison.Ordinal) Then
                baseline.OriginalFormat = current
            End If
            If Not String.Equals(current, baseline.OriginalFormat, StringComparison.Ordinal) Then
                baseline.Item.DisplayFormat = baseline.OriginalFormat
            End If
            baseline.LastEmittedFormat = baseline.OriginalFormat
        End Sub

        Private Sub SummaryStructureChanged(sender As Object, e As EventArgs)
            ' Structural changes during a format pass or a layout restore are ignored. Otherwise
            ' the summaries are re-synchronized and formatted for the current ownership.
            If _disposed OrElse _applyingSummaryFormats OrElse _layoutRestoreDepth > 0 Then Return
            ApplySummaryNumberFormats(StillOwnCompany())
        End Sub

        ' The summary menu changes the clicked item's format; restore its
        ' original first, then reapply the formats after the menu has finished.
        Private Sub SummaryMenuChanging(sender As Object, e As GridMenuItemClickEventArgs)
            If _disposed OrElse _applyingSummaryFormats OrElse _layoutRestoreDepth > 0 OrElse
               e.Handled Then Return

            ' The clicked item gets its authored format back before the menu acts, so the menu
            ' works on authored formats.
            If e.SummaryItem IsNot Nothing Then
                Dim baseline = _summaryFormats.FirstOrDefault(Function(b) ReferenceEquals(b.Item, e.SummaryItem))
                If baseline IsNot Nothing Then
                    _applyingSummaryFormats = True
                    Try
                        RestoreSummaryFormat(baseline)
                    Finally
                        _applyingSummaryFormats = False
                    End Try
                End If
            End If

            ' The override is reapplied later on the UI queue, after the menu command has
            ' finished.
            QueueSummaryReconcile()
        End Sub

        Private Sub QueueSummaryReconcile()
            ' BeginInvoke needs a live window handle. Without one, nothing is queued and the next
            ' structural change or display pass reconciles instead.
            If _disposed OrElse _summaryRefreshQueued OrElse Not _owner.IsHandleCreated _
               OrElse _owner.IsDisposed OrElse _owner.Disposing Then Return
            _summaryRefreshQueued = True
            Try
                _owner.BeginInvoke(New MethodInvoker(Sub()
                                                          _summaryRefreshQueued = False
                                                          If Not _disposed AndAlso _layoutRestoreDepth = 0 Then
                                                              ApplySummaryNumberFormats(StillOwnCompany())
                                                          End If
                                                      End Sub))
            Catch ex As InvalidOperationException
                ' BeginInvoke can throw when the handle is gone; the flag is cleared so a later
                ' request can queue again.
                _summaryRefreshQueued = False
            End Try
        End Sub

        ''' <summary>
        ''' When active is True, summaries whose result is a value of a mapped field take that
        ''' field's override; otherwise every tracked item gets its authored format back. Nothing
        ''' runs during a restore lease or while a pass is already running.
        ''' </summary>
        Private Sub ApplySummaryNumberFormats(active As Boolean)
            If _applyingSummaryFormats OrElse _layoutRestoreDepth > 0 Then Return
            _applyingSummaryFormats = True
            Try
                ' A layout capture always sees the authored formats.
                If _layoutCaptureDepth > 0 Then active = False
                SynchronizeSummaryItems()
                For Each baseline In _summaryFormats
                    Dim current = baseline.Item.DisplayFormat
                    ' An outside edit since the last pass becomes the new authored format.
                    If Not String.Equals(current, baseline.LastEmittedFormat, StringComparison.Ordinal) Then
                        baseline.OriginalFormat = current
                    End If

                    Dim desired = baseline.OriginalFormat
                    Dim candidate As VelratoNumberKind
                    ' Only summaries whose result is a value of the field take
                    ' the field's number format.
                    Dim numericResult As Boolean =
                        baseline.Item.SummaryType = SummaryItemType.Sum OrElse
                        baseline.Item.SummaryType = SummaryItemType.Average OrElse
                        baseline.Item.SummaryType = SummaryItemType.Min OrElse
                        baseline.Item.SummaryType = SummaryItemType.Max
                    ' Count and custom summaries always keep their authored format.
                    If active AndAlso numericResult AndAlso
                        _fields.TryGetValue(baseline.Field, candidate) AndAlso _snapshot.GetOverride(candidate).HasValue Then
                        Dim rewritten As String = Nothing
                        ' An empty summary format stays empty, unlike report labels, where an
                        ' empty format takes the configured one directly.
                        If Not String.IsNullOrEmpty(desired) AndAlso
                           VelratoNumberDisplayHooks.TryRewriteNumericDisplayFormat(desired, _snapshot.ResolveFormat(candidate, ""), rewritten) Then
                            desired = rewritten
                        ElseIf Not String.IsNullOrEmpty(desired) Then
                            ' A summary format that cannot be rewritten keeps its authored text,
                            ' and a warning is traced.
                            Trace.TraceWarning("SummaryFormatUnregistered:" & baseline.Field)
                        End If
                    End If

                    If Not String.Equals(current, desired, StringComparison.Ordinal) Then baseline.Item.DisplayFormat = desired
                    ' The last emitted format is recorded for every item, changed or not, so the
                    ' next pass can detect outside edits.
                    baseline.LastEmittedFormat = desired
                Next
                _summaryOwnsCompany = active
            Finally
                _applyingSummaryFormats = False
            End Try
        End Sub

        ''' <summary>
        ''' Ownership holds while the live source equals the source the grid was attached with,
        ''' compared ordinally. A disposed attachment or owner, or a failing live-source callback,
        ''' counts as not owned.
        ''' </summary>
        Private Function StillOwnCompany() As Boolean
            If _disposed OrElse _owner.IsDisposed OrElse _owner.Disposing Then Return False
            Try
                Return String.Equals(_source, _liveSource(), StringComparison.Ordinal)
            Catch ex As Exception
                ' A failed read counts as a changed source.
                Return False
            End Try
        End Function

        Public Function ReadLegacy(rowHandle As Integer, column As GridColumn) As String
            ' The counter is balanced in Finally, so an exception from the read cannot leave
            ' DisplayValue stuck on legacy text.
            _legacyReads += 1
            Try
                Return _view.GetRowCellDisplayText(rowHandle, column)
            Finally
                _legacyReads -= 1
            End Try
        End Function

        Private Sub DisplayValue(sender As Object, e As CustomColumnDisplayTextEventArgs)
            Dim candidate As VelratoNumberKind
            ' Only columns of mapped fields are touched; other columns keep whatever the grid
            ' produces.
            If _disposed OrElse e.Column Is Nothing OrElse Not _fields.TryGetValue(e.Column.FieldName, candidate) Then Return

            ' The legacy display runs first; the configured format replaces it only
            ' while the grid still shows the source it was attached to.
            If _legacyDisplay IsNot Nothing Then _legacyDisplay(e)
            If _legacyReads > 0 Then Return
            ' After a source switch the legacy text stays. If the summaries still carry overrides,
            ' a reconcile is queued to restore their authored formats.
            If Not StillOwnCompany() Then
                If _summaryOwnsCompany Then
                    QueueSummaryReconcile()
                End If
                Return
            End If
            ' Ownership has returned while the summaries are still authored, so a reconcile is
            ' queued to reapply the overrides.
            If Not _summaryOwnsCompany Then
                QueueSummaryReconcile()
            End If

            Dim value As String = Nothing
            ' The value is taken from the raw-value callback when one was given, otherwise from
            ' the cell value. If formatting fails, the legacy text stays.
            If _snapshot.TryFormatValue(candidate, If(_rawDisplayValue Is Nothing, e.Value, _rawDisplayValue(e)), value) Then e.DisplayText = value
        End Sub

        Private Sub SettingsSaved(snapshot As VelratoNumberFormat.Snapshot)
            ' Only snapshots from the same source are taken. A disposed owner or one without a
            ' handle ignores the event.
            If _disposed OrElse snapshot Is Nothing OrElse Not _snapshot.SameSourceAs(snapshot) OrElse
               _owner.IsDisposed OrElse _owner.Disposing OrElse Not _owner.IsHandleCreated Then Return
            If _owner.InvokeRequired Then
                Try
                    ' When saved off the UI thread, the same method is queued on the owner's
                    ' thread. An InvalidOperationException from a closing handle is ignored.
                    _owner.BeginInvoke(New Action(Of VelratoNumberFormat.Snapshot)(AddressOf SettingsSaved), snapshot)
                Catch ex As InvalidOperationException
                End Try
            Else
                ' The snapshot is replaced, the summaries are reformatted, and the view is
                ' invalidated so the cells redraw through DisplayValue with the new formats.
                _snapshot = snapshot
                ApplySummaryNumberFormats(StillOwnCompany())
                _view.Invalidate()
            End If
        End Sub

        Private Sub OwnerDisposed(sender As Object, e As EventArgs)
            Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _disposed Then Return
            _disposed = True
            Dim current As GridAttachment = Nothing
            ' The view is unregistered only while this attachment is still the registered one, so
            ' disposing a replaced attachment does not remove its successor.
            If GridOwners.TryGetValue(_view, current) AndAlso ReferenceEquals(current, Me) Then GridOwners.Remove(_view)
            ' Put the authored summary formats back before detaching.
            Try
                ' Passing False writes the authored summary formats back. Unhooking runs in
                ' Finally, so it happens even when the grid is already gone.
                If Not _owner.IsDisposed AndAlso Not _owner.Disposing Then ApplySummaryNumberFormats(False)
            Catch ex As ObjectDisposedException
                ' The grid is already gone; nothing is left to restore.
            Finally
                For Each collection In _summaryCollections
                    RemoveHandler collection.CollectionChanged, AddressOf SummaryStructureChanged
                Next
                _summaryCollections.Clear()
                RemoveHandler _view.ColumnChanged, AddressOf SummaryStructureChanged
                RemoveHandler _view.DataSourceChanged, AddressOf SummaryStructureChanged
                RemoveHandler _view.GridMenuItemClick, AddressOf SummaryMenuChanging
                RemoveHandler _owner.VisibleChanged, AddressOf SummaryStructureChanged
                RemoveHandler _view.CustomColumnDisplayText, AddressOf DisplayValue
                RemoveHandler _owner.Disposed, AddressOf OwnerDisposed
                RemoveHandler _view.Disposed, AddressOf OwnerDisposed
                RemoveHandler VelratoNumberFormat.SettingsSaved, AddressOf SettingsSaved
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Holds everything a report pass needs: the format snapshot, raw decimal values supplied by
    ''' the caller for named parameters, and the names of parameters whose authored text must stay.
    ''' Both collections are copied into private ordinal containers at construction.
    ''' </summary>
    Public NotInheritable Class OutputContext
        Public ReadOnly Formats As VelratoNumberFormat.Snapshot
        Private ReadOnly _rawParameters As Dictionary(Of String, Decimal)
        Private ReadOnly _literalParameters As HashSet(Of String)

        Public Sub New(formats As VelratoNumberFormat.Snapshot,
                       Optional rawParameters As IDictionary(Of String, Decimal) = Nothing,
                       Optional literalParameters As IEnumerable(Of String) = Nothing)
            If formats Is Nothing Then Throw New ArgumentNullException(NameOf(formats))
            Me.Formats = formats
            _rawParameters = New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
            _literalParameters = New HashSet(Of String)(If(literalParameters, Enumerable.Empty(Of String)()), StringComparer.Ordinal)
            If rawParameters IsNot Nothing Then
                For Each entry In rawParameters
                    _rawParameters.Add(entry.Key, entry.Value)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns a new context in which the named parameter has no raw value and is marked
        ''' literal, so that parameter keeps its authored text. This context is unchanged.
        ''' </summary>
        Friend Function WithoutParameter(name As String) As OutputContext
            Dim raw As New Dictionary(Of String, Decimal)(_rawParameters, StringComparer.Ordinal)
            raw.Remove(name)
            Dim literal As New HashSet(Of String)(_literalParameters, StringComparer.Ordinal)
            literal.Add(name)
            Return New OutputContext(Formats, raw, literal)
        End Function

        Friend Function IsLiteralParameter(name As String) As Boolean
            ' A supplied raw value takes precedence over the literal mark.
            Return Not _rawParameters.ContainsKey(name) AndAlso _literalParameters.Contains(name)
        End Function

        ' A raw value given by the caller wins; otherwise a numeric report
        ' parameter of that name is used.
        Friend Function TryParameter(report As XtraReport, name As String, ByRef value As Decimal) As Boolean
            If _rawParameters.TryGetValue(name, value) Then Return True
            If IsLiteralParameter(name) Then Return False
            ' Report parameters are matched by name. A parameter that is missing, Nothing, DBNull
            ' or non-numeric yields False.
            Dim found = report.Parameters.Cast(Of Parameter)().FirstOrDefault(Function(p) p.Name = name)
            If found Is Nothing OrElse Not IsNumericObject(found.Value) Then Return False
            ' The parameter's value is converted with invariant culture to the Decimal used for
            ' formatting.
            value = Convert.ToDecimal(found.Value, CultureInfo.InvariantCulture)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Changed is True when any label or data row was written during the pass. Diagnostics collects
    ''' codes in the order found; duplicates are removed only when they are stored.
    ''' </summary>
    Public NotInheritable Class OutputResult
        Public Changed As Boolean
        Public ReadOnly Diagnostics As New List(Of String)()
    End Class

    ''' <summary>
    ''' Captures a label's authored format and, when the label has exactly one BeforePrint Text
    ''' binding, that binding and its expression. Labels with no such binding, or with several, get
    ''' Nothing. Every pass still writes their format back to the authored value.
    ''' </summary>
    Private NotInheritable Class LabelBaseline
        Public ReadOnly Label As XRLabel
        Public ReadOnly Binding As ExpressionBinding
        Public ReadOnly Expression As String
        Public ReadOnly Format As String

        Public Sub New(label As XRLabel)
            Me.Label = label
            Format = label.TextFormatString
            Dim textBindings = label.ExpressionBindings.Cast(Of ExpressionBinding)().Where(
                Function(b) b.EventName = "BeforePrint" AndAlso b.PropertyName = "Text").ToArray()
            If textBindings.Length = 1 Then
                Binding = textBindings(0)
                Expression = Binding.Expression
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Labels are fixed when the baseline is built, from every XRLabel that AllControls yields.
    ''' Labels added later are not seen until the baseline is rebuilt. AmountTexts is keyed by the
    ''' row object and is valid only for AmountTable.
    ''' </summary>
    Private NotInheritable Class ReportBaseline
        Public ReadOnly Labels As LabelBaseline()
        Public AmountTable As DataTable
        Public ReadOnly AmountTexts As New Dictionary(Of DataRow, AmountTextBaseline)()
        Public LastDiagnostics As String() = New String() {}

        Public Sub New(report As XtraReport)
            Labels = report.AllControls(Of XRLabel)().Select(Function(label) New LabelBaseline(label)).ToArray()
        End Sub
    End Class

    ''' <summary>
    ''' Holds the text a voucher row should show when no override applies, the text last written to
    ''' the row, and the amount that text was based on.
    ''' </summary>
    Private NotInheritable Class AmountTextBaseline
        Public OriginalText As String
        Public LastEmittedText As String
        Public LastRawAmount As Object

        Public Sub New(text As String, rawAmount As Object)
            OriginalText = text
            LastEmittedText = text
            LastRawAmount = rawAmount
        End Sub
    End Class

End Class
