''' <summary>
''' Decides how a query plan's result is delivered: as text or PDF, with what SQL row limit, and
''' with what PDF page layout. ApplyExecutionLimitPolicy first resolves the output mode. It then
''' sorts the plan into text preview, detail batch, ranking, full PDF report or default, and writes
''' the chosen limit back onto plan.Limit, which BuildSelectPrefix later turns into "SELECT" or
''' "SELECT TOP n". After rows are fetched, ResolvePdfProjectionCap and ShouldFlagPdfTruncation
''' compare the row count with the emergency cap and the plan limit. ResolvePdfLayout picks
''' orientation and font sizes from the column widths, and ScaleColumnWidths then fits the columns
''' to that layout's target width.
''' </summary>
Public Class SilaOutputModeDecision
    Public Property RequestedOutputMode As String = "auto"
    Public Property EffectiveOutputMode As String = "text"
    Public Property LimitPolicy As String = ""
    ''' <summary>
    ''' Mirrors the limit written onto plan.Limit; Nothing here means no TOP clause, as for a
    ''' full-result PDF report or a send-all batch without a positive limit.
    ''' </summary>
    Public Property AppliedSqlLimit As Integer?
End Class

''' <summary>
''' These defaults equal the portrait settings, but ResolvePdfLayout sets every field explicitly, so
''' the defaults only matter for instances built elsewhere.
''' </summary>
Public Class SilaPdfLayoutDecision
    Public Property Orientation As String = "portrait"
    Public Property Landscape As Boolean = False
    Public Property TargetTableWidth As Integer = 760
    Public Property FontName As String = "Tahoma"
    Public Property CellFontSize As Single = 9.0F
    Public Property HeaderFontSize As Single = 10.0F
    Public Property TitleFontSize As Single = 13.0F
    Public Property WrapCells As Boolean = True
    Public Property WrapHeaders As Boolean = True
End Class

''' <summary>
''' Shared members only; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class SilaReportOutputPolicy
    ''' <summary>
    ''' Each constant is only a fallback, and ReadIntegerSetting clamps it and any configured
    ''' override to the range given in the matching property.
    ''' </summary>
    Private Const DefaultTextPreviewRowLimit As Integer = 15
    Private Const DefaultPdfEmergencyRowCap As Integer = 10000
    Private Const DefaultInvoiceDetailBatchLimit As Integer = 20
    Private Const DefaultLandscapeColumnThreshold As Integer = 6
    Private Const DefaultLandscapeWidthThreshold As Integer = 820
    Private Const DefaultPortraitTableWidth As Integer = 760
    Private Const DefaultLandscapeTableWidth As Integer = 1080
    Private Const DefaultMinColumnWidth As Integer = 80
    Private Const DefaultMaxColumnWidth As Integer = 280
    Private Const AbsoluteMinColumnWidth As Integer = 40

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing is cached: every read looks up the environment variable and the application setting
    ''' again, so changes apply on the next call.
    ''' </summary>
    Public Shared ReadOnly Property TextPreviewRowLimit As Integer
        Get
            Return ReadIntegerSetting("SilaTextPreviewRowLimit", DefaultTextPreviewRowLimit, 5, 100)
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceDetailBatchLimit As Integer
        Get
            Return ReadIntegerSetting("SilaInvoiceDetailBatchLimit", DefaultInvoiceDetailBatchLimit, 1, 50)
        End Get
    End Property

    Public Shared ReadOnly Property PdfEmergencyRowCap As Integer
        Get
            Return ReadIntegerSetting("SilaPdfEmergencyRowCap", DefaultPdfEmergencyRowCap, 1000, 100000)
        End Get
    End Property

    Public Shared ReadOnly Property LandscapeColumnThreshold As Integer
        Get
            ' The upper bound reuses the invoice batch default constant, so the configurable
            ' threshold stays within 4 to 20 columns.
            Return ReadIntegerSetting("SilaPdfLandscapeColumnThreshold", DefaultLandscapeColumnThreshold, 4, DefaultInvoiceDetailBatchLimit)
        End Get
    End Property

    Public Shared ReadOnly Property LandscapeWidthThreshold As Integer
        Get
            Return ReadIntegerSetting("SilaPdfLandscapeWidthThreshold", DefaultLandscapeWidthThreshold, 500, 2000)
        End Get
    End Property

    Public Shared ReadOnly Property PortraitTableWidth As Integer
        Get
            Return ReadIntegerSetting("SilaPdfPortraitTableWidth", DefaultPortraitTableWidth, 500, 2000)
        End Get
    End Property

    Public Shared ReadOnly Property LandscapeTableWidth As Integer
        Get
            Return ReadIntegerSetting("SilaPdfLandscapeTableWidth", DefaultLandscapeTableWidth, 700, 3000)
        End Get
    End Property

    Public Shared ReadOnly Property MinColumnWidth As Integer
        Get
            Return ReadIntegerSetting("SilaPdfMinColumnWidth", DefaultMinColumnWidth, 50, 200)
        End Get
    End Property

    Public Shared ReadOnly Property MaxColumnWidth As Integer
        Get
            Return ReadIntegerSetting("SilaPdfMaxColumnWidth", DefaultMaxColumnWidth, 150, 500)
        End Get
    End Property

    Public Shared ReadOnly Property PreferredFontName As String
        Get
            Return ReadStringSetting("SilaPdfFontName", "Tahoma")
        End Get
    End Property

    ''' <summary>
    ''' Null plans, blank preferences and unknown values all collapse to "auto"; for example " PDF "
    ''' trims and lowercases to "pdf".
    ''' </summary>
    Public Shared Function ResolveRequestedOutputMode(plan As SilaQueryPlan) As String
        Dim requested = (If(plan Is Nothing, "", plan.OutputPreference) & "").Trim().ToLowerInvariant()
        If requested = "text" OrElse requested = "pdf" OrElse requested = "auto" Then
            Return requested
        End If
        Return "auto"
    End Function

    ''' <summary>
    ''' An explicit "text" or "pdf" request always wins, and only "auto" consults IsPdfReportQuery,
    ''' so a list_report plan in auto mode becomes pdf.
    ''' </summary>
    Public Shared Function ResolveOutputModeDecision(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaOutputModeDecision
        Dim decision As New SilaOutputModeDecision With {
            .RequestedOutputMode = ResolveRequestedOutputMode(plan)
        }

        If decision.RequestedOutputMode <> "auto" Then
            decision.EffectiveOutputMode = decision.RequestedOutputMode
            Return decision
        End If

        If IsPdfReportQuery(plan) Then
            decision.EffectiveOutputMode = "pdf"
            Return decision
        End If

        decision.EffectiveOutputMode = "text"
        Return decision
    End Function

    ''' <summary>
    ''' Mutates the plan: the resolved limit replaces plan.Limit, and later calls to
    ''' BuildSelectPrefix and ShouldFlagPdfTruncation read the new value. A null plan gets the mode
    ''' decision with no limit policy.
    ''' </summary>
    Public Shared Function ApplyExecutionLimitPolicy(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaOutputModeDecision
        Dim decision = ResolveOutputModeDecision(plan, logContext)
        If plan Is Nothing Then
            Return decision
        End If

        Dim originalLimit = plan.Limit
        Dim resolvedLimit As Integer?
        Dim limitPolicy As String

        ' The preview branch runs first and requires effective mode "text". In auto mode,
        ' list_report, statement and movement_report shapes already resolve to pdf, so in practice
        ' this branch needs an explicit text request; such a plan is capped at 15 rows by default.
        If IsPreviewTextQuery(plan, decision) Then
            resolvedLimit = TextPreviewRowLimit
            limitPolicy = "text_preview_limit"
        ElseIf IsPdfReportQuery(plan) Then
            If IsInvoiceDetailBatchQuery(plan) OrElse IsReceiptDetailBatchQuery(plan) Then
                ' Each send-all helper first checks its own measure, so an invoice batch only
                ' honours the invoice flag and a receipt batch only the receipt flag.
                Dim isReceiptBatch = IsReceiptDetailBatchQuery(plan)
                If IsDetailBatchSendAllConfirmed(plan) Then
                    ' A confirmed send-all keeps a positive plan limit; otherwise the limit
                    ' becomes Nothing, and BuildSelectPrefix then emits a plain SELECT.
                    resolvedLimit = If(plan.Limit.HasValue AndAlso plan.Limit.Value > 0, plan.Limit.Value, CType(Nothing, Integer?))
                    limitPolicy = If(isReceiptBatch, "receipt_detail_batch_send_all", "invoice_detail_batch_send_all")
                Else
                    ' Without confirmation the batch fetches one row more than the batch limit
                    ' when the plan has no positive limit, e.g. 20 + 1 = 21.
                    ' ShouldFlagPdfTruncation then flags a result of 21 rows because the count
                    ' reaches the limit.
                    resolvedLimit = NormalizePositiveLimit(plan.Limit, InvoiceDetailBatchLimit + 1)
                    limitPolicy = If(isReceiptBatch, "receipt_detail_batch_limit", "invoice_detail_batch_limit")
                End If
            ElseIf IsRankingQuery(plan) Then
                ' Rankings keep a positive requested limit and otherwise default to the top 10.
                resolvedLimit = NormalizePositiveLimit(plan.Limit, 10)
                limitPolicy = "ranking_limit"
            Else
                ' No SQL limit at all; the only bound on such reports is the projection cap
                ' applied after fetching.
                resolvedLimit = Nothing
                limitPolicy = "pdf_report_full_result"
            End If
        Else
            ' The fallback comes from SilaBusinessRules.GetDefaultLimit, and
            ' NormalizePositiveLimit raises any non-positive fallback to 1.
            resolvedLimit = NormalizePositiveLimit(plan.Limit, SilaBusinessRules.GetDefaultLimit(plan))
            limitPolicy = "default_execution_limit"
        End If

        plan.Limit = resolvedLimit
        decision.LimitPolicy = limitPolicy
        decision.AppliedSqlLimit = resolvedLimit
        Return decision
    End Function

    Private Shared Function IsInvoiceDetailBatchQuery(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso String.Equals(If(plan.Measure, ""), "invoice_detail_batch", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsReceiptDetailBatchQuery(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso String.Equals(If(plan.Measure, ""), "receipt_detail_batch", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsDetailBatchSendAllConfirmed(plan As SilaQueryPlan) As Boolean
        Return IsInvoiceDetailBatchSendAllConfirmed(plan) OrElse IsReceiptDetailBatchSendAllConfirmed(plan)
    End Function

    ''' <summary>
    ''' Confirmation is a filter whose Field is "_invoice_batch_send_all" and whose Value is "true",
    ''' both compared case-insensitively; null filters are skipped.
    ''' </summary>
    Private Shared Function IsInvoiceDetailBatchSendAllConfirmed(plan As SilaQueryPlan) As Boolean
        If Not IsInvoiceDetailBatchQuery(plan) OrElse plan.Filters Is Nothing Then Return False
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter IsNot Nothing AndAlso String.Equals(If(filter.Field, ""), "_invoice_batch_send_all", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(If(filter.Value, ""), "true", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same check as the invoice variant, but keyed on the receipt measure and the
    ''' "_receipt_batch_send_all" field.
    ''' </summary>
    Private Shared Function IsReceiptDetailBatchSendAllConfirmed(plan As SilaQueryPlan) As Boolean
        If Not IsReceiptDetailBatchQuery(plan) OrElse plan.Filters Is Nothing Then Return False
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter IsNot Nothing AndAlso String.Equals(If(filter.Field, ""), "_receipt_batch_send_all", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(If(filter.Value, ""), "true", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Emits a bare SELECT only for a non-ranking PDF report with no positive limit; every other
    ''' case gets TOP with the plan limit or the fallback. For example, a non-PDF plan with no limit
    ''' and fallbackLimit 0 yields "SELECT TOP 1".
    ''' </summary>
    Public Shared Function BuildSelectPrefix(plan As SilaQueryPlan, fallbackLimit As Integer) As String
        Dim resolvedLimit As Integer? = Nothing
        If plan IsNot Nothing Then resolvedLimit = plan.Limit
        If IsPdfReportQuery(plan) AndAlso Not IsRankingQuery(plan) AndAlso (Not resolvedLimit.HasValue OrElse resolvedLimit.Value <= 0) Then
            Return "SELECT"
        End If
        Dim normalizedLimit = NormalizePositiveLimit(resolvedLimit, fallbackLimit)
        ' Invariant culture keeps the number as plain ASCII digits whatever the thread culture is.
        Return "SELECT TOP " & normalizedLimit.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Applies only to non-ranking PDF reports and only when rows exceed the cap. With the default
    ''' 10000, a 12000-row result returns 10000 and a 9000-row result returns Nothing.
    ''' </summary>
    Public Shared Function ResolvePdfProjectionCap(plan As SilaQueryPlan, sourceRowCount As Integer) As Integer?
        If plan Is Nothing OrElse sourceRowCount <= 0 Then Return Nothing
        If Not IsPdfReportQuery(plan) OrElse IsRankingQuery(plan) Then Return Nothing
        If sourceRowCount > PdfEmergencyRowCap Then
            Return PdfEmergencyRowCap
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Null columns are dropped. Each width, with 120 standing in for a non-positive width, is
    ''' clamped to the min/max column range before summing. Four columns of width 300 clamp to 280
    ''' each, totalling 1120; that reaches the 820 threshold, so the layout goes landscape at 1080.
    ''' </summary>
    Public Shared Function ResolvePdfLayout(columns As IEnumerable(Of SilaGenericTableColumn), Optional forceLandscape As Boolean = False, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfLayoutDecision
        Dim normalizedColumns As New List(Of SilaGenericTableColumn)()
        If columns IsNot Nothing Then
            For Each item In columns
                If item IsNot Nothing Then normalizedColumns.Add(item)
            Next
        End If

        Dim totalWidth = 0
        For Each item In normalizedColumns
            totalWidth += Math.Max(MinColumnWidth, Math.Min(MaxColumnWidth, If(item.Width > 0, item.Width, 120)))
        Next

        Dim shouldLandscape = forceLandscape OrElse normalizedColumns.Count >= LandscapeColumnThreshold OrElse totalWidth >= LandscapeWidthThreshold
        Dim decision As New SilaPdfLayoutDecision() With {
            .Landscape = shouldLandscape,
            .Orientation = If(shouldLandscape, "landscape", "portrait"),
            .TargetTableWidth = If(shouldLandscape, LandscapeTableWidth, PortraitTableWidth),
            .FontName = PreferredFontName,
            .CellFontSize = 9.0F,
            .HeaderFontSize = 10.0F,
            .TitleFontSize = 13.0F,
            .WrapCells = True,
            .WrapHeaders = True
        }

        ' Font sizes shrink in three steps as the summed width overshoots the target. Ten columns
        ' of 280 give 2800 / 1080 ≈ 2.59, which selects the smallest sizes, 7.5/8.25/12; a ratio
        ' below 1.15 keeps 9/10/13.
        Dim widthRatio As Decimal = 1D
        If decision.TargetTableWidth > 0 Then
            widthRatio = CDec(totalWidth) / CDec(decision.TargetTableWidth)
        End If
        If widthRatio >= 1.75D Then
            decision.CellFontSize = 7.5F
            decision.HeaderFontSize = 8.25F
            decision.TitleFontSize = 12.0F
        ElseIf widthRatio >= 1.4D Then
            decision.CellFontSize = 8.0F
            decision.HeaderFontSize = 8.75F
            decision.TitleFontSize = 12.25F
        ElseIf widthRatio >= 1.15D Then
            decision.CellFontSize = 8.5F
            decision.HeaderFontSize = 9.25F
            decision.TitleFontSize = 12.5F
        End If

        Return decision
    End Function

    ''' <summary>
    ''' The minimum width is the smaller of the configured minimum and an even split of the target
    ''' width, but never below 40. Landscape 1080 over 20 columns gives 54, over 30 columns gives
    ''' 40, and over 5 columns gives 80. A null layout or non-positive target falls back to the
    ''' portrait width.
    ''' </summary>
    Public Shared Function ResolveEffectiveMinColumnWidth(layout As SilaPdfLayoutDecision, columnCount As Integer) As Integer
        Dim safeColumnCount = Math.Max(1, columnCount)
        Dim evenWidth = CInt(Math.Floor(If(layout Is Nothing OrElse layout.TargetTableWidth <= 0, PortraitTableWidth, layout.TargetTableWidth) / safeColumnCount))
        evenWidth = Math.Max(AbsoluteMinColumnWidth, evenWidth)
        Return Math.Max(AbsoluteMinColumnWidth, Math.Min(MinColumnWidth, evenWidth))
    End Function

    ''' <summary>
    ''' Returns widths keyed by FieldName, case-insensitively, so a repeated field name keeps the
    ''' later column's width. Null or unnamed columns still count in the proportional base but get
    ''' no entry.
    ''' </summary>
    Public Shared Function ScaleColumnWidths(columns As IList(Of SilaGenericTableColumn), layout As SilaPdfLayoutDecision) As Dictionary(Of String, Integer)
        Dim result As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        If columns Is Nothing OrElse columns.Count = 0 OrElse layout Is Nothing Then
            Return result
        End If

        Dim baseWidths As New List(Of Integer)()
        Dim totalBaseWidth = 0
        Dim effectiveMinWidth = ResolveEffectiveMinColumnWidth(layout, columns.Count)
        For Each item In columns
            ' A null column or non-positive width counts as 120, clamped between the effective
            ' minimum and the maximum column width.
            Dim baseWidth = Math.Max(effectiveMinWidth, Math.Min(MaxColumnWidth, If(item Is Nothing OrElse item.Width <= 0, 120, item.Width)))
            baseWidths.Add(baseWidth)
            totalBaseWidth += baseWidth
        Next
        If totalBaseWidth <= 0 Then
            totalBaseWidth = columns.Count * 120
        End If

        Dim targetWidth = layout.TargetTableWidth
        Dim assignedWidth = 0
        ' Worked example at target 760 with widths 100, 200 and 0: the bases are 100, 200 and 120,
        ' totalling 420. The first two scale to 181 and 362, and the last column takes the
        ' remainder, 760 - 543 = 217.
        For index = 0 To columns.Count - 1
            Dim column = columns(index)
            If column IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(column.FieldName) Then
                Dim scaledWidth As Integer
                If index = columns.Count - 1 Then
                    ' The last column absorbs rounding so the widths sum to the target. When the
                    ' earlier columns were raised to the minimum, though, the remainder may fall
                    ' below it, and the column is raised again, so the total can exceed the
                    ' target.
                    scaledWidth = Math.Max(effectiveMinWidth, targetWidth - assignedWidth)
                Else
                    scaledWidth = CInt(baseWidths(index) / totalBaseWidth * targetWidth)
                    scaledWidth = Math.Max(effectiveMinWidth, scaledWidth)
                    assignedWidth += scaledWidth
                End If
                result(column.FieldName) = scaledWidth
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' When the emergency cap applies, truncation means more rows than the cap. Otherwise it means
    ''' the row count reached a positive plan limit, e.g. 21 rows against limit 21 returns True.
    ''' Non-PDF plans never flag.
    ''' </summary>
    Public Shared Function ShouldFlagPdfTruncation(plan As SilaQueryPlan, sourceRowCount As Integer) As Boolean
        If plan Is Nothing OrElse sourceRowCount <= 0 Then Return False
        If Not IsPdfReportQuery(plan) Then Return False
        Dim pdfCap = ResolvePdfProjectionCap(plan, sourceRowCount)
        If pdfCap.HasValue Then
            Return sourceRowCount > pdfCap.Value
        End If
        If Not plan.Limit.HasValue OrElse plan.Limit.Value <= 0 Then Return False
        Return sourceRowCount >= plan.Limit.Value
    End Function

    ''' <summary>
    ''' True only for effective text mode on list_report, statement or movement_report shapes,
    ''' compared case-insensitively.
    ''' </summary>
    Private Shared Function IsPreviewTextQuery(plan As SilaQueryPlan, decision As SilaOutputModeDecision) As Boolean
        If plan Is Nothing OrElse decision Is Nothing Then Return False
        If decision.EffectiveOutputMode <> "text" Then Return False
        Return String.Equals(If(plan.QueryShape, ""), "list_report", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(If(plan.QueryShape, ""), "statement", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(If(plan.QueryShape, ""), "movement_report", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Checked in order: detail measures, then report shapes, then an explicit pdf preference with
    ''' a list-like action. A plain "list" action also counts unless RequiresSingleEntity is True; a
    ''' null value there counts as False.
    ''' </summary>
    Private Shared Function IsPdfReportQuery(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim measure = If(plan.Measure, "").Trim().ToLowerInvariant()
        If measure = "invoice_detail" OrElse measure = "invoice_detail_batch" OrElse measure = "receipt_detail" OrElse measure = "receipt_detail_batch" Then Return True

        Dim queryShape = If(plan.QueryShape, "").Trim().ToLowerInvariant()
        Dim action = If(plan.Action, "").Trim().ToLowerInvariant()
        If queryShape = "list_report" OrElse queryShape = "statement" OrElse queryShape = "movement_report" OrElse queryShape = "ranking" Then
            Return True
        End If

        If String.Equals(ResolveRequestedOutputMode(plan), "pdf", StringComparison.OrdinalIgnoreCase) AndAlso
           (action = "list" OrElse action = "statement" OrElse action = "movement" OrElse action = "ranking") Then
            Return True
        End If

        Return action = "list" AndAlso Not plan.RequiresSingleEntity.GetValueOrDefault(False)
    End Function

    Private Shared Function IsRankingQuery(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals(If(plan.QueryShape, ""), "ranking", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(If(plan.Action, ""), "ranking", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' For example (Nothing, 0) gives 1, (-5, 10) gives 10 and (7, 10) gives 7.
    ''' </summary>
    Private Shared Function NormalizePositiveLimit(value As Integer?, fallbackLimit As Integer) As Integer
        If value.HasValue AndAlso value.Value > 0 Then Return value.Value
        Return Math.Max(1, fallbackLimit)
    End Function

    ''' <summary>
    ''' Text is parsed with invariant culture and the result is clamped, and an unparsable value
    ''' falls back to the clamped default. For TextPreviewRowLimit, "abc" gives 15 and "500" gives
    ''' 100.
    ''' </summary>
    Private Shared Function ReadIntegerSetting(settingName As String, defaultValue As Integer, minValue As Integer, maxValue As Integer) As Integer
        Dim rawValue = ReadStringSetting(settingName, "")
        Dim parsedValue = 0
        If Integer.TryParse(rawValue, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, parsedValue) Then
            Return Math.Max(minValue, Math.Min(maxValue, parsedValue))
        End If
        Return Math.Max(minValue, Math.Min(maxValue, defaultValue))
    End Function

    ''' <summary>
    ''' The environment variable is checked first and the application setting only if that is blank.
    ''' A lookup that throws, such as a name absent from the settings, counts as empty, and
    ''' whitespace-only values also fall through to the default.
    ''' </summary>
    Private Shared Function ReadStringSetting(settingName As String, defaultValue As String) As String
        Dim value = ""
        Try
            value = (Environment.GetEnvironmentVariable(settingName) & "").Trim()
        Catch
            value = ""
        End Try
        If value = "" Then
            Try
                value = If(If(My.Settings(settingName), "").ToString(), "").Trim()
            Catch
                value = ""
            End Try
        End If
        If value = "" Then
            Return defaultValue
        End If
        Return value
    End Function
End Class
